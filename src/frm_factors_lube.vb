' Edits lubricant emission factors in a copert_grid over PROJECT's base and project tables. It
' also has a toggle kept in step with PROJECT.active_year.lube_effect by hand. The toggle is read
' from the active year at load and written back on OK or Apply. Grid edits go through submit and
' cancel_changes.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.Utils.Commands

Friend Class frm_factors_lube
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Public Sub New()
        InitializeComponent()

        BASE_TABLE = PROJECT.tF_EF_LUBE
        PROJ_TABLE = PROJECT.tG_EF_LUBE
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.empty_rows_text = "Values not yet calculated"
        copert_grid.add_filter("CATEGORY_ID", True)
        copert_grid.add_filter("POLLUTANT_ID", False)
        copert_grid.apply_datasource()

        toggle_apply.IsOn = PROJECT.active_year.lube_effect
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then e.Cancel = Not copert_grid.cancel_changes(True)
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        ' The flag is stored before submit runs, so it is kept even when submit returns False and
        ' the form stays open.
        PROJECT.active_year.lube_effect = toggle_apply.IsOn
        If Not copert_grid.submit() Then Exit Sub
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
