' A form that lets the user edit fuel specification parameters in the shared copert_grid control.
' The grid is paired with a base table and the project's table. The constructor picks the two
' tables, and Load configures the grid before binding it. The buttons and the closing handler all
' go through the grid's submit or cancel_changes, so pending edits are either committed or
' discarded.
Imports DevExpress.XtraEditors
Imports COPERT.ModRemoveData
Imports COPERT.GlobalConstants

Friend Class frm_fuel_specs
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_PARAMS_FUEL_SPECS_specs
        PROJ_TABLE = PROJECT.tE_PARAMS_FUEL_SPECS_specs
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        ' Rows whose FUEL_PRIMARY_ID is 11 are kept out of the grid.
        copert_grid.extra_filter = "FUEL_PRIMARY_ID <> 11"
        copert_grid.format_val_columns(NUM_FORMAT.DECM, PERCISION.ALL)
        copert_grid.show_bands = True

        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' When the MDI parent is closing, the form closes without going through cancel_changes.
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
                ' The form stays open only when cancel_changes(True) returns False.
                e.Cancel = Not copert_grid.cancel_changes(True)
            End If
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        If Not copert_grid.submit Then
            Exit Sub
        End If
        If sender Is btn_ok Then
            Me.Close()
        End If
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
