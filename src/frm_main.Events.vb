' Handles the main window's startup, shutdown, error and drag-and-drop events. On first show,
' SetVisibleCore creates the handle early, which fires HandleCreated and stores this form in
' PROGRESS and MAIN_FORM; in console mode the window stays hidden. Load trims the menus and turns
' on file dropping, then Shown activates the status panel, opens a project passed on the command
' line and may check for updates. FormClosing blocks exit while VARS.backworker is set or MDI
' children are open, and otherwise asks about saving through PROJECT. Both exception handlers log
' the error, cancel the background worker when they can, report the error and end the app through
' FUNCS.end_app.
Imports System.ComponentModel
Imports System.Data.SqlServerCe
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting

Partial Public Class frm_main
    Inherits DevExpress.XtraEditors.XtraForm

    Dim currentKeys As New List(Of Keys)

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Runs only on the first call, before a handle exists. Creating the handle here fires
    ''' HandleCreated, so PROGRESS and MAIN_FORM hold this form before Load. In console mode the
    ''' requested value is replaced with False, so the window is never shown.
    ''' </summary>
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        If Not Me.IsHandleCreated Then
            Me.CreateHandle()
            value = Not VARS.IsConsoleApp
            If Not VARS.IsConsoleApp _
            Then
                My.Application.appLoader.CloseSpash()
            End If
        End If

        MyBase.SetVisibleCore(value)
    End Sub

    Private Sub frm_main_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' This goes through MAIN_FORM.frm_main_obj, so it needs HandleCreated to have run first.
        MAIN_FORM.frm_main_obj.label_new_version.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        menu_database.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        ' Both managers are initialized here so that Shown can set dock_status as the active
        ' panel.
        Me.bar_manager.ForceInitialize()
        Me.dock_manager.ForceInitialize()

        'drag and drop support
        Me.AllowDrop = True
        ' These handlers are attached in code, not with Handles, after AllowDrop is set.
        AddHandler DragEnter, AddressOf frm_main_DragEnter
        AddHandler DragDrop, AddressOf frm_main_DragDrop
    End Sub

    Private Sub frm_main_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The splash is closed again here, with a null check, because SetVisibleCore skips it in
        ' console mode.
        If My.Application.appLoader IsNot Nothing Then
            My.Application.appLoader.CloseSpash()
        End If


        Dim initial_panel As DevExpress.XtraBars.Docking.DockPanel = Me.dock_status
        Me.dock_manager.ActivePanel = initial_panel

        PROGRESS.Reset()

        If Not VARS.IsConsoleApp Then
            ' A project opens only when there is exactly one argument. The loop reads just that
            ' one and leaves, even when the file does not exist.
            If My.Application.CommandLineArgs.Count = 1 Then
                For Each arg As String In My.Application.CommandLineArgs
                    If My.Computer.FileSystem.FileExists(arg) Then
                        PROJECT.open(arg)
                    End If
                    Exit For
                Next
            End If
        End If

        If PREFERENCES.CHECK_AUTO Then
            Dim app_updater As UPDATER = New UPDATER()
            app_updater.check()
        End If



    End Sub

    Private Sub frm_main_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        PROGRESS.frm_main_obj = Me
        MAIN_FORM.frm_main_obj = Me
    End Sub

    Private Sub frm_main_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only the reference is checked, not IsBusy, so any worker still assigned blocks closing.
        If Not VARS.backworker Is Nothing Then
            DevExpress.XtraEditors.XtraMessageBox.Show("Please wait for the process to finish or cancel it first.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
            Exit Sub
        End If

        If Me.MdiChildren.Length > 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("Please close all forms first.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
            Exit Sub
        End If

        If Not PROJECT.is_opened Then
            'antipass, kanonika molis anixei
        Else

            Dim RESPONSE As DialogResult


            ' With unsaved changes the dialog has three buttons; without them it is a simple
            ' Yes/No exit check.
            If PROJECT.has_changes Then
                RESPONSE = DevExpress.XtraEditors.XtraMessageBox.Show("Do you want to save changes you made to the project?" + vbCrLf + "Please be aware that if you click ""NO"", all changes will be lost.", VARS.MSGBOX_TITLE, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Else

                RESPONSE = DevExpress.XtraEditors.XtraMessageBox.Show("Are you sure you want to exit?", VARS.MSGBOX_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            End If

            ' With Yes and unsaved changes, this close is cancelled and the save is started with
            ' AFTER_SAVE.CLOSE_APP. Yes without changes, or No with changes, lets the form close,
            ' and in the No case nothing is saved. In the next condition AndAlso binds tighter
            ' than OrElse, so it reads Cancel, or (No and no changes).
            If RESPONSE = DialogResult.Yes Then
                If PROJECT.has_changes Then
                    PROJECT.save(AFTER_SAVE.CLOSE_APP)
                    e.Cancel = True
                    Exit Sub
                End If
            ElseIf RESPONSE = DialogResult.Cancel OrElse RESPONSE = DialogResult.No AndAlso Not PROJECT.has_changes Then
                ' No to "Are you sure you want to exit?" keeps the program open too.
                e.Cancel = True
                Exit Sub
            End If

        End If

    End Sub


    ''' <summary>
    ''' ExceptionObject is not always an Exception. In that case nothing is logged or shown, and
    ''' only end_app runs.
    ''' </summary>
    Private Sub general_exception_handler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        If My.Application.appLoader IsNot Nothing Then
            My.Application.appLoader.CloseSpash()
        End If


        If Not ex Is Nothing Then
            Dim mb As System.Reflection.MethodBase = ex.TargetSite
            Dim module_name As String = mb.Name
            Dim namespace_name As String = mb.DeclaringType.FullName
            ERROR_LOGGER.LOG(ex, "General load error B")

            ' The worker is cancelled only when it exists, is busy and supports cancellation;
            ' otherwise it is left running.
            If Not VARS.backworker Is Nothing Then
                If VARS.backworker.IsBusy Then
                    If VARS.backworker.WorkerSupportsCancellation Then
                        VARS.backworker.CancelAsync()
                    End If
                End If
            End If


            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message & vbCrLf & ex.GetType().ToString() & vbCrLf & vbCrLf & namespace_name & vbCrLf & module_name, "General Error B", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        FUNCS.end_app()

    End Sub

    ''' <summary>
    ''' Same steps as general_exception_handler, for UI-thread exceptions; only the log text and
    ''' dialog title differ ("A" instead of "B").
    ''' </summary>
    Private Sub general_thread_handler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception

        If My.Application.appLoader IsNot Nothing Then
            My.Application.appLoader.CloseSpash()
        End If

        If Not ex Is Nothing Then
            Dim mb As System.Reflection.MethodBase = ex.TargetSite
            Dim module_name As String = mb.Name
            Dim namespace_name As String = mb.DeclaringType.FullName
            ERROR_LOGGER.LOG(ex, "General load error A")

            If Not VARS.backworker Is Nothing Then
                If VARS.backworker.IsBusy Then
                    If VARS.backworker.WorkerSupportsCancellation Then
                        VARS.backworker.CancelAsync()
                    End If
                End If
            End If

            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message & vbCrLf & ex.GetType().ToString() & vbCrLf & vbCrLf & namespace_name & vbCrLf & module_name, "General Error A", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        FUNCS.end_app()

    End Sub

    ''' <summary>
    ''' Only file drops show the copy cursor; any other data is refused.
    ''' </summary>
    Private Sub frm_main_DragEnter(sender As Object, e As DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub frm_main_DragDrop(sender As Object, e As DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Each dropped path goes to PROJECT.open in order. Unlike the command-line path, none
            ' is checked for existence first.
            Dim AllFiles() As String = e.Data.GetData(DataFormats.FileDrop)
            For Each File As String In AllFiles
                PROJECT.open(File)
            Next
        End If
    End Sub

End Class
