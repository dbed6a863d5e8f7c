' Reports a long job's progress to up to three places: the main form's status bar, a console
' progress bar and the Windows taskbar button. All state is shared. Callers set Max, then Value or
' Status, or call SetStatus directly, and each change is pushed to every output. A value of zero
' means idle: it hides the progress controls and re-enables the menu, child windows and status
' panel, while any positive value shows them and locks the interface. Reset must run before the
' first SetStatus call, because it creates the elapsed-time timer that SetStatus enables and
' disables.
Imports Microsoft.WindowsAPICodePack.Taskbar
Friend NotInheritable Class PROGRESS
    Friend Shared frm_main_obj As frm_main
    Private Shared timer_val As String

    Private Shared progres_start_time As Date

    Private Shared timer_count As Timer

    Private Shared ConsoleCoordinate As ConsoleCoordinate

    Private Shared ConsoleProgressBar As ConsoleProgressBar

    Private Shared _progStatus As String
    Private Shared _progValue As Long
    Private Shared _progMax As Long

    Friend Shared Property Max As Long
        Get
            Return _progMax
        End Get
        Set(value As Long)
            _progMax = value
            If frm_main_obj IsNot Nothing Then
                ' The bar's Maximum is an Int32, so CInt throws an OverflowException for a Max
                ' above Int32.MaxValue.
                CType(frm_main_obj.progress_status.Edit, DevExpress.XtraEditors.Repository.RepositoryItemProgressBar).Maximum = CInt(value)
            End If
        End Set
    End Property


    Friend Shared Property Value As Long
        Get
            Return _progValue
        End Get
        Set(value As Long)
            _progValue = value
            ' Setting Value or Status re-runs SetStatus with the other kept as is, so every
            ' assignment refreshes all outputs.
            SetStatus(_progStatus, value)
        End Set
    End Property

    Friend Shared Property Status As String
        Get
            Return _progStatus
        End Get
        Set(value As String)
            _progStatus = value
            SetStatus(_progStatus, _progValue)
        End Set
    End Property

    ''' <summary>
    ''' Console and taskbar are updated before the form check, so they still show progress when no
    ''' main form exists.
    ''' </summary>
    Friend Shared Sub SetStatus(status As String, prog_value As Long)
        _progStatus = status
        _progValue = prog_value

        'on pending cancel
        If VARS.backworker IsNot Nothing AndAlso VARS.backworker.CancellationPending Then _progValue = PROGRESS.Max

        'progress on console
        ProgConsole(_progValue, PROGRESS.Max)

        'progress on windows 7 taskbar
        ProgWin7(_progValue, PROGRESS.Max)


        'No window in wizard mode
        If frm_main_obj Is Nothing Then Exit Sub

        'set status text
        If _progStatus <> "" AndAlso VARS.backworker IsNot Nothing AndAlso VARS.backworker.WorkerSupportsCancellation AndAlso VARS.backworker.CancellationPending Then
            ' "Canceling" is shown only while the status is non-empty, so clearing the status
            ' during a cancel still blanks the label.
            frm_main_obj.label_status.Caption = "Canceling"
        Else
            frm_main_obj.label_status.Caption = _progStatus
        End If

        ' The form's bar only moves forward. For example, with the bar at 40, a value of 25 leaves
        ' it at 40, while zero always resets it.
        If _progValue > Convert.ToInt32(frm_main_obj.progress_status.EditValue) Or _progValue = 0 Then frm_main_obj.progress_status.EditValue = _progValue


        'Show/Hide progress and cancel controls
        If _progValue = 0 Then
            frm_main_obj.progress_status.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            frm_main_obj.label_status.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            frm_main_obj.btn_cancel.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            frm_main_obj.btn_cancel.Enabled = False

            If Not PROJECT.is_wiz Then
                frm_main_obj.main_menu.ItemLinks.ToList.ForEach(Sub(x) x.Item.Enabled = True)
            End If
            frm_main_obj.main_menu.OptionsBar.Hidden = False
            frm_main_obj.MdiChildren.ToList.ForEach(Sub(x) x.Enabled = True)
            frm_main_obj.status_panel.Enabled = True
            ' Drag and drop is turned back on only when no project is open.
            frm_main_obj.AllowDrop = Not PROJECT.is_opened

            'Timer reset
            timer_count.Enabled = False
            timer_val = ""

        ElseIf _progValue > 0 Then
            'Set the is_busy flag for the main form of the program.
            MAIN_FORM.is_busy = True

            frm_main_obj.progress_status.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            frm_main_obj.label_status.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            frm_main_obj.btn_cancel.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            frm_main_obj.btn_cancel.Enabled = VARS.backworker IsNot Nothing AndAlso VARS.backworker.WorkerSupportsCancellation

            If Not PROJECT.is_wiz Then
                frm_main_obj.main_menu.ItemLinks.ToList.ForEach(Sub(x) x.Item.Enabled = False)
            End If
            frm_main_obj.main_menu.OptionsBar.Hidden = True
            ' Only children that are enabled are touched.
            frm_main_obj.MdiChildren.ToList.ForEach(Sub(x) If x.Enabled Then x.Enabled = False)
            frm_main_obj.status_panel.Enabled = False
            frm_main_obj.AllowDrop = False

            'Timer on debug
            If VARS.IN_DEBUG_MODE AndAlso Not timer_count.Enabled Then
                ' In debug mode, the first positive value starts the timer. Later calls write
                ' value, max, elapsed time and status into the label, as in "5 / 20    -  00:12  -
                ' Saving".
                progres_start_time = Now
                timer_val = "00:00"
                timer_count.Enabled = True
            ElseIf VARS.IN_DEBUG_MODE Then
                frm_main_obj.label_status.Caption = _progValue & " / " & PROGRESS.Max & "    -  " & timer_val & "  -  " & _progStatus
            Else
                timer_val = ""
            End If
        End If


    End Sub

    Private Shared Sub ProgConsole(val As Long, max As Long)
        If Not VARS.HasConsoleAccess Then Exit Sub

        If _progValue = 0 Then
            If ConsoleProgressBar IsNot Nothing Then
                ' Once the bar has been written and the cursor is past column 30 (the bar's
                ' width), the cursor steps back 30 columns so later output overwrites the bar.
                If Console.CursorLeft > 30 AndAlso ConsoleProgressBar IsNot Nothing AndAlso ConsoleProgressBar.has_writern Then
                    Console.SetCursorPosition(Console.CursorLeft - 30, Console.CursorTop)
                End If
                ConsoleProgressBar = Nothing
            End If
        Else
            If ConsoleProgressBar Is Nothing Then
                ' The bar is anchored where the cursor sits when the first positive value arrives.
                ConsoleCoordinate = New ConsoleCoordinate(Convert.ToInt16(Console.CursorLeft), Convert.ToInt16(Console.CursorTop))
                ConsoleProgressBar = New ConsoleProgressBar(StandardHandle.Output, 0, Int32.MaxValue, 30, ConsoleCoordinate)
            End If

            If ConsoleProgressBar IsNot Nothing Then
                ' Progress is scaled to the bar's range of 0 to Int32.MaxValue, and the ratio is
                ' capped at 1.0. For example, val 5 and max 20 give a quarter of Int32.MaxValue. A
                ' positive val with max 0 divides to infinity, which the cap turns into a full
                ' bar.
                ConsoleProgressBar.ShowProgressInPercent(Convert.ToInt32(Math.Min(CDbl(val) / max, 1.0) * Int32.MaxValue))
            End If
        End If
    End Sub

    Private Shared Sub ProgWin7(val As Long, max As Long)
        If TaskbarManager.IsPlatformSupported Then
            ' Any exception from the taskbar calls is swallowed, so a taskbar failure never fails
            ' the caller.
            Try
                Using pp As Process = Process.GetCurrentProcess()

                    ' The taskbar is updated only when the process has a main window.
                    If pp IsNot Nothing AndAlso pp.MainWindowHandle <> IntPtr.Zero Then
                        If val = 0 Then
                            TaskbarManager.Instance.SetProgressState(TaskbarProgressBarState.NoProgress)
                        Else
                            ' This uses the same capped scaling as the console bar, against a
                            ' maximum of Int32.MaxValue.
                            TaskbarManager.Instance.SetProgressValue(Convert.ToInt32(Math.Min(CDbl(val) / max, 1.0) * Int32.MaxValue), Int32.MaxValue)
                        End If
                    End If
                End Using
            Catch
            End Try
        End If
    End Sub

    Private Shared Sub Timer_count_Tick(sender As Object, e As EventArgs)
        ' "mm" is the minutes component, so after an hour the display wraps. For example, 1:05:30
        ' shows as 05:30.
        timer_val = Now.Subtract(progres_start_time).ToString("mm\:ss")
        frm_main_obj.label_status.Caption = _progValue & " / " & PROGRESS.Max & "    -  " & timer_val & "  -  " & _progStatus
    End Sub

    Friend Shared Sub Reset()
        'timer to show elapsed process time
        If timer_count Is Nothing Then
            ' The timer is created once with a 400 ms interval, and later Reset calls reuse it.
            timer_count = New Timer() With {.Interval = 400}
            AddHandler timer_count.Tick, AddressOf Timer_count_Tick
        End If
        timer_count.Enabled = False

        If VARS.backworker IsNot Nothing Then
            ' A worker that is still running stops the reset. An idle worker is disposed and
            ' dropped.
            If VARS.backworker.IsBusy Then Throw New Exception("Cannot reset a busy thread.")
            VARS.backworker.Dispose()
        End If

        VARS.backworker = Nothing

        _progValue = 0
        _progStatus = ""

        ' SetStatus with zero hides the form's progress controls, clears the console and taskbar
        ' bars, and stops the timer.
        SetStatus("", 0)
        If frm_main_obj IsNot Nothing Then CType(frm_main_obj.progress_status.Edit, DevExpress.XtraEditors.Repository.RepositoryItemProgressBar).Maximum = 0

        MAIN_FORM.is_busy = False
        MAIN_FORM.review_menu(False)
    End Sub

End Class
