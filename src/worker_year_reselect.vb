''' <summary>
''' Loads one project year into memory: it discards unsaved edits to the base datasets, reloads each
''' year dataset except PROJECT.tI_DATASET with that year's rows from the database, compacts the
''' database and makes the year active. The base vehicle INCLUDE flags are then rebuilt from the
''' loaded tE_VEHICLES before SyncYearTables runs.
''' </summary>
Public Class worker_year_reselect
    Inherits worker_base
#Region "Variables"
    Private year_to_select As Short
#End Region
#Region "Constructors"
    Sub New(ByVal year_to_select As Short)
        MyBase.New("Selecting year [" & year_to_select.ToString & "]", False, PROGRES_TYPE.YEAR_RESELECT, "")
        Me.year_to_select = year_to_select
    End Sub
#End Region
#Region "Backworker"
    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ProgVal += 1

        ' A year not listed in PROJECT.years is refused before anything is cleared.
        If Array.IndexOf(PROJECT.years, year_to_select) < 0 Then Throw New worker_warning_error("Year " & year_to_select & " does not exists in the project.")

        For Each ds As DataSet In BASE.datasets
            ds.RejectChanges()
        Next

        ProgVal += 1

        For Each ds As DataSet In PROJECT.datasets_with_year
            If ds Is PROJECT.tI_DATASET Then
                ProgVal += 3 * ds.Tables.Count
                Continue For
            End If

            ds.Clear()
            ds.AcceptChanges()
            For i As Integer = ds.Tables.Count - 1 To 0 Step -1
                Dim dt_tmp As DataTable
                Dim dt As DataTable = ds.Tables(i)
                ' Only tables whose names contain no space are queried; each gets its rows for the
                ' chosen year, then is sorted and split by scenario.
                If dt.TableName.IndexOf(" ") = -1 Then
                    dt_tmp = get_datatable("SELECT " & dt.TableName & ".* FROM " & dt.TableName & " WHERE YEAR = " & year_to_select, PROJECT.sqlce_con, dt.TableName, Nothing, False)
                    merge_rows(ds.Tables(dt.TableName), dt_tmp.Select)
                    ds.Tables(dt.TableName).AcceptChanges()
                    Dim sort As New sorting(ds.Tables(dt.TableName))
                    sort.add_sort_cols()
                    ProgVal += 1
                    PROJECT.scenario_funcs.split_scenario_tables(ds.Tables(dt.TableName))
                    ProgVal += 1
                Else
                    ProgVal += 3
                End If
            Next
        Next

        If Not shrink(PROJECT.sqlce_con, EMPTY_DB.NO) Then Throw New Exception("Error compacting database")
        ProgVal += 1

        ' active_year is set before the vehicle and year-table syncs that follow.
        PROJECT.active_year = New year(year_to_select)

        sync_vehicles()
        SyncYearTables()

        e.Result = True
    End Sub
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If Not (e.Error Is Nothing) Then
            ERROR_LOGGER.LOG(e.Error, "Select year")
            ErrorMessage("Error while selecting year.", e.Error)
            ' On error no year is left active and the year is closed.
            PROJECT.active_year = Nothing
            PROJECT.year_funcs.Close()
        Else
            If e.Cancelled Then
                Return
            End If
            ' On success every copert_grid placed directly on a child form of the main window is
            ' submitted.
            For Each frm As Form In frm_main_obj.MdiChildren
                For Each ctr As Control In frm.Controls
                    If Not TypeOf ctr Is copert_grid Then Continue For
                    CType(ctr, copert_grid).submit()
                Next
            Next
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Resets INCLUDE on every base vehicle, then sets it for each VEH_ID in tE_VEHICLES, so the
    ''' base flags match the loaded year's selection exactly.
    ''' </summary>
    Private Sub sync_vehicles()
        Dim dr_veh, dr_select As DataRow
        For Each dr_veh In BASE.tB_VEHICLES.Rows
            dr_veh("INCLUDE") = False
        Next
        For Each dr_select In PROJECT.tE_VEHICLES.Rows
            dr_veh = BASE.tB_VEHICLES.Rows.Find(dr_select("VEH_ID"))
            dr_veh("INCLUDE") = True
        Next
        BASE.tB_VEHICLES.AcceptChanges()
    End Sub
End Class
