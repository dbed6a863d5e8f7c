' Dialog that binds copert_grid to tF_CF_MIL_DEG as base_table and tG_CF_MIL_DEG as proj_table,
' filtered by CATEGORY_ID and POLLUTANT_ID. apply_datasource runs only after both tables and the
' filters are assigned. OK and Apply submit the edits, and Cancel discards them before closing.
Imports System.Windows.Forms

Friend Class frm_factors_mildeg

    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Me.BASE_TABLE = PROJECT.tF_CF_MIL_DEG
        Me.PROJ_TABLE = PROJECT.tG_CF_MIL_DEG

    End Sub

    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.copert_grid.base_table = Me.BASE_TABLE
        Me.copert_grid.proj_table = Me.PROJ_TABLE
        Me.copert_grid.empty_rows_text = "Values not yet calculated"
        Me.copert_grid.add_filter("CATEGORY_ID", True)
        Me.copert_grid.add_filter("POLLUTANT_ID", False)
        ' This runs last, so the grid binds with both tables and both filters already in place.
        Me.copert_grid.apply_datasource()

    End Sub

    Private Sub frm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Unless the MDI parent is closing, the close is cancelled when cancel_changes(True)
        ' returns False.
        If e.CloseReason.Equals(CloseReason.MdiFormClosing) = False Then e.Cancel = Not Me.copert_grid.cancel_changes(True)

    End Sub

    Private Sub btn_ok_Click(sender As System.Object, e As System.EventArgs) Handles btn_ok.Click, btn_apply.Click

        ' A failed submit leaves the form open, whichever button was pressed.
        If Me.copert_grid.submit() = False Then Exit Sub
        ' OK and Apply share this handler; only OK closes the form.
        If sender Is Me.btn_ok Then Me.Close()

    End Sub

    Private Sub btn_cancel_Click(sender As System.Object, e As System.EventArgs) Handles btn_cancel.Click

        Me.copert_grid.cancel_changes(False)

        ' Close raises FormClosing, which calls cancel_changes(True) after this discard.
        Me.Close()

    End Sub
End Class
