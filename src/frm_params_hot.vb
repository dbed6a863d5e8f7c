' Lets the user edit a pair of hot-parameter tables, one from BASE and one from PROJECT, in a
' single copert_grid. On Load the grid gets the tables, value formatting, hidden columns and
' filters, and then its data source. OK, Apply, Cancel and a normal close all go through submit or
' cancel_changes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns

Friend Class frm_params_hot

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

    Public Sub New()
        InitializeComponent()
        BASE_TABLE = BASE.tC_PARAMS_HOT
        PROJ_TABLE = PROJECT.tE_PARAMS_HOT
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.copert_grid.base_table = BASE_TABLE
        Me.copert_grid.proj_table = PROJ_TABLE

        Me.copert_grid.format_val_columns(NUM_FORMAT.DECM, PERCISION.ALL)
        ' The five listed columns stay in the bound tables but are not shown in the grid.
        Me.copert_grid.hide_columns({"EQUATION_ID", "BASE_EQUATION_ID", "BASE_EQUATION_VEH_ID", "HAS_RF", "HAS_MIL_DEG"})
        Me.copert_grid.add_filter("CATEGORY_ID", True)
        Me.copert_grid.add_filter("POLLUTANT_ID", True)
        Me.copert_grid.apply_datasource()

    End Sub

    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
        Else
            ' If cancel_changes returns False, the close is cancelled. An MDI-parent shutdown
            ' skips this check.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        ' Only the OK button closes the form after a successful submit. Apply shares this handler
        ' and leaves the form open.
        If Not Me.copert_grid.submit() Then Return
        If sender Is Me.btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' The result here is ignored. Close then raises FormClosing, which calls
        ' cancel_changes(True) again and can still keep the form open.
        Me.copert_grid.cancel_changes(False)
        Me.Close()
    End Sub

End Class
