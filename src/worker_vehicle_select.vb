''' <summary>
''' Selects vehicles for the project: it sets the INCLUDE flag on the base vehicle table for a
''' category or a list of ids, rebuilds PROJECT.tE_VEHICLES from the included rows and their linked
''' ids, then removes rows of unselected vehicles from the year datasets. The constructor chosen
''' sets cat, which decides both the validation and the filter used in BackworkerDoWork. The base
''' flags and tE_VEHICLES are updated in memory first; sync_vehs and SyncYearTables then work from
''' that selection.
''' </summary>
Public Class worker_vehicle_select
    Inherits worker_base
#Region "Variables"
    Private Const msg As String = "Selecting vehicles"
    Private cat As Boolean
    Private veh_cats As VEH_CATS
    Private veh_ids() As Short
    Private all_years As Boolean
    Private clear_others As Boolean
#End Region
#Region "Constructors"
    Sub New(ByVal veh_cats As VEH_CATS, ByVal all_years As Boolean, ByVal clear_others As Boolean)
        MyBase.New(msg, False, PROGRES_TYPE.VEHICLE_SELECT, "")
        cat = True
        Me.veh_cats = veh_cats
        Me.all_years = all_years
        Me.clear_others = clear_others
    End Sub
    Sub New(ByVal veh_id As Short, ByVal all_years As Boolean, ByVal clear_others As Boolean)
        MyBase.New(msg, False, PROGRES_TYPE.VEHICLE_SELECT, "")
        cat = False
        veh_ids = {veh_id}
        Me.all_years = all_years
        Me.clear_others = clear_others
    End Sub
    Sub New(ByVal veh_ids() As Short, ByVal all_years As Boolean, ByVal clear_others As Boolean)
        MyBase.New(msg, False, PROGRES_TYPE.VEHICLE_SELECT, "")
        cat = False
        Me.veh_ids = veh_ids
        Me.all_years = all_years
        Me.clear_others = clear_others
    End Sub
#End Region
#Region "Backworker"
    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim veh_filter As String
        Dim drs_veh() As DataRow
        Dim _dr_filter As DataRow
        Dim _dr_veh As DataRow, y_dr_veh As DataRow
        Dim _veh_id As Short

        ProgVal += 1

        'validate
        If (PROJECT.active_year Is Nothing) Then Throw New worker_warning_error("No active " & PROJECT.properties.EntityLabel)
        If cat Then
            Dim _cats() As VEH_CATS
            _cats = CType([Enum].GetValues(GetType(VEH_CATS)), VEH_CATS())

            ' The category must be one of the enum's defined values.
            If (Array.IndexOf(_cats, veh_cats) < 0) Then Throw New worker_warning_error("Please select a valid vehicle category")
        Else
            ' Every id must exist in the base table before any flag changes, so one bad id leaves
            ' the selection untouched.
            For Each _veh_id In veh_ids
                _dr_veh = BASE.tB_VEHICLES.Rows.Find(_veh_id)
                If (_dr_veh Is Nothing) Then Throw New worker_warning_error("Cannot find vehicle with id : " & _veh_id)
            Next
        End If

        'getting filters
        veh_filter = "1 = 1"
        If cat Then
            ' A category of value zero converts to False and adds no condition, so every vehicle
            ' is selected.
            If veh_cats Then veh_filter &= " AND [CATEGORY_ID] = " & veh_cats
        Else
            If veh_ids.Length > 0 Then
                veh_filter &= " AND [VEH_ID] IN(" & String.Join(", ", veh_ids) & ")"
            ElseIf veh_ids.Length = 0 Then
                veh_filter &= " AND [VEH_ID] IN(666)"
            End If
        End If

        ' Without clear_others, INCLUDE is only raised here, so vehicles already flagged stay flagged.
        If Me.clear_others Then
            For Each _dr_veh In BASE.tB_VEHICLES.Rows
                _dr_veh("INCLUDE") = False
            Next
        End If
        drs_veh = BASE.tB_VEHICLES.Select(veh_filter)
        For Each _dr_veh In drs_veh
            _dr_veh("INCLUDE") = True
        Next
        ' For a row whose VEH_ID equals its own 1_VEH_ID, the row named by 2_VEH_ID takes the same
        ' INCLUDE value, so linked vehicles are selected together.
        For Each _dr_veh In BASE.tB_VEHICLES.Select("[2_VEH_ID] IS NOT NULL")
            If _dr_veh("VEH_ID").Equals(_dr_veh("1_VEH_ID")) Then
                y_dr_veh = BASE.tB_VEHICLES.Rows.Find(_dr_veh("2_VEH_ID"))
                y_dr_veh("INCLUDE") = _dr_veh("INCLUDE")
            End If
        Next
        BASE.tB_VEHICLES.AcceptChanges()

        Dim veh_cols() As String = {"VEH_ID", "1_VEH_ID", "2_VEH_ID"}
        If Me.clear_others Then
            PROJECT.tE_VEHICLES.Clear()
        End If
        ' Each included row adds up to three entries, one for VEH_ID and one for each non-null
        ' linked id; Find on the table key skips ids already present.
        For Each _dr_veh In BASE.tB_VEHICLES.Select("[INCLUDE] = TRUE")
            For Each c In veh_cols
                If _dr_veh(c) Is DBNull.Value Then Continue For
                _dr_filter = PROJECT.tE_VEHICLES.Rows.Find(_dr_veh(c))
                If _dr_filter Is Nothing Then
                    _dr_filter = PROJECT.tE_VEHICLES.NewRow
                    _dr_filter("YEAR") = PROJECT.active_year.year_ID
                    _dr_filter("VEH_ID") = _dr_veh(c)
                    PROJECT.tE_VEHICLES.Rows.Add(_dr_filter)
                End If
            Next
        Next
        PROJECT.tE_VEHICLES.AcceptChanges()

        ' This removal runs after the additions, so an id listed by both an included and an
        ' excluded row ends up removed.
        For Each _dr_veh In BASE.tB_VEHICLES.Select("[INCLUDE] = FALSE")
            For Each c In veh_cols
                If _dr_veh(c) Is DBNull.Value Then Continue For
                _dr_filter = PROJECT.tE_VEHICLES.Rows.Find(_dr_veh(c))
                If _dr_filter Is Nothing Then Continue For
                _dr_filter.Delete()
            Next
        Next
        PROJECT.tE_VEHICLES.AcceptChanges()

        sync_vehs()

        SyncYearTables()

        e.Result = True
    End Sub
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If Not (e.Error Is Nothing) Then
            ERROR_LOGGER.LOG(e.Error, "Vehicle select")
            ErrorMessage("Error while selecting vehicles.", e.Error)
        Else
            If e.Cancelled Then
                Return
            End If

            ' On success the data forms are refreshed and the active year and project are marked
            ' as changed.
            PROJECT.controls_funcs.refresh_data_forms()

            If Not (PROJECT.active_year Is Nothing) Then PROJECT.active_year.changed()
            PROJECT.Changed()
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Removes rows of unselected vehicles from every year table with a VEH_ID column, using the
    ''' negated project vehicle filter; ProgVal advances one unit per table.
    ''' </summary>
    Private Sub sync_vehs()
        Dim ds As DataSet
        Dim dt As DataTable
        'Getting vehicle filter
        Dim veh_filter As String
        veh_filter = PROJECT.vehicle_funcs.get_vehicle_filter("")
        Dim veh_out_filter As String = " NOT (" & veh_filter & ")"
        For Each ds In PROJECT.datasets_with_year
            For Each dt In ds.Tables
                If dt.Columns.Contains("VEH_ID") Then
                    DATA_TABLES.remove_rows(dt, veh_out_filter)

                    If Me.all_years Then
                        ' With all_years the same rows are also deleted from the database for
                        ' every project year; tables whose names contain a space get no SQL.
                        If dt.TableName.IndexOf(" ") = -1 Then exec_sql("DELETE FROM " & dt.TableName & " WHERE YEAR IN(" & String.Join(",", PROJECT.years) & ") AND " & veh_out_filter, PROJECT.sqlce_con)
                        If dt.TableName = PROJECT.tE_VEHICLES.TableName Then
                            ' For the vehicle table, the selected rows of all years are replaced
                            ' by one row per year and vehicle; two vehicles and years 2015 and
                            ' 2020 give four rows.
                            exec_sql("DELETE FROM " & dt.TableName & " WHERE YEAR IN(" & String.Join(",", PROJECT.years) & ") AND " & veh_filter, PROJECT.sqlce_con)
                            Dim tmp_dt As DataTable = dt.Clone
                            ' The clone has no primary key so one VEH_ID can appear once per year;
                            ' Rows.Add fills YEAR and VEH_ID as the first two columns.
                            tmp_dt.PrimaryKey = New DataColumn() {}
                            For Each dr As DataRow In dt.Rows
                                For Each y As Short In PROJECT.years
                                    tmp_dt.Rows.Add(y, dr("VEH_ID"))
                                Next
                            Next
                            tmp_dt.AcceptChanges()
                            bulk_save_table(PROJECT.sqlce_con, tmp_dt, "")
                        End If
                    End If
                End If
                ProgVal += 1
            Next
        Next

        ds = Nothing
        dt = Nothing
    End Sub
End Class
''' <summary>
''' Exception for user-facing problems such as failed validation; workers throw it with the message
''' to show, and BackworkerFinished hands it to ErrorMessage.
''' </summary>
Friend Class worker_warning_error
    Inherits Exception
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class
