''' <summary>
''' Pairs BASE.tC_PARAMS_CH4_COLD with PROJECT.tE_PARAMS_CH4_COLD in copert_grid. The tables are
''' read in the constructor and given to the grid at Load, where a CATEGORY_ID filter is added
''' before apply_datasource binds them. Apply and OK both call submit, and OK closes the form only
''' after submit returns True. Closing is cancelled when cancel_changes(True) returns False, unless
''' the MDI parent is closing.
''' </summary>
Class frm_params_CH4_cold

    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Sub New()
        InitializeComponent()

        BASE_TABLE = BASE.tC_PARAMS_CH4_COLD
        PROJ_TABLE = PROJECT.tE_PARAMS_CH4_COLD
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE

        copert_grid.add_filter("CATEGORY_ID", True)

        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason.Equals(CloseReason.MdiFormClosing) Then Exit Sub

        e.Cancel = Not copert_grid.cancel_changes(True)
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        If Not copert_grid.submit() Then Return

        '/ close form
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub

End Class
