' Edits lubricant specification parameters in a grid that pairs BASE.tC_PARAMS_LUBE_SPECS with the
' project copy PROJECT.tE_PARAMS_LUBE_SPECS. The constructor picks both tables, and Load binds
' them with decimal value formatting and bands. OK and Apply both submit the grid, while Cancel
' and window closing go through cancel_changes.
Imports DevExpress.XtraEditors

Partial Friend Class frm_fuel_lube_specs
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_PARAMS_LUBE_SPECS
        PROJ_TABLE = PROJECT.tE_PARAMS_LUBE_SPECS
    End Sub
    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        copert_grid.base_table() = BASE_TABLE
        copert_grid.proj_table() = PROJ_TABLE
        copert_grid.format_val_columns(NUM_FORMAT.DECM, PERCISION.ALL)
        copert_grid.show_bands() = True
        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' The close is cancelled when cancel_changes(True) returns False. This check is
            ' skipped while the MDI parent is closing, so a parent-driven shutdown is never
            ' blocked here.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub


    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        If Not copert_grid.submit() Then Exit Sub

        ' Apply keeps the form open, and a failed submit has already returned above.
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
