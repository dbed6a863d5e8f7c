''' <summary>
''' Binds copert_grid to two tables chosen in the constructor, one from BASE and one from PROJECT,
''' adds a CATEGORY_ID filter, and routes OK, Apply, Cancel and window closing through the grid's
''' submit and cancel_changes calls.
''' </summary>
Friend Class frm_params_EC_OM_PM

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        BASE_TABLE = BASE.tC_INPUT_VEHICLES_EC_OM_PM
        PROJ_TABLE = PROJECT.tE_INPUT_VEHICLES_EC_OM_PM

    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.add_filter("CATEGORY_ID", True)

        Call copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' Unless the MDI parent is closing, the close is cancelled whenever
            ' cancel_changes(True) returns False.
            e.Cancel = Not (copert_grid.cancel_changes(True))
        End If
    End Sub

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_apply.Click, btn_ok.Click
        ' A failed submit keeps the form open for both buttons.
        If Not copert_grid.submit() Then Exit Sub
        If sender Is btn_ok Then
            Me.Close()
        End If
    End Sub

    Private Sub btn_cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        ' Close raises FormClosing, so cancel_changes(True) is called again after this call.
        Me.Close()
    End Sub
End Class
