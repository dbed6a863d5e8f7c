' Displays the computed fuel balance from PROJECT.tH_FUEL in a read-only banded grid. The energy
' correction and step columns are hidden, import is switched off, and empty rows read "Values not
' yet calculated".
Partial Friend Class frm_fuel_balance_result
    Dim BASE_TABLE As DataTable
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = PROJECT.tH_FUEL
    End Sub
    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        copert_grid.base_table() = BASE_TABLE
        copert_grid.hide_columns({"ENERGY_CORRECTION", "STEP_1_DIR", "STEP_1_VAL", "STEP_2_DIR", "STEP_2_VAL"})
        copert_grid.empty_rows_text() = "Values not yet calculated"
        copert_grid.show_import() = False
        copert_grid.is_read_only() = True
        copert_grid.show_bands() = True
        copert_grid.apply_datasource()

    End Sub


    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' The result of cancel_changes(False) is not checked, so Me.Close() follows whatever it
        ' returns.
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
