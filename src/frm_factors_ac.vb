' Dialog that shows the project's tF_CF_AC table in copert_grid, filtered by CATEGORY_ID, and lets
' the user submit or discard edits. A toggle sets the active year's ac_effect flag. OK and Apply
' share one handler, and Cancel discards edits before closing.
Imports System.Windows.Forms

Friend Class frm_factors_ac

    Dim BASE_TABLE As DataTable

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Me.BASE_TABLE = PROJECT.tF_CF_AC

    End Sub

    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.copert_grid.base_table = Me.BASE_TABLE
        Me.copert_grid.empty_rows_text = "Values not yet calculated"
        Me.copert_grid.add_filter("CATEGORY_ID", True)
        Me.copert_grid.apply_datasource()
        Me.toggle_apply.IsOn = PROJECT.active_year.ac_effect

    End Sub

    Private Sub frm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' When the MDI parent is not the cause of the close, the close is cancelled whenever
        ' cancel_changes(True) returns False.
        If e.CloseReason.Equals(CloseReason.MdiFormClosing) = False Then e.Cancel = Not Me.copert_grid.cancel_changes(True)

    End Sub

    Private Sub btn_ok_Click(sender As System.Object, e As System.EventArgs) Handles btn_ok.Click, btn_apply.Click

        ' This is stored before submit, so the flag keeps the toggle's value even when submit
        ' fails and the form stays open.
        PROJECT.active_year.ac_effect = Me.toggle_apply.IsOn
        If Me.copert_grid.submit() = False Then Exit Sub
        ' Because Apply shares this handler, only OK closes the form after a successful submit.
        If sender Is Me.btn_ok Then Me.Close()

    End Sub

    Private Sub btn_cancel_Click(sender As System.Object, e As System.EventArgs) Handles btn_cancel.Click

        Me.copert_grid.cancel_changes(False)

        ' Close raises FormClosing, which calls cancel_changes(True) again.
        Me.Close()

    End Sub
End Class
