''' <summary>
''' Binds the shared grid control to the two cold-factor tables, restricts it with category, month
''' and pollutant filters, and routes Apply, OK, Cancel and form closing through the grid's submit
''' and cancel_changes calls.
''' </summary>
Friend Class frm_factors_cold
    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        BASE_TABLE = PROJECT.tF_EF_COLD
        PROJ_TABLE = PROJECT.tG_EF_COLD
    End Sub
#Region "Form Events"
    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.empty_rows_text = "Values not yet calculated"

        copert_grid.add_filter("CATEGORY_ID", True)
        copert_grid.add_filter("MONTH_ID", True)
        copert_grid.add_filter("POLLUTANT_ID", False)

        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' When cancel_changes returns False the close is blocked; closes started by the MDI
            ' parent skip this check entirely.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        If Not copert_grid.submit() Then Exit Sub
        ' Apply and OK share this handler; only OK closes the form, and only after submit
        ' succeeds.
        If sender Is btn_ok Then Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        ' Close raises FormClosing, which calls cancel_changes(True) again.
        Close()
    End Sub
#End Region
End Class
