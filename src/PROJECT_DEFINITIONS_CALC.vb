' Accumulates per-fuel energy and volume totals in the tH_FUEL table and provides helpers for
' reading vehicle, project and filter data. fuel_calculated binds to one tH_FUEL row per fuel and
' creates a zeroed row if none exists. Most of its setters add to that row, so repeated
' assignments build up a running total, and several of them also keep the last assigned value. The
' public totals flag decides which of the two those getters return. RowFuncs reads a column from a
' project row when it holds a value and otherwise from the matching base row, matching the two by
' primary key; it also resolves ids by name or value and parses ids out of filter strings.
' TechFuncs reads the numbered _TECH_ID columns of vehicle rows to list vehicles, count their
' technologies and locate a technology's slot.
Imports System.Data
Imports COPERT.PROJECT
Imports COPERT.FUNCS

Public Class fuel_calculated
    ''' <summary>
    ''' The one tH_FUEL row all setters accumulate into; submit sets it to Nothing, and any later
    ''' property access then fails.
    ''' </summary>
    Private data_row As DataRow
    ''' <summary>
    ''' Each _veh field holds only the last value passed to its setter, while the row column holds
    ''' the running sum of all values passed.
    ''' </summary>
    Private ENERGY_CONSUMPTION_veh As Double
    Private ENERGY_CONSUMPTION_DIURNAL_veh As Double
    Private ENERGY_CONSUMPTION_REST_veh As Double
    Private ENERGY_CONSUMPTION_FOSSIL_veh As Double
    Private VOLUME_FOSSIL_veh As Double
    Private ARITHMITIS_veh As Double
    Private PARONOMASTIS_veh As Double
    ''' <summary>
    ''' When True, the getters for energy consumption, diurnal, rest and fossil energy and fossil
    ''' volume return the accumulated row column instead of the last assigned value; the bio,
    ''' correction and weight getters read the row either way.
    ''' </summary>
    Public totals As Boolean = False
    ''' <summary>
    ''' Looks up the row by fuel id through tH_FUEL's primary key. A missing row is created for the
    ''' active year with every summed column set to 0, so the later += steps add to numbers rather
    ''' than to DBNull. AcceptChanges after Add leaves the new row in the Unchanged state.
    ''' </summary>
    Public Sub New(ByVal fuel_id As FUELS)
        data_row = tH_FUEL.Rows.Find(New Object() {fuel_id})
        If data_row Is Nothing Then
            data_row = tH_FUEL.NewRow
            data_row("YEAR") = active_year.year_ID
            data_row("FUEL_ID") = fuel_id
            data_row("ENERGY_CONSUMPTION") = 0
            data_row("ENERGY_CONSUMPTION_FOSSIL") = 0
            data_row("ENERGY_CONSUMPTION_BIO") = 0
            data_row("ENERGY_CONSUMPTION_DIURNAL") = 0
            data_row("VOLUME_FOSSIL") = 0
            data_row("VOLUME_BIO") = 0
            data_row("WEIGHT_LOW_TOTAL") = 0
            data_row("WEIGHT_LOW_HIGH") = 0
            data_row("ENERGY_CORRECTION") = 0
            data_row("ENERGY_CONSUMPTION_REST") = 0
            tH_FUEL.Rows.Add(data_row)
            data_row.AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Reads FUEL_ID back as a Short, which is returned as the FUELS value.
    ''' </summary>
    Public ReadOnly Property id() As FUELS
        Get
            Return CShort(DirectCast(data_row, DataRow)("FUEL_ID"))
        End Get
    End Property
    ''' <summary>
    ''' Zeroes the same columns the constructor initialises. The _veh fields are not cleared, so
    ''' with totals False the getters still return the values assigned before the reset.
    ''' </summary>
    Public Sub reset()
        data_row("ENERGY_CONSUMPTION") = 0
        data_row("ENERGY_CONSUMPTION_FOSSIL") = 0
        data_row("ENERGY_CONSUMPTION_BIO") = 0
        data_row("ENERGY_CONSUMPTION_DIURNAL") = 0
        data_row("VOLUME_FOSSIL") = 0
        data_row("VOLUME_BIO") = 0
        data_row("WEIGHT_LOW_TOTAL") = 0
        data_row("WEIGHT_LOW_HIGH") = 0
        data_row("ENERGY_CORRECTION") = 0
        data_row("ENERGY_CONSUMPTION_REST") = 0
        data_row.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Assignment adds to the column and does not replace it. Setting 3 and then 5 leaves
    ''' ENERGY_CONSUMPTION at 8, and the getter returns 5 while totals is False or 8 while it is
    ''' True.
    ''' </summary>
    Public Property energy_consumption() As Double
        Get
            If totals Then
                Return CDbl(DirectCast(data_row, DataRow)("ENERGY_CONSUMPTION"))
            Else
                Return ENERGY_CONSUMPTION_veh
            End If
        End Get
        Set(ByVal value As Double)
            ENERGY_CONSUMPTION_veh = value
            With data_row
                .Item("ENERGY_CONSUMPTION") += value
            End With
        End Set
    End Property
    Public Property energy_consumption_diurnal() As Double
        Get
            If totals Then
                Return CDbl(DirectCast(data_row, DataRow)("ENERGY_CONSUMPTION_DIURNAL"))
            Else
                Return ENERGY_CONSUMPTION_DIURNAL_veh
            End If
        End Get
        Set(ByVal value As Double)
            ENERGY_CONSUMPTION_DIURNAL_veh = value
            With data_row
                .Item("ENERGY_CONSUMPTION_DIURNAL") += value
            End With
        End Set
    End Property
    Public Property energy_consumption_rest() As Double
        Get
            If totals Then
                Return CDbl(DirectCast(data_row, DataRow)("ENERGY_CONSUMPTION_REST"))
            Else
                Return ENERGY_CONSUMPTION_REST_veh
            End If
        End Get
        Set(ByVal value As Double)
            ENERGY_CONSUMPTION_REST_veh = value
            With data_row
                .Item("ENERGY_CONSUMPTION_REST") += value
            End With
        End Set
    End Property
    Public Property energy_consumption_fossil() As Double
        Get
            If totals Then
                Return CDbl(DirectCast(data_row, DataRow)("ENERGY_CONSUMPTION_FOSSIL"))
            Else
                Return ENERGY_CONSUMPTION_FOSSIL_veh
            End If
        End Get
        Set(ByVal value As Double)
            ENERGY_CONSUMPTION_FOSSIL_veh = value
            With data_row
                .Item("ENERGY_CONSUMPTION_FOSSIL") += value
            End With
        End Set
    End Property
    ''' <summary>
    ''' This property has no per-vehicle copy, so its getter returns the accumulated sum whatever
    ''' totals is set to.
    ''' </summary>
    Public Property energy_consumption_bio() As Double
        Get
            Return CDbl(DirectCast(data_row, DataRow)("ENERGY_CONSUMPTION_BIO"))
        End Get
        Set(ByVal value As Double)
            With data_row
                .Item("ENERGY_CONSUMPTION_BIO") += value
            End With
        End Set
    End Property
    Public Property volume_fossil() As Double
        Get
            If totals Then
                Return CDbl(DirectCast(data_row, DataRow)("VOLUME_FOSSIL"))
            Else
                Return VOLUME_FOSSIL_veh
            End If
        End Get
        Set(ByVal value As Double)
            VOLUME_FOSSIL_veh = value
            With data_row
                .Item("VOLUME_FOSSIL") += value
            End With
        End Set
    End Property
    Public Property volume_bio() As Double
        Get
            Return CDbl(DirectCast(data_row, DataRow)("VOLUME_BIO"))
        End Get
        Set(ByVal value As Double)
            With data_row
                .Item("VOLUME_BIO") += value
            End With
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other setters, this one overwrites the column instead of adding to it.
    ''' </summary>
    Public Property energy_correction() As Double
        Get
            Return CDbl(DirectCast(data_row, DataRow)("ENERGY_CORRECTION"))
        End Get
        Set(ByVal value As Double)
            With data_row
                .Item("ENERGY_CORRECTION") = value
            End With
        End Set
    End Property
    ''' <summary>
    ''' Divides the bio sum by the ENERGY_CONSUMPTION column read straight from the row, so it
    ''' always uses the totals even when totals is False. For example, 2 / 8 gives 0.25. With a zero
    ''' denominator, Double division gives NaN or infinity instead of throwing.
    ''' </summary>
    Public ReadOnly Property ratio_bio_total_calculated() As Double
        Get
            Return energy_consumption_bio / CDbl(DirectCast(data_row, DataRow)("ENERGY_CONSUMPTION"))
        End Get
    End Property

    Public Property weight_low_total() As Double
        Get
            Return CDbl(DirectCast(data_row, DataRow)("WEIGHT_LOW_TOTAL"))
        End Get
        Set(ByVal Value As Double)
            With data_row
                .Item("WEIGHT_LOW_TOTAL") += Value
            End With
        End Set
    End Property
    ''' <summary>
    ''' This property reads and adds to the column named WEIGHT_LOW_HIGH.
    ''' </summary>
    Public Property weight_high_total() As Double
        Get
            Return CDbl(DirectCast(data_row, DataRow)("WEIGHT_LOW_HIGH"))
        End Get
        Set(ByVal Value As Double)
            With data_row
                .Item("WEIGHT_LOW_HIGH") += Value
            End With
        End Set
    End Property
    ''' <summary>
    ''' Commits pending row changes and releases the row; the object cannot be used after this call.
    ''' </summary>
    Public Sub submit()
        DirectCast(data_row, DataRow).AcceptChanges()
        data_row = Nothing
    End Sub
End Class

Public NotInheritable Class RowFuncs
    ''' <summary>
    ''' Returns the requested version of the column (Original by default), or Nothing when the row
    ''' does not carry that version, for example an added row on which AcceptChanges has not yet
    ''' been called.
    ''' </summary>
    Function get_base_value(ByRef dataRowBase As DataRow, ByVal colName As String, Optional ByVal version As DataRowVersion = DataRowVersion.Original) As Object
        Dim value As Object = Nothing
        If dataRowBase.HasVersion(version) Then
            value = dataRowBase(colName, version)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Finds the project row matching the base row, then defers to the row-based overload.
    ''' </summary>
    Function get_proj_value(ByRef dataRowBase As DataRow, ByRef dataTableProj As DataTable, ByVal colName As String, Optional ByVal version As DataRowVersion = DataRowVersion.Original) As Object
        Dim dataRowProj As DataRow = get_proj_row(dataRowBase, dataTableProj)
        Return get_proj_value(dataRowBase, dataRowProj, colName, version)
    End Function
    ''' <summary>
    ''' The project value wins only when the project row exists, has the requested version and is
    ''' not DBNull in that column. Otherwise the base row's value at the same version is used, and
    ''' the result is Nothing when both rows are missing.
    ''' </summary>
    Function get_proj_value(ByRef dataRowBase As DataRow, ByRef dataRowProj As DataRow, ByVal colName As String, Optional ByVal version As DataRowVersion = DataRowVersion.Original) As Object
        Dim value As Object = Nothing
        If dataRowProj IsNot Nothing AndAlso dataRowProj.HasVersion(version) AndAlso Not dataRowProj(colName, version) Is DBNull.Value Then
            value = dataRowProj(colName, version)
        Else
            If dataRowBase IsNot Nothing Then
                value = dataRowBase(colName, version)
            End If
        End If
        Return value
    End Function
    ''' <summary>
    ''' When both tables have primary keys, the base row's key values, taken in the base table's key
    ''' order, are passed to Find on the project table, so both keys must list their columns in the
    ''' same order. When either table has no key, only a project table with exactly one row yields a
    ''' match; otherwise the result is Nothing.
    ''' </summary>
    Function get_proj_row(ByRef dataRowBase As DataRow, ByRef dataTableProj As DataTable) As DataRow
        Dim dataRowProj As DataRow = Nothing
        If dataRowBase IsNot Nothing AndAlso dataTableProj IsNot Nothing Then
            If dataRowBase.Table.PrimaryKey.Length > 0 AndAlso dataTableProj.PrimaryKey.Length > 0 Then
                ' dataRowProj briefly holds the base row because the query reads the key values
                ' through it; the Find result then replaces it.
                dataRowProj = dataRowBase
                Dim id_base As Object() = (From x In dataRowBase.Table.PrimaryKey Select dataRowProj(x.ColumnName)).ToArray
                dataRowProj = dataTableProj.Rows.Find(id_base)
            Else
                If dataTableProj.Rows.Count = 1 Then
                    dataRowProj = dataTableProj.Rows(0)
                End If
            End If
        End If
        Return dataRowProj
    End Function

    ''' <summary>
    ''' Maps the four speed modes to the prefixes OP, PK, R and H, the same prefixes used by the
    ''' _EMISSIONS columns of H_ENERGY_BREAKDOWN. Any other mode throws.
    ''' </summary>
    Function mode_str_by_id(ByVal modeId As MODES) As String
        Dim sMode As String
        Select Case modeId
            Case MODES.OFF_PEAK
                sMode = "OP"
            Case MODES.PEAK
                sMode = "PK"
            Case MODES.RURAL
                sMode = "R"
            Case MODES.HIGHWAY
                sMode = "H"
            Case Else
                Throw New Exception("This speed mode does not exists.")
        End Select
        Return sMode
    End Function


    ''' <summary>
    ''' A Short input is treated as an id and checked with Find on the id table's primary key. A
    ''' Double is matched against VALUE when the table has that column; other input is matched as
    ''' text against NAME, with single quotes doubled for the filter expression. Exactly one match
    ''' returns that row's key; zero or several matches return DBNull. A non-Double value for a
    ''' table with a VALUE column gets an Exception object back as the return value.
    ''' </summary>
    Public Function get_id_col_val(ByRef colName As String, ByVal valObj As Object) As Object
        Dim exp As Object = New Exception("Input value wan invalid.")
        Dim col As New COLUMN(colName, False)
        Dim idTable As DataTable = col.get_table_id
        Dim dataRows As DataRow()
        If TypeOf valObj Is Short Then
            Dim foundRow As DataRow = idTable.Rows.Find(New Object() {valObj})
            If foundRow IsNot Nothing Then
                dataRows = New DataRow() {foundRow}
            Else
                dataRows = New DataRow(-1) {}
            End If
        Else
            If idTable.Columns.Contains("VALUE") Then
                Dim value As Double
                If TypeOf valObj Is Double Then
                    value = CDbl(valObj)
                Else
                    Return New Exception("Slope value is incorrect.")
                End If
                ' InvariantCulture keeps a dot as the decimal separator, so 2.5 becomes "[VALUE] =
                ' 2.5" in any locale.
                dataRows = idTable.Select("[VALUE] = " & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            Else
                dataRows = idTable.Select("[NAME] = '" & Replace(CStr(valObj), "'", "''") & "'")
            End If
        End If
        If dataRows.Length = 1 Then
            Return dataRows(0)(idTable.PrimaryKey(0).ColumnName)
        Else
            Return DBNull.Value
        End If
    End Function

    ''' <summary>
    ''' All spaces are removed first, so "FUEL_ID = 12" becomes "FUEL_ID=12" and returns 12. For
    ''' "FUEL_ID=3)", the two characters "3)" fail to parse and the one-character attempt returns 3.
    ''' </summary>
    Public Function get_column_filter(ByVal colName As String, ByVal filter As String) As Short
        filter = filter.Replace(" ", "")
        If filter.IndexOf(colName & "=") > -1 Then
            Dim id As Short
            ' At most two characters after "=" are parsed. Two are tried when at least two
            ' characters remain; otherwise only the first digit is read. Returns -1 if the column
            ' is not in the filter or nothing parses.
            If filter.IndexOf(colName & "=") + (colName & "=").Length + 2 <= filter.Length AndAlso Short.TryParse(filter.Substring(filter.IndexOf(colName & "=") + (colName & "=").Length, 2), id) Then
                Return id
            ElseIf Short.TryParse(filter.Substring(filter.IndexOf(colName & "=") + (colName & "=").Length, 1), id) Then
                Return id
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' The filter must contain POLLUTANT_ID. The text after it is split on "=", and the leading
    ''' digits of the next piece are read. For example, "YEAR=1 AND POLLUTANT_ID = 7 AND FUEL_ID=2"
    ''' becomes "...POLLUTANT_ID=7ANDFUEL_ID=2"; the split gives "7ANDFUEL_ID" and the result is 7.
    ''' If no "=" follows, the method returns 0.
    ''' </summary>
    Public Function get_pollutant_id(ByVal filter As String) As Short
        Dim pollutant_id As Short
        Dim spl_str As String() = {"POLLUTANT_ID"}
        filter = filter.Replace(" ", "")
        Dim arr As String() = filter.Split(spl_str, StringSplitOptions.None)
        arr = arr(1).Split("="c)
        If arr.Length > 1 Then
            pollutant_id = Convert.ToInt16(New String(arr(1).TakeWhile(AddressOf Char.IsDigit).ToArray()))
        End If
        Return pollutant_id
    End Function

End Class

Public Class TechFuncs
    ''' <summary>
    ''' A vehicle counts as having technologies when any of slots 1 to 3 in BASE.tB_VEHICLES holds a
    ''' _TECH_ID. The method returns the distinct VEH_IDs of those vehicles when hasTechs is True,
    ''' or of vehicles with no technology when it is False.
    ''' </summary>
    Public Function get_ids(ByVal hasTechs As Boolean) As Short()
        Dim ids As Short() = New Short(-1) {}
        For Each dataRowVehicle As DataRow In BASE.tB_VEHICLES.Rows
            If Not dataRowVehicle("1_TECH_ID") Is DBNull.Value OrElse Not dataRowVehicle("2_TECH_ID") Is DBNull.Value OrElse Not dataRowVehicle("3_TECH_ID") Is DBNull.Value Then
                If hasTechs Then
                    array_insert(ids, CShort(dataRowVehicle("VEH_ID").ToString))
                End If
            Else
                If Not hasTechs Then
                    array_insert(ids, CShort(dataRowVehicle("VEH_ID").ToString))
                End If
            End If
        Next
        Return ids.Distinct.ToArray
    End Function
    ''' <summary>
    ''' Produces a comma-separated id list for use inside an IN(...) filter expression; an empty id
    ''' list gives an empty string.
    ''' </summary>
    Public Function get_ids_string(ByVal hasTechs As Boolean) As String
        Return String.Join(",", get_ids(hasTechs))
    End Function

    ''' <summary>
    ''' Counts slots 1 to 4 that both exist as columns and are non-null; the column check lets
    ''' tables without a 4_TECH_ID column work.
    ''' </summary>
    Public Function techs_count(ByRef dataRowVehicle As DataRow) As Short
        Dim count As Integer = 0
        For i As Integer = 1 To 4
            If has_tech_index(dataRowVehicle, CShort(i)) Then
                count += 1
            End If
        Next
        Return CShort(count)
    End Function
    ''' <summary>
    ''' Returns the technology ids of slots 1 to 3 in slot order, or the single value -1 when none
    ''' are set, so the array is never empty.
    ''' </summary>
    Public Function Techs(ByRef dataRowVehicle As DataRow) As Short()
        Dim technologies As Short() = New Short(-1) {}
        For i As Integer = 1 To 3
            If Not dataRowVehicle(i & "_TECH_ID") Is DBNull.Value Then
                array_insert(technologies, CShort(dataRowVehicle(i & "_TECH_ID")))
            End If
        Next
        If technologies.Length = 0 Then
            array_insert(technologies, -1)
        End If
        Return technologies
    End Function
    Public Function has_tech_index(ByRef dataRowVehicle As DataRow, ByVal techIndex As Short) As Boolean
        Return dataRowVehicle.Table.Columns.Contains(techIndex & "_TECH_ID") AndAlso Not dataRowVehicle(techIndex & "_TECH_ID") Is DBNull.Value
    End Function
    ''' <summary>
    ''' True when any existing slot from 1 to 4 holds techId.
    ''' </summary>
    Public Function has_tech_id(ByRef dataRowVehicle As DataRow, ByVal techId As Short) As Boolean
        For i As Integer = 1 To 4
            If has_tech_index(dataRowVehicle, CShort(i)) AndAlso dataRowVehicle(i & "_TECH_ID") = techId Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the 1-based slot holding techId, taking the first match, or -1 when no slot holds
    ''' it.
    ''' </summary>
    Public Function tech_index(ByRef dataRowVehicle As DataRow, ByVal techId As Short) As Integer
        If has_tech_id(dataRowVehicle, techId) Then
            For i As Integer = 1 To 4
                If has_tech_index(dataRowVehicle, CShort(i)) AndAlso dataRowVehicle(i & "_TECH_ID") = techId Then
                    Return i
                End If
            Next
        End If
        Return -1
    End Function
End Class
