' Makes a given year the active year. The background part saves the current year's tables to the
' database, clears the year datasets and reloads each table with the chosen year's rows, then sets
' PROJECT.active_year and rebuilds the vehicle flags and CO2 correction rows that depend on it.
' The completion part clears the active year on error and, when autorun is set, rewrites default
' fuel-blend rows before recalculating blends.
Option Explicit On

Public Class worker_year_select
    Inherits worker_base
    Private ReadOnly year_to_select As Int16

    ''' <summary>
    ''' When set, the project is marked changed after completion, even after an error.
    ''' </summary>
    Private mark_project_changed As Boolean

    ''' <summary>
    ''' Set only through setAutoRun and read when the worker completes.
    ''' </summary>
    Private autorun As Boolean

    Sub New(ByVal year_to_select As Int16, ByVal mark_project_changed As Boolean)
        MyBase.New("Selecting year [" + year_to_select.ToString() + "]", False, PROGRES_TYPE.YEAR_SELECT)
        Me.year_to_select = year_to_select
        Me.mark_project_changed = mark_project_changed
        Me.autorun = False
    End Sub

    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        ' Selecting the year that is already active just fills the progress and returns;
        ' completion then runs as a success with e.Result unset.
        If Not (PROJECT.active_year Is Nothing) AndAlso PROJECT.active_year.year_ID = year_to_select Then
            ProgVal += progressMax.Value
            Return
        End If
        ProgVal += 1

        If Array.IndexOf(PROJECT.years, year_to_select) < 0 Then
            Throw New worker_warning_error("Year " + year_to_select.ToString + " does not exists in the project.")
        End If

        'save active year to base
        If Not (PROJECT.active_year Is Nothing) Then
            SaveCurrentYear(e)
        Else
            ' With no active year there is nothing to save, but the 3 steps per table that
            ' SaveCurrentYear would report are added at once to keep the count aligned.
            ProgVal += (3 * PROJECT.table_count_with_year)
        End If


        'Clear old base years

        For Each ds As DataSet In BASE.datasets
            ' Unsaved edits in the base datasets are discarded before loading.
            ds.RejectChanges()
        Next
        ProgVal += 1
        For Each dsy As DataSet In PROJECT.datasets_with_year

            ' tI_DATASET is not reloaded; its tables are counted as done.
            If dsy Is PROJECT.tI_DATASET Then
                ProgVal += 3 * dsy.Tables.Count
            Else
                dsy.Clear()
                dsy.AcceptChanges()

                ' Tables are walked by index from the end, so tables appended to the dataset
                ' during the loop are not visited.
                For ii As Int32 = dsy.Tables.Count - 1 To 0 Step -1
                    Dim dt As DataTable = dsy.Tables(ii)
                    ' Only tables without a space in their name are loaded: the chosen year's rows
                    ' are merged into the cleared table, accepted, sorted and then split into
                    ' scenario tables.
                    If dt.TableName.IndexOf(" ") = -1 Then
                        Dim load_query As String = "SELECT " + dt.TableName + ".* FROM " + dt.TableName + " WHERE YEAR = " + year_to_select.ToString


                        Using dt2 As DataTable = DATA_BASE.get_datatable(load_query, PROJECT.sqlce_con, dt.TableName, Nothing, False)

                            Dim target_table As DataTable = dsy.Tables(dt.TableName)

                            DATA_TABLES.merge_rows(target_table, dt2.Select)
                        End Using


                        dsy.Tables(dt.TableName).AcceptChanges()

                        Dim srt As New sorting(dsy.Tables(dt.TableName))
                        srt.add_sort_cols()

                        ProgVal += 1
                        PROJECT.scenario_funcs.split_scenario_tables(dsy.Tables(dt.TableName))

                        ProgVal += 1


                    Else

                        'no need to laod the scenario
                        ProgVal += 3
                    End If
                Next

            End If

        Next

        If Not DATA_BASE.shrink(PROJECT.sqlce_con, EMPTY_DB.NO) Then
            Throw New Exception("Error compacting database")
        End If

        ProgVal += 1
        ' active_year must be set before SyncYearTables, which reads its actual year.
        PROJECT.active_year = New year(year_to_select)
        sync_vehicles()

        SyncYearTables()

        e.Result = True

    End Sub


    ''' <summary>
    ''' With autorun on success, each segment and fuel pair is checked against the base default
    ''' blends: where the base first blend is 2 the year's row is deleted, otherwise it is created
    ''' or updated with blend 2 for petrol and 8 for diesel, other fuels keeping their value.
    ''' Accepting each row makes deletions final at once.
    ''' </summary>
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If Not e.Error Is Nothing Then

            ERROR_LOGGER.LOG(e.Error, "Select year")


            ErrorMessage("Error while selecting year.", e.Error)
            PROJECT.active_year = Nothing
            PROJECT.year_funcs.Close()
        ElseIf e.Cancelled Then

        Else
            If Me.autorun Then

                'delete all t=1 options
                For Each seg In BASE.tA_SEGMENT.Rows
                    For Each rep_id In System.Enum.GetValues(GetType(FUELS))

                        Dim row As DataRow = BASE.tB_PARAMS_DEFAULT_FUELBLENDS.Rows.Find(New Object() {rep_id, seg("SEGMENT_ID")})
                        Dim record_RE As DataRow = PROJECT.tE_PARAMS_DEFAULT_FUELBLENDS.Rows.Find(New Object() {rep_id, seg("SEGMENT_ID")})
                        If Not row Is Nothing Then
                            If row.Item("1_BLEND_ID").Equals(2) Then

                                If Not record_RE Is Nothing Then
                                    record_RE.Delete()
                                End If

                            Else

                                'exei vazw t = 1
                                If record_RE Is Nothing Then
                                    record_RE = PROJECT.tE_PARAMS_DEFAULT_FUELBLENDS.NewRow
                                End If
                                record_RE("YEAR") = PROJECT.active_year.year_ID
                                record_RE("FUEL_ID") = rep_id
                                record_RE("SEGMENT_ID") = seg("SEGMENT_ID")
                                If rep_id = FUELS.PETROL Then
                                    record_RE("1_BLEND_ID") = 2
                                ElseIf rep_id = FUELS.DIESEL Then
                                    record_RE("1_BLEND_ID") = 8
                                End If

                                If record_RE.RowState = DataRowState.Detached Then
                                    PROJECT.tE_PARAMS_DEFAULT_FUELBLENDS.Rows.Add(record_RE)
                                End If

                            End If
                            If Not record_RE Is Nothing Then
                                record_RE.AcceptChanges()
                            End If
                        End If
                    Next
                Next
                PROJECT.blend_funcs.main_blends()
                PROJECT.tE_INPUT_VEHICLES_BLENDS.AcceptChanges()
            End If

        End If

        If Me.mark_project_changed Then
            PROJECT.Changed()
        End If
    End Sub

    ''' <summary>
    ''' Sets INCLUDE on base vehicles to match the year's vehicle table: all cleared, then set for
    ''' each VEH_ID found there; accepting keeps the flag changes out of pending changes.
    ''' </summary>
    Private Sub sync_vehicles()

        For Each row_vehicle As DataRow In BASE.tB_VEHICLES.Rows
            row_vehicle("INCLUDE") = False
        Next


        For Each row_vehicle_year As DataRow In PROJECT.tE_VEHICLES.Rows
            Dim row_vehicle_base As DataRow = BASE.tB_VEHICLES.Rows.Find(row_vehicle_year("VEH_ID"))
            If Not row_vehicle_base Is Nothing Then
                row_vehicle_base("INCLUDE") = True
            End If
        Next
        BASE.tB_VEHICLES.AcceptChanges()


    End Sub

    Public ReadOnly Property year As Int16
        Get
            Return Me.year_to_select
        End Get
    End Property

    Public ReadOnly Property entity_year As String
        Get
            ' Returns the year's LABEL from tD_YEAR, or the year number as text when no row is
            ' found.
            Dim year_add_row As DataRow = PROJECT.tD_YEAR.Rows.Find(Me.year_to_select)
            If Not year_add_row Is Nothing Then
                Return CStr(year_add_row("LABEL"))
            End If
            Return Me.year_to_select.ToString
        End Get
    End Property

    ''' <summary>
    ''' Takes effect only if set before the worker completes.
    ''' </summary>
    Public Sub setAutoRun(ByVal autorun As Boolean)
        Me.autorun = autorun
    End Sub
End Class
