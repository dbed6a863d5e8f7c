' Acts as the entry point for operations on project years and holds the helpers that write year
' rows into the project tables and delete them. Most YearFuncs methods only build a worker from
' their arguments and call its Init method. copy_properties is the exception: it edits year
' settings directly through the year class. year_add_base turns the requested years into YEAR keys
' and then either writes D_YEAR rows or fills a table supplied by the caller. It makes one key per
' year in year mode or when copying, and one key per year and entity pair in entity mode.
' year_remove_base deletes the given years from every table in the year-keyed datasets, both with
' SQL and through DATA_TABLES.remove_rows, and then deletes the D_YEAR rows.
Imports DevExpress.XtraEditors

Public Class YearFuncs
    Public Sub AddEntity(ByVal records As List(Of Entity), ByVal hasAlreadyEntities As Boolean, Optional ByVal yearsActualToAdd As Short() = Nothing)

        Dim worker As New worker_entity_add(records, hasAlreadyEntities, yearsActualToAdd)
        worker.Init()

    End Sub
    ''' <summary>
    ''' Labels and years are passed as parallel arrays, so position i of yearLabels names position i
    ''' of years; the final False marks this as an add, not a copy.
    ''' </summary>
    Public Sub Add(ByVal yearLabels As String(), ByVal years As Short(), Optional ByVal yearCopy As Short = -1)
        Dim worker As New worker_year_add(yearLabels, years, yearCopy, False)
        worker.Init()
    End Sub
    ''' <summary>
    ''' Labels are made from the year numbers themselves, so year 2012 gets the label "2012".
    ''' </summary>
    Public Sub Add(ByVal years As Short(), Optional ByVal yearCopy As Short = -1)
        Dim worker As New worker_year_add(Array.ConvertAll(years, Function(x) x.ToString()), years, yearCopy, False)
        worker.Init()
    End Sub
    Public Sub change_flags(ByVal noEvap As Boolean)
        Dim worker As New worker_year_change_flags(noEvap)
        worker.Init()
    End Sub
    Public Sub Selects(ByVal year As Short, Optional ByVal markProjectChanged As Boolean = True)
        Dim worker As New worker_year_select(year, markProjectChanged)
        worker.Init()
    End Sub
    Public Sub Remove(ByVal years() As Short, Optional ByVal cancelable As Boolean = True)
        Dim worker As New worker_year_remove(years)
        worker.Init()
    End Sub
    Public Sub RemoveEntity(ByVal years() As Short, ByVal entitiesId() As Short)
        Dim worker As New worker_entity_remove(entitiesId, years)
        worker.Init()
    End Sub
    ''' <summary>
    ''' Uses the same worker as Add but with the copy flag set to True, which makes year_add_base
    ''' use the given years directly as keys even in entity mode.
    ''' </summary>
    Public Sub Copy(ByVal yearCopy As Short, ByVal years As Short())
        Dim worker As New worker_year_add(Array.ConvertAll(years, Function(x) x.ToString()), years, yearCopy, True)
        worker.Init()
    End Sub
    Public Sub Close()
        Dim worker As New worker_year_close
        worker.Init()
    End Sub

    ''' <summary>
    ''' Both existence checks run before the Try, so a missing source or target year is thrown to
    ''' the caller instead of being logged and shown in a message box.
    ''' </summary>
    Public Sub copy_properties(ByVal yearSource As Short, ByVal yearsTarget As Short())

        If Not Array.IndexOf(PROJECT.years, yearSource) >= 0 Then
            Throw New Exception("Year " & yearSource & " does not exists in the project.")
        End If
        For Each year As Short In yearsTarget
            If Not Array.IndexOf(PROJECT.years, year) >= 0 Then
                Throw New Exception("Year " & year & " does not exists in the project.")
            End If
        Next

        Dim y As year
        Dim y_source As year
        Try
            PROGRESS.Max = 1
            PROGRESS.SetStatus("Copying properties", 1)

            ' Building a year creates its E_INPUT_YEARS row if it is missing; each setter below
            ' writes the value and marks the year edited only when it differs from the source's
            ' value.
            y_source = New year(yearSource)
            For Each k As Short In yearsTarget
                If k = yearSource Then Continue For
                If Array.IndexOf(PROJECT.years, k) < 0 Then Continue For
                y = New year(k)
                y.mil_deg_type = y_source.mil_deg_type
                y.lube_effect = y_source.lube_effect
                y.ac_effect = y_source.ac_effect
                y.fuel_balance = y_source.fuel_balance
                y.co2_effect = y_source.co2_effect
                y.no_evap = y_source.no_evap
            Next
            ' The setters have already accepted their own rows; this also leaves tD_YEAR, whose
            ' DATE_EDITED they stamped, with no pending changes.
            PROJECT.tD_YEAR.AcceptChanges()
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Copy year properties")
            XtraMessageBox.Show("Error while copying properties to other years", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            PROGRESS.Reset()
        End Try
    End Sub
End Class
''' <summary>
''' Holds the YEAR keys to add; in entity mode it also holds two maps from each key back to its
''' actual year and to its entity id.
''' </summary>
Public Class year_add_base
    Private yearIDsAdd As Short()
    Private years_labels_to_add As String() '2012_2 (label)
    Private years_actual_to_add As Short() '2012
    Private entityYears As Dictionary(Of Integer, Integer)
    Private entityIds As Dictionary(Of Integer, Integer)

    Public Sub New(ByVal years_labels_to_add() As String, ByVal years_actual_to_add() As Short, ByVal is_copying As Boolean)
        Me.years_labels_to_add = years_labels_to_add
        Me.years_actual_to_add = years_actual_to_add

        entityYears = New Dictionary(Of Integer, Integer)
        entityIds = New Dictionary(Of Integer, Integer)

        ' In entity mode each key is the year times the entity id, so year 2012 with entity 3
        ' gives key 6036, which maps back to 2012 and 3; Dictionary.Add throws if two pairs give
        ' the same product.
        If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Or is_copying Then
            ReDim yearIDsAdd(years_actual_to_add.Length - 1)
            Array.Copy(years_actual_to_add, yearIDsAdd, years_actual_to_add.Length)
        ElseIf PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY Then
            ReDim yearIDsAdd(-1)
            For Each year As Short In years_actual_to_add
                For Each row In PROJECT.tD_Entity.Rows
                    Dim entityId = row("ENTITY_ID")
                    entityYears.Add(year * entityId, year)
                    entityIds.Add(year * entityId, entityId)
                    array_insert(yearIDsAdd, year * entityId)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' A D_YEAR row already holding the key is found through the table's primary key and reused, so
    ''' adding a year again resets its label and dates instead of adding a duplicate row.
    ''' </summary>
    Public Sub add_years_to_base()
        Dim restored_row As DataRow
        For Each year As Short In yearIDsAdd
            restored_row = PROJECT.tD_YEAR.Rows.Find(year)
            If restored_row Is Nothing Then
                restored_row = PROJECT.tD_YEAR.NewRow
            End If
            restored_row("YEAR") = year
            If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Then
                ' The index lookup works because in year mode yearIDsAdd is a copy of
                ' years_actual_to_add, so each key has the same position in both arrays as its
                ' label.
                restored_row("LABEL") = years_labels_to_add(Array.IndexOf(yearIDsAdd, year))
                restored_row("ACTUAL_YEAR") = years_actual_to_add(Array.IndexOf(yearIDsAdd, year))
                restored_row("ENTITY_ID") = DBNull.Value
            ElseIf PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY Then
                ' Entity-mode label example: entity name followed by " ~ 2012" for key 6036 built
                ' from year 2012.
                restored_row("LABEL") = PROJECT.tD_Entity.Rows.Find(entityIds(year))("ENTITY_NAME") & " ~ " & entityYears(year)
                restored_row("ACTUAL_YEAR") = entityYears(year)
                restored_row("ENTITY_ID") = entityIds(year)
            End If
            restored_row("DATE_ADDED") = Now
            restored_row("DATE_LAST_RUN") = DBNull.Value
            restored_row("DATE_EDITED") = DBNull.Value

            If restored_row.RowState = DataRowState.Detached Then
                PROJECT.tD_YEAR.Rows.Add(restored_row)
            End If
        Next
        ' Leaves the new and restored rows committed, so none of them shows as a pending change.
        PROJECT.tD_YEAR.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Adds a row to the caller's table for each key it lacks; every row, new or existing, then
    ''' takes DATE_LAST_RUN and DATE_EDITED from the table's first row, so the table must already
    ''' hold at least one row.
    ''' </summary>
    Public Sub copy(ByRef data_table_temp As DataTable)

        Dim row As DataRow
        For Each year As Short In yearIDsAdd
            row = data_table_temp.Rows.Find(year)
            If row Is Nothing Then
                row = data_table_temp.NewRow
                row("YEAR") = year
                row("DATE_ADDED") = Now
                row("LABEL") = years_labels_to_add(Array.IndexOf(yearIDsAdd, year))
                row("ACTUAL_YEAR") = years_actual_to_add(Array.IndexOf(yearIDsAdd, year))
            End If
            row("DATE_LAST_RUN") = data_table_temp.Rows(0)("DATE_LAST_RUN")
            row("DATE_EDITED") = data_table_temp.Rows(0)("DATE_EDITED")
            If row.RowState = DataRowState.Detached Then
                data_table_temp.Rows.Add(row)
            End If
        Next
    End Sub
    Public ReadOnly Property yearsAdded As Short()
        Get
            Return yearIDsAdd
        End Get
    End Property


End Class

Public Class year_remove_base
    Private ReadOnly years_to_remove As Short()

    Public Sub New(ByVal years_to_remove_local As Short())
        years_to_remove = years_to_remove_local
    End Sub
    ''' <summary>
    ''' Tables whose names contain a space get no SQL delete, but their rows are still removed;
    ''' ProgVal rises by one per table so the caller can track progress.
    ''' </summary>
    Public Sub remove_years_from_base(ByRef ProgVal As Int32)
        Dim data_table As DataTable
        For Each data_set As DataSet In PROJECT.datasets_with_year
            For Each data_table In data_set.Tables
                If data_table.TableName.IndexOf(" ") = -1 Then
                    DATA_BASE.exec_sql("DELETE FROM " & data_table.TableName & " WHERE YEAR IN(" & String.Join(",", years_to_remove) & ")",
                                       PROJECT.sqlce_con)
                End If
                DATA_TABLES.remove_rows(data_table, "YEAR IN(" & String.Join(",", years_to_remove) & ")")
                ProgVal += 1
            Next
        Next
        data_table = Nothing
        ' D_YEAR is cleared only after every year-keyed table has been processed.
        DATA_BASE.exec_sql("DELETE FROM D_YEAR WHERE YEAR IN(" & String.Join(",", years_to_remove) & ")",
                           PROJECT.sqlce_con)
        DATA_TABLES.remove_rows(PROJECT.tD_YEAR, "YEAR IN(" & String.Join(",", years_to_remove) & ")")
    End Sub
    Public ReadOnly Property years_for_removal As Short()
        Get
            Return years_to_remove
        End Get
    End Property

End Class
