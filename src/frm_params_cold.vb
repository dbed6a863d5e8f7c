' Lets the user edit a pair of cold-parameter tables, one from BASE and one from PROJECT, in a
' single copert_grid. The grid is bound and configured on Load. Every close path ends in the
' grid's submit or cancel_changes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns

Friend Class frm_params_cold

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

    Public Sub New()
        InitializeComponent()
        BASE_TABLE = BASE.tC_PARAMS_COLD
        PROJ_TABLE = PROJECT.tE_PARAMS_COLD
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.copert_grid.base_table = BASE_TABLE
        Me.copert_grid.proj_table = PROJ_TABLE

        Me.copert_grid.empty_rows_text = "Values not yet calculated"
        Me.copert_grid.add_filter("CATEGORY_ID", True)
        Me.copert_grid.add_filter("POLLUTANT_ID", False)
        ' The grid takes no caption from RANGE_ID itself, so this one is set by hand.
        Me.copert_grid.grid_view.Columns("RANGE_ID").Caption = "Speed/Temperature range"

        Me.copert_grid.apply_datasource()

    End Sub

    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' When the MDI parent is closing, the grid is never asked and the form always closes.
        If e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
        Else
            ' If cancel_changes returns False, Cancel is set and the form stays open.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        ' If the submit fails, the form stays open with its edits. Apply keeps the form open even
        ' after a successful submit.
        If Not Me.copert_grid.submit() Then Return
        If sender Is Me.btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.copert_grid.cancel_changes(False)
        Me.Close()
    End Sub

End Class
