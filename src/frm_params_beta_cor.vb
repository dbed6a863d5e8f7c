' Edits beta correction parameters in a grid that pairs BASE.tC_PARAMS_BETA_COR with
' PROJECT.tE_PARAMS_BETA_COR. Load also adds category and pollutant filters and the empty-row
' text. Submitting, cancelling and closing follow the same pattern as the other parameter forms.
Imports DevExpress.XtraEditors

Partial Friend Class frm_params_beta_cor
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_PARAMS_BETA_COR
        PROJ_TABLE = PROJECT.tE_PARAMS_BETA_COR
    End Sub
    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        copert_grid.base_table() = BASE_TABLE
        copert_grid.proj_table() = PROJ_TABLE
        copert_grid.empty_rows_text = "Values not yet calculated"
        copert_grid.add_filter("CATEGORY_ID", True)
        copert_grid.add_filter("POLLUTANT_ID", False)
        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub


    ''' <summary>
    ''' OK and Apply share this handler. When submit returns False it exits and the form stays open,
    ''' so only OK closes the form, and only after a successful submit.
    ''' </summary>
    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        If Not copert_grid.submit() Then Exit Sub

        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Me.Close() raises FormClosing with a user close reason, so cancel_changes(True) is
        ' consulted again there and can still cancel the close.
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
