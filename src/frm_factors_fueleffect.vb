' Shows and edits fuel-effect factors in one copert_grid, which gets a base table and a project
' table from PROJECT. The Load handler configures the grid and then binds it. The buttons and
' FormClosing save or discard through the grid's submit and cancel_changes, and their Boolean
' results decide whether the form closes.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.Utils.Commands

Friend Class frm_factors_fueleffect
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Public Sub New()
        InitializeComponent()

        BASE_TABLE = PROJECT.tF_CF_FUEL_EFFECTS
        PROJ_TABLE = PROJECT.tG_CF_FUEL_EFFECTS
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.empty_rows_text = "Values not yet calculated"
        copert_grid.add_filter("CATEGORY_ID", True)
        copert_grid.add_filter("POLLUTANT_ID", False)
        ' Binding comes last, so the tables, empty-grid text and both filters are already set when
        ' the data source is applied.
        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' When the MDI parent is closing, this skips cancel_changes; otherwise a False result
        ' cancels the close.
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then e.Cancel = Not copert_grid.cancel_changes(True)
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        If Not copert_grid.submit() Then Exit Sub
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
