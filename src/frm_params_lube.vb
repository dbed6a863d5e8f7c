''' <summary>
''' Form that gives copert_grid a base table and a project table with a CATEGORY_ID filter, then
''' sends OK, Apply, Cancel and closing through the grid's submit and cancel_changes.
''' </summary>
Class frm_params_lube
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Sub New()
        InitializeComponent()
        Me.BASE_TABLE = BASE.tC_PARAMS_LUBE
        Me.PROJ_TABLE = PROJECT.tE_PARAMS_LUBE
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = Me.BASE_TABLE
        copert_grid.proj_table = Me.PROJ_TABLE

        copert_grid.add_filter("CATEGORY_ID", True)

        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' When the MDI parent is closing, this form closes without the check; otherwise a False
        ' from cancel_changes(True) keeps it open.
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        ' OK and Apply share this handler, so a failed submit also keeps OK from closing the form.
        If Not copert_grid.submit() Then Return

        If sender Is btn_ok Then
            Me.Close()
        End If
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Close still raises FormClosing, which calls cancel_changes(True) again.
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
