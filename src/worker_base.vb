' Runs one long operation on a BackgroundWorker and, when more operations are created while one is
' already running, queues them in PROJECT.workerChain to run one after another under a shared
' progress bar. The constructor registers each queued worker, Init starts a worker, and
' BackworkerCompleted calls the subclass hook, settles undo and then calls Dispose. Dispose either
' starts the lowest-keyed queued worker or, when the chain is empty or stopped, ends the data
' update and resets progress. Subclasses report progress only through ProgVal, which the progress
' handler maps either to raw steps or to the worker's million-wide band of the chain.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports DevExpress.XtraEditors

Public MustInherit Class worker_base
    Implements IDisposable
    Private statusMessage As String
    Private ReadOnly supportsCancel As Boolean
    Private ReadOnly progress_type As PROGRES_TYPE
    Private ReadOnly progress_path As String
    ''' <summary>
    ''' Position in the chain: 1 for a worker created while none was running, 2 and upward for
    ''' queued ones; it also selects the worker's band of the chained progress bar.
    ''' </summary>
    Private ReadOnly workerGUID As Int32

    Protected progressMax As ProgressMax
    ''' <summary>
    ''' Width of each worker's slice of the progress bar in chain mode; worker N covers (N-1) *
    ''' 1,000,000 up to N * 1,000,000.
    ''' </summary>
    Private ReadOnly progMulti As Int64 = Convert.ToInt64(1000000)
#Region "start_Stop_Actions"

    ''' <summary>
    ''' A worker is queued only when another is already running. The first queued worker gets key 2;
    ''' later ones take the larger of count + 2 and last key + 1, so keys keep rising after
    ''' removals, e.g. a chain holding only {3} gives max(3, 4) = 4.
    ''' </summary>
    Sub New(ByVal statusMessage As String, ByVal supportsCancel As Boolean, ByVal progress_type As PROGRES_TYPE, Optional ByVal progress_path As String = "")
        If VARS.backworker Is Nothing Then
            Me.workerGUID = 1
        Else
            If PROJECT.workerChain Is Nothing Then PROJECT.workerChain = New SortedDictionary(Of Int32, worker_base)
            Me.workerGUID = If(PROJECT.workerChain.Count = 0, 2, Math.Max(PROJECT.workerChain.Count + 2, PROJECT.workerChain.Keys.Last + 1)) 'guid fpor current worker
            PROJECT.workerChain.Add(Me.workerGUID, Me)
        End If
        Me.supportsCancel = supportsCancel
        Me.statusMessage = statusMessage
        Me.progress_type = progress_type
        Me.progress_path = progress_path
        Me.progressMax = New ProgressMax(progress_type, progress_path)
        ' In single mode the bar maximum is the step count; in chain mode it is moved to the end
        ' of this worker's band, e.g. guid 3 gives 3,000,000.
        PROGRESS.Max = Me.progressMax.Value
        If Me.IsSingle Then Return
        PROGRESS.Max = Me.workerGUID * progMulti
    End Sub

    Public Sub Init()
        ' A worker still waiting in the chain does not start here; Dispose of the previous worker
        ' removes it from the chain before calling Init, which lets this check pass.
        If Not Me.IsSingle AndAlso PROJECT.workerChain.ContainsKey(Me.workerGUID) Then Return
        ' Only project create, open and year-close workers may run without an open project; any
        ' other worker throws here before a BackgroundWorker is created.
        If Not TypeOf Me Is worker_project_create AndAlso Not TypeOf Me Is worker_project_open AndAlso Not TypeOf Me Is worker_year_close AndAlso Not PROJECT.is_opened Then
            XtraMessageBox.Show("No project is loaded yet.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw New Exception("No project is loaded yet.")
        End If
        ' Cancellation is enabled whenever the project has undo, even for workers built without
        ' cancel support.
        VARS.backworker = New BackgroundWorker With {.WorkerSupportsCancellation = (Me.supportsCancel OrElse PROJECT.has_undo), .WorkerReportsProgress = True}
        With VARS.backworker
            AddHandler .DoWork, New DoWorkEventHandler(AddressOf Me.BackworkerDoWork)
            AddHandler .ProgressChanged, New ProgressChangedEventHandler(AddressOf Me.BackworkerProgressChanged)
            AddHandler .RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf Me.BackworkerCompleted)
        End With

        ' The data update is begun once per run; Dispose ends it when the run or chain finishes.
        If Not PROJECT.controls_funcs.UpdateStarted Then
            PROJECT.controls_funcs.begin_data_update()
        End If
        ' Removing before adding keeps this instance's handler from being attached twice; export
        ' workers get no per-table-load progress ticks.
        RemoveHandler DATA_BASE.event_table_load, AddressOf TableLoaded
        If Not TypeOf Me Is worker_table_export AndAlso Not TypeOf Me Is worker_table_export_years Then
            AddHandler DATA_BASE.event_table_load, AddressOf TableLoaded
        End If
        ' The step count is rebuilt at start, plus any subclass extra; the bar maximum is reset
        ' only in single mode, because in chain mode the constructor already set it to the band
        ' end.
        Me.progressMax = New ProgressMax(Me.progress_type, Me.progress_path)
        Me.progressMax.Value += ExtraMaxProg(Me.IsSingle)
        If Me.IsSingle Then
            PROGRESS.Max = Me.progressMax.Value
        End If


        VARS.backworker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Hook for subclasses that need more steps than ProgressMax gives; the flag tells whether the
    ''' worker runs outside a chain.
    ''' </summary>
    Protected Overridable Function ExtraMaxProg(ByVal is_single_worker As Boolean) As Long
        Return 0
    End Function
#End Region

#Region "Progress_Handling"

    Private _progVal As Long
    ''' <summary>
    ''' Negative values are clamped to 0. Each set raises ProgressChanged with a dummy percent of 0;
    ''' the handler computes the real position from ProgVal itself.
    ''' </summary>
    Protected Property ProgVal As Long
        Get
            Return Me._progVal
        End Get
        Set(value As Long)
            Me._progVal = Math.Max(value, 0)
            If VARS.backworker IsNot Nothing AndAlso VARS.backworker.IsBusy Then
                VARS.backworker.ReportProgress(0)
            End If
        End Set
    End Property

    Protected Sub BackworkerProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        ' A non-null UserState replaces the status text and keeps it for later updates.
        If Not e.UserState Is Nothing Then
            Me.statusMessage = e.UserState.ToString
        End If

        Dim progPerc As Int64
        If Me.IsSingle Then
            progPerc = Me.ProgVal
        Else
            ' Band start plus completed fraction: guid 2 with ProgVal 50 of 200 steps gives (1 +
            ' 0.25) * 1,000,000 = 1,250,000. Dividing two Longs with / yields a Double, so the
            ' fraction is not truncated.
            progPerc = Convert.ToInt64(((Me.workerGUID - 1) + Me.ProgVal / Me.progressMax.Value) * progMulti)
        End If
        PROGRESS.SetStatus(Me.statusMessage, progPerc)
    End Sub

    ''' <summary>
    ''' Order matters: subclass result handling first, then undo, then Dispose, which may start the
    ''' next worker.
    ''' </summary>
    Protected Sub BackworkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        RemoveHandler DATA_BASE.event_table_load, AddressOf TableLoaded
        Me.BackworkerFinished(e)
        ' On failure the bar is filled and, in chain mode, the queue is replaced by a single -1
        ' entry with no worker; Dispose finds that Nothing at the lowest key and ends the run
        ' instead of starting the rest.
        If e.Cancelled OrElse Not e.Error Is Nothing Then
            PROGRESS.Value = PROGRESS.Max
            If Not Me.IsSingle Then
                PROJECT.workerChain.Clear()
                PROJECT.workerChain.Add(-1, Nothing)
            End If
        End If
        ' Undo is settled only at the end of a run: a single worker, an empty chain, or a chain
        ' stopped by the -1 marker. Errors are logged and rolled back with apply_undo(True) like
        ' cancels; success calls apply_undo(False).
        If PROJECT.has_undo AndAlso (Me.IsSingle OrElse PROJECT.workerChain.Count = 0 OrElse (PROJECT.workerChain.Count = 1 AndAlso PROJECT.workerChain.Keys.First = -1)) Then
            If Not e.Error Is Nothing OrElse e.Cancelled Then
                If Not e.Error Is Nothing Then
                    ERROR_LOGGER.LOG(e.Error, "Workers batch run.")
                    PROJECT.apply_undo(True)
                ElseIf e.Cancelled Then
                    PROJECT.apply_undo(True)
                End If
            Else
                PROJECT.apply_undo(False)
            End If
        End If
        Me.Dispose()
    End Sub

    Protected MustOverride Sub BackworkerDoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

    Protected MustOverride Sub BackworkerFinished(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
#End Region

    ''' <summary>
    ''' The trimmed message is stored in e.Data under "COPERT_ERROR" and ends with a period unless
    ''' empty. Warning exceptions are tested first, since they are also Exceptions, and show both
    ''' texts in a warning box; other exceptions add a details section; a null exception shows only
    ''' the message.
    ''' </summary>
    Protected Sub ErrorMessage(ByVal msg As String, ByRef e As Exception)
        msg = msg.Trim
        If Not e Is Nothing Then
            e.Data.Add("COPERT_ERROR", msg)
        End If
        If Not String.IsNullOrEmpty(msg) AndAlso Not msg.Last.Equals("."c) Then
            msg += "."
        End If

        If TypeOf e Is worker_warning_error Then
            Dim msg_add As String = e.Message.Trim
            If Not String.IsNullOrEmpty(msg_add) AndAlso Not msg_add.Last.Equals("."c) Then
                msg_add += "."
            End If
            XtraMessageBox.Show(msg + Chr(13) + Chr(10) + msg_add, VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf TypeOf e Is Exception Then
            XtraMessageBox.Show(msg + Chr(13) + Chr(10) + Chr(13) + Chr(10) + " -- Details -- " + Chr(13) + Chr(10) + e.Message, VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf e Is Nothing Then
            XtraMessageBox.Show(msg, VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub TableLoaded(ByVal sender As Object, ByVal e As copert_event_args)
        ' One progress step per table-load event raised by DATA_BASE while this worker runs;
        ' BackworkerCompleted detaches the handler.
        ProgVal += 1   ' 1 / progMax
    End Sub

    Private ReadOnly Property IsSingle As Boolean
        Get
            ' Chain mode holds whenever PROJECT.workerChain exists, even for the guid 1 worker
            ' that is not in it.
            Return PROJECT.workerChain Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Writes the active year's rows back to the database: each table is joined with its scenario
    ''' tables, the year's old rows are deleted and the joined table is bulk saved. With go_prog
    ''' set, every table costs exactly three steps, skipped ones included, so callers can budget 3
    ''' per table; a pending cancel stops after the current step and sets e.Cancel.
    ''' </summary>
    Protected Sub SaveCurrentYear(ByRef e As DoWorkEventArgs, Optional ByVal go_prog As Boolean = True)
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If
        For Each ds In PROJECT.datasets_with_year
            Dim merge_table As DataTable = Nothing
            For Each tn In ds.Tables
                Dim table As DataTable = CType(tn, DataTable)
                ' Tables whose names contain a space, and all tables of tI_DATASET, are not saved.
                If table.TableName.IndexOf(" ") = -1 AndAlso Not ds Is PROJECT.tI_DATASET Then
                    merge_table = PROJECT.scenario_funcs.join_scenario_tables(table)

                    If go_prog Then
                        ProgVal += 1
                        If VARS.backworker.CancellationPending Then
                            e.Cancel = True
                            Return
                        End If
                    End If
                    'delete table
                    DATA_BASE.exec_sql("DELETE FROM " + merge_table.TableName + " WHERE YEAR  = " + PROJECT.active_year.year_ID.ToString, PROJECT.sqlce_con)

                    If go_prog Then
                        ProgVal += 1
                        If VARS.backworker.CancellationPending Then
                            e.Cancel = True
                            Return
                        End If
                    End If

                    DATA_BASE.bulk_save_table(PROJECT.sqlce_con, merge_table, "")

                    If go_prog Then
                        ProgVal += 1
                        If VARS.backworker.CancellationPending Then
                            e.Cancel = True
                            Return
                        End If
                    End If

                Else
                    If go_prog Then
                        ProgVal += 3
                        If VARS.backworker.CancellationPending Then
                            e.Cancel = True
                            Return
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds tC_INPUT_CO2_CORRECTION from scratch with one row per vehicle and calendar year,
    ''' for vehicles that have both CO2 bounds and appear in the year's vehicle table. Needs
    ''' PROJECT.active_year set.
    ''' </summary>
    Protected Sub SyncYearTables()
        BASE.tC_INPUT_CO2_CORRECTION.Clear()

        For Each baseveh As DataRow In BASE.tB_VEHICLES.Rows
            Dim yearveh As DataRow = PROJECT.tE_VEHICLES.Rows.Find(baseveh("VEH_ID"))
            If baseveh("CO2_START") IsNot DBNull.Value AndAlso baseveh("CO2_END") IsNot DBNull.Value AndAlso yearveh IsNot Nothing Then
                'insert into input co2 correction
                Dim startyear As Int16 = Convert.ToInt16(baseveh("CO2_START"))
                Dim endyear As Int16 = Convert.ToInt16(baseveh("CO2_END"))


                ' Ranges starting after the active year get no rows and the end is capped at it:
                ' 2015 to 2022 with actual year 2020 yields 2015 through 2020.
                If startyear > PROJECT.active_year.year_actual Then
                    Continue For
                End If

                If endyear > PROJECT.active_year.year_actual Then
                    endyear = PROJECT.active_year.year_actual
                End If

                For i As Int16 = startyear To endyear

                    'already inserted in the table
                    Dim row_put As DataRow = BASE.tC_INPUT_CO2_CORRECTION.Rows.Find(New Object() {baseveh("VEH_ID"), i})
                    If row_put Is Nothing Then
                        row_put = BASE.tC_INPUT_CO2_CORRECTION.NewRow
                        row_put("VEH_ID") = baseveh("VEH_ID")
                        row_put("YEAR_ID") = i

                        Dim te_co2_year As Int16 = i
                        ' Every year from 2018 on looks up the 2018 time effect, so 2019 and 2020
                        ' both take that value; with no match TIME_EFFECT stays unset.
                        If i >= 2018 Then
                            te_co2_year = 2018
                        End If
                        Dim te_co2_rows() As DataRow = BASE.tB_CO2_CORRECTION_TE.Select("FUEL_LABEL_ID = " + baseveh("FUEL_LABEL_ID").ToString + " AND YEAR_CORRECTION = " + te_co2_year.ToString)
                        If Not te_co2_rows Is Nothing And te_co2_rows.Count > 0 Then
                            Dim co2te_row As DataRow = te_co2_rows.First
                            row_put("TIME_EFFECT") = co2te_row("TIME_EFFECT")
                        End If
                        BASE.tC_INPUT_CO2_CORRECTION.Rows.Add(row_put)
                    End If

                Next
            Else
                DATA_TABLES.remove_rows(BASE.tC_INPUT_CO2_CORRECTION, "VEH_ID = " + baseveh("VEH_ID").ToString())
            End If
        Next
        ' Changes are accepted before and after add_sort_cols, leaving no pending row changes.
        BASE.tC_INPUT_CO2_CORRECTION.AcceptChanges()
        Dim srt As New sorting(BASE.tC_INPUT_CO2_CORRECTION)
        srt.add_sort_cols()
        BASE.tC_INPUT_CO2_CORRECTION.AcceptChanges()

    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' Releases the shared BackgroundWorker, throwing if it is still busy, then either starts the
    ''' next queued worker or ends the whole run. The body runs once; disposedValue blocks repeats.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
            If VARS.backworker IsNot Nothing Then
                If VARS.backworker.IsBusy Then
                    Throw New Exception("Cannot reset a busy thread.")
                End If
                VARS.backworker.Dispose()
            End If
            VARS.backworker = Nothing
            ' Next worker: the bar is set to the end of this worker's band and the lowest key is
            ' removed before Init, so Init does not return early.
            If Not Me.IsSingle AndAlso PROJECT.workerChain.Count > 0 AndAlso PROJECT.workerChain.First.Value IsNot Nothing Then
                If Not PROGRESS.Value = Me.workerGUID * progMulti Then PROGRESS.Value = Me.workerGUID * progMulti
                Dim keyv As KeyValuePair(Of Int32, worker_base) = PROJECT.workerChain.First
                PROJECT.workerChain.Remove(keyv.Key)
                keyv.Value.Init()
            Else
                ' End of run: chain dropped, data update ended, bar reset. A single year-add or
                ' project-open run that leaves exactly one year selects it; otherwise the project
                ' is told the process finished.
                If PROJECT.workerChain IsNot Nothing Then PROJECT.workerChain.Clear()
                PROJECT.workerChain = Nothing
                PROJECT.controls_funcs.end_data_update()
                PROGRESS.Reset()
                If Me.IsSingle AndAlso (TypeOf Me Is worker_year_add OrElse TypeOf Me Is worker_project_open) AndAlso PROJECT.years.Length = 1 Then
                    PROJECT.year_funcs.Selects(PROJECT.years.First, False)
                Else
                    PROJECT.ProcessFinished()
                End If
            End If
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
