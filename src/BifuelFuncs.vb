''' <summary>
''' Works out how vehicles in BASE.tB_VEHICLES pair up as bifuel primaries and secondaries, and
''' keeps the table rows of each pair consistent. A vehicle row with a null 2_VEH_ID is not bifuel.
''' Otherwise 1_VEH_ID and 2_VEH_ID name the pair, and get_bifuel_pair swaps between them.
''' get_bifuel_row uses that swap to find the matching row in any keyed table. The two table
''' routines use get_bifuel_row either to mirror primary rows onto their secondaries or to fold
''' secondary rows into their primaries.
''' </summary>
Public Class BifuelFuncs

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Collects each vehicle id whose row classifies as the requested type and drops duplicates.
    ''' When none match it returns a one-element array holding -666, so the list joined into IN(...)
    ''' filters always has at least one value.
    ''' </summary>
    Private Function get_ids(ByVal bifuelType As BIFUEL_TYPE) As Int16()
        Dim res() As Int16 = {}
        Dim dataRowVeh As DataRow
        For Each dataRowVeh In BASE.tB_VEHICLES.Rows
            If Me.get_type(dataRowVeh) = bifuelType Then
                FUNCS.array_insert(res, CShort(dataRowVeh("VEH_ID")))
            End If
        Next
        Dim res1 As Int16() = res.Distinct.ToArray
        If res1.Length = 0 Then
            Return New Int16() {-666}
        Else
            Return res1
        End If
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    Public Function get_ids_string(ByVal bifuelType As BIFUEL_TYPE) As String
        Return String.Join(",", Me.get_ids(bifuelType))
    End Function

    ''' <summary>
    ''' Returns the other half of the pair: for a row with 1_VEH_ID 10 and 2_VEH_ID 11, passing 10
    ''' gives 11 and passing 11 gives 10. Throws for an unknown id or a vehicle that is not bifuel.
    ''' </summary>
    Public Function get_bifuel_pair(ByVal vehId As Int16) As Int16
        Dim dr As DataRow = BASE.tB_VEHICLES.Rows.Find(vehId)
        If dr Is Nothing Then
            Throw New System.Exception("Cannot bifuel vehicle with this id.")
        Else
            If dr("2_VEH_ID") Is DBNull.Value Then Throw New System.Exception("This vehicle id is not from a bifuel vehicle.")
            If dr("1_VEH_ID") = vehId Then
                Return dr("2_VEH_ID")
            Else
                Return dr("1_VEH_ID")
            End If
        End If
    End Function

    Public Function get_type(ByVal vehId As Int16) As BIFUEL_TYPE
        Dim dataRowVeh As DataRow = BASE.tB_VEHICLES.Rows.Find(vehId)
        Return Me.get_type(dataRowVeh)
    End Function

    Public Function get_type(ByRef dataRowVeh As DataRow) As BIFUEL_TYPE
        If dataRowVeh Is Nothing Then Throw New System.Exception("Cannot bifuel vehicle with this id.")
        If dataRowVeh("2_VEH_ID") Is DBNull.Value Then Return BIFUEL_TYPE.NO
        ' A paired row is primary when its own VEH_ID is the one stored in 1_VEH_ID, and secondary
        ' otherwise.
        If dataRowVeh("1_VEH_ID").Equals(dataRowVeh("VEH_ID")) Then Return BIFUEL_TYPE.PRIMARY
        Return BIFUEL_TYPE.SECONDARY
    End Function

    Public Function get_fuel(ByVal vehId As Int16) As FUELS
        Dim dataRowVeh As DataRow = BASE.tB_VEHICLES.Rows.Find(vehId)
        Return Me.get_fuel(dataRowVeh)
    End Function

    Public Function get_segment(ByVal vehId As Int16) As Int16
        Dim dataRowVeh As DataRow = BASE.tB_VEHICLES.Rows.Find(vehId)
        Return dataRowVeh("SEGMENT_ID")
    End Function

    ''' <summary>
    ''' Primary and non-bifuel vehicles read 1_FUEL_ID, secondaries read 2_FUEL_ID; get_type throws
    ''' first if the row is Nothing.
    ''' </summary>
    Public Function get_fuel(ByRef dataRowVeh As DataRow) As FUELS
        Select Case PROJECT.bifuel_funcs.get_type(dataRowVeh)
            Case BIFUEL_TYPE.NO, BIFUEL_TYPE.PRIMARY
                Return dataRowVeh("1_FUEL_ID")
            Case BIFUEL_TYPE.SECONDARY
                Return dataRowVeh("2_FUEL_ID")
            Case Else
                Return CType(-1, FUELS)
        End Select
    End Function

    Public Sub sync_bifuels_values(ByRef dataTable As DataTable)

        If dataTable.Columns.Contains("VEH_ID") Then

            ' Current rows of primary vehicles drive the copy, and the rows of their secondaries
            ' are the targets.
            Dim primary_rows() As DataRow = dataTable.Select("VEH_ID IN(" & Me.get_ids_string(BIFUEL_TYPE.PRIMARY) & ")", "", DataViewRowState.CurrentRows)

            For Each primary_row As DataRow In primary_rows 'ADDED OR MODIFIED ROWS
                Dim secondary_row As DataRow = get_bifuel_row(primary_row, DataRowVersion.Current)
                ' A missing secondary is created as a full copy of the primary with VEH_ID
                ' switched to the paired id; an existing one gets only the columns that COLUMN
                ' reports as IS_VALUE.
                If (secondary_row Is Nothing) Then
                    secondary_row = dataTable.NewRow
                    secondary_row.ItemArray = primary_row.ItemArray
                    secondary_row("VEH_ID") = Me.get_bifuel_pair(primary_row("VEH_ID"))
                    dataTable.Rows.Add(secondary_row)
                Else
                    For Each column As DataColumn In dataTable.Columns
                        Dim col As New COLUMN(column, False)
                        If col.IS_VALUE Then secondary_row(column) = primary_row(column)
                    Next
                End If
            Next

            ' Deleted rows expose only their Original version, so the secondary is found by the
            ' primary's original key and deleted with it.
            Dim deleted_rows() As DataRow = dataTable.Select("VEH_ID IN(" & Me.get_ids_string(BIFUEL_TYPE.PRIMARY) & ")", "", DataViewRowState.Deleted)
            For Each primary_row As DataRow In deleted_rows
                Dim secondary_row As DataRow = get_bifuel_row(primary_row, DataRowVersion.Original)
                If Not secondary_row Is Nothing Then secondary_row.Delete()
            Next


        End If

    End Sub

    'values are summed on bifuels 
    Public Sub SumBifuelsValues(ByRef dataTable As DataTable)

        If Not dataTable.Columns.Contains("VEH_ID") Then Return

        Dim filter = "VEH_ID IN(" & Me.get_ids_string(BIFUEL_TYPE.SECONDARY) & ")"


        Dim addedRows As List(Of DataRow) = dataTable.Select("", "", DataViewRowState.Added).Cast(Of DataRow).ToList
        ' The selection is copied to a list first because rows are added and deleted inside the
        ' loop. Non-null value cells of each secondary are added onto its primary, e.g. 5 plus 3
        ' gives 8, and a null primary cell simply takes the secondary's value.
        For Each secondary_row_original As DataRow In dataTable.Select(filter, "", DataViewRowState.CurrentRows).Cast(Of DataRow).ToList

            Dim primary_row As DataRow = get_bifuel_row(secondary_row_original, DataRowVersion.Current)

            If Not primary_row Is Nothing Then
                For Each column As DataColumn In dataTable.Columns
                    ' Read-only and expression columns cannot be assigned, so they are skipped.
                    If column.ReadOnly OrElse Not String.IsNullOrEmpty(column.Expression) Then Continue For
                    Dim col As New COLUMN(column, False)
                    If col.IS_VALUE AndAlso Not secondary_row_original(column) Is DBNull.Value Then
                        If primary_row(column) Is DBNull.Value Then
                            primary_row(column) = secondary_row_original(column)
                        Else
                            primary_row(column) += secondary_row_original(column)
                        End If
                    End If
                Next
            Else
                ' With no primary row, the secondary is cloned into one that carries the paired
                ' primary VEH_ID.
                primary_row = dataTable.NewRow
                primary_row.ItemArray = secondary_row_original.ItemArray
                primary_row("VEH_ID") = Me.get_bifuel_pair(secondary_row_original("VEH_ID"))
                dataTable.Rows.Add(primary_row)
            End If

            ' Deleting an Added row detaches it at once; any other row stays marked Deleted, and
            ' AcceptChanges then removes it without leaving a pending deletion.
            secondary_row_original.Delete()
            If Not secondary_row_original.RowState = DataRowState.Detached Then secondary_row_original.AcceptChanges()
        Next


    End Sub

    ''' <summary>
    ''' Builds the table's primary-key value from the given row version with VEH_ID replaced by its
    ''' pair, then looks it up, e.g. key (3, 10) becomes (3, 11). The row's vehicle must be bifuel,
    ''' or get_bifuel_pair throws.
    ''' </summary>
    Public Function get_bifuel_row(ByVal dataRow As DataRow, ByVal rowVersion As DataRowVersion) As DataRow

        Dim key(dataRow.Table.PrimaryKey.Length - 1) As Object
        Dim i = 0
        For Each column As DataColumn In dataRow.Table.PrimaryKey
            If column Is dataRow.Table.Columns("VEH_ID") Then
                key(i) = Me.get_bifuel_pair(dataRow(column, rowVersion))
            Else
                key(i) = dataRow(column, rowVersion)
            End If
            i += 1
        Next

        Return dataRow.Table.Rows.Find(key)
    End Function

    Public ReadOnly Property BifuelSeparator As String
        Get
            Return " ~ "
        End Get
    End Property

End Class
