''' <summary>
''' Waits for the program's background workers and answers its message boxes as a user would,
''' from a thread of its own, so that a box shown on any thread is answered.
''' </summary>
Public Module Workers
    ''' <summary>The texts of the message boxes answered since the last Wait.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The button that answers the next message boxes.</summary>
    Public Answer As Windows.Forms.DialogResult = Windows.Forms.DialogResult.OK
    Private ReadOnly answering As New Threading.Timer(AddressOf AnswerBoxes, Nothing, 100, 100)
    Private ReadOnly answered As New HashSet(Of Windows.Forms.Form)

    Public Sub Wait(Optional seconds As Integer = 300)
        Dim start = DateTime.Now
        Do
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
            If (DateTime.Now - start).TotalSeconds > seconds Then Throw New TimeoutException("The workers did not finish.")
        Loop Until VARS.backworker Is Nothing AndAlso PROJECT.workerChain Is Nothing
        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>A new project of country 117 in year mode, Tier 3, with the given years (the first one active)
    ''' and vehicles (all when none) in each.</summary>
    Public Sub NewProject(years As Short(), ParamArray vehicles As Short())
        If PROJECT.is_opened Then PROJECT.close() : Wait()
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3, "Year") : Wait()
        PROJECT.year_funcs.Add(years) : Wait()
        PROJECT.year_funcs.Selects(years(0)) : Wait()
        If vehicles.Length = 0 Then vehicles = BASE.tB_VEHICLES.AsEnumerable().Select(Function(r) r.Field(Of Short)("VEH_ID")).ToArray()
        PROJECT.vehicle_funcs.select_vehicles(vehicles, True, True) : Wait()
        Messages.Clear()
    End Sub

    ''' <summary>Closes a main window a test opened, its child windows and the project, so the next test starts afresh.</summary>
    Public Sub CloseMain(main As frm_main)
        For Each f In main.MdiChildren
            f.Close()
        Next
        If PROJECT.is_opened Then PROJECT.close() : Wait()
        main.bar_manager.Dispose()
        main.Dispose()
        MAIN_FORM.frm_main_obj = Nothing
        PROGRESS.frm_main_obj = Nothing
    End Sub

    ''' <summary>Clicks a menu or pop-up item as the user does.</summary>
    Public Sub Click(item As DevExpress.XtraBars.BarItem)
        GetType(DevExpress.XtraBars.BarItem).GetMethod("PerformClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(item, Nothing)
    End Sub

    Private Sub AnswerBoxes(state As Object)
        For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray()
            If f.GetType().Name <> "MessageBoxForm" OrElse Not f.IsHandleCreated OrElse Not answered.Add(f) Then Continue For
            SyncLock Messages
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)))
            End SyncLock
            f.BeginInvoke(Sub() f.DialogResult = Answer)
        Next
    End Sub
End Module

''' <summary>
''' Makes the test's thread the program's UI thread, as the main window's thread is when the program
''' runs: the workers' progress and completion are posted to it, and run when Wait pumps messages,
''' not on pool threads beside it. A control of the thread's own carries them, as Mono's shared
''' one may belong to another thread.
''' </summary>
Public MustInherit Class OnFormsThread
    Protected Sub New()
        Threading.SynchronizationContext.SetSynchronizationContext(New FormsThreadContext())
    End Sub

    Private Class FormsThreadContext
        Inherits Threading.SynchronizationContext
        Private ReadOnly target As New Windows.Forms.Control

        Public Sub New()
            target.CreateControl()
        End Sub

        Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
            target.BeginInvoke(d, state)
        End Sub

        Public Overrides Sub Send(d As Threading.SendOrPostCallback, state As Object)
            target.Invoke(d, state)
        End Sub
    End Class
End Class
