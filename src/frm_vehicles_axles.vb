' Lets the user edit the vehicle axle tables, one from BASE and one from PROJECT, in a single
' copert_grid. On Load the grid gets the tables and a CATEGORY_ID filter, and then its data
' source. Closing and the buttons go through submit or cancel_changes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns

Friend Class frm_vehicles_axles

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

    Public Sub New()
        InitializeComponent()
        BASE_TABLE = BASE.tC_INPUT_VEHICLES_axles
        PROJ_TABLE = PROJECT.tE_INPUT_VEHICLES_axles
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.copert_grid.base_table = BASE_TABLE
        Me.copert_grid.proj_table = PROJ_TABLE
        Me.copert_grid.add_filter("CATEGORY_ID", True)
        Me.copert_grid.apply_datasource()

    End Sub

    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
        Else
            ' If cancel_changes returns False, the close is stopped, except when the MDI parent is
            ' shutting down.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        If Not Me.copert_grid.submit() Then Return
        ' A failed submit leaves the form open. Apply never closes it.
        If sender Is Me.btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Close raises FormClosing, which calls cancel_changes(True) a second time.
        Me.copert_grid.cancel_changes(False)
        Me.Close()
    End Sub

End Class
