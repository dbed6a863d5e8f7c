' Edits trip input properties in a grid that pairs BASE.tC_INPUT_TRIP with PROJECT.tE_INPUT_TRIP,
' bound on Load with no extra grid settings. OK and Apply submit the grid, and closing is guarded
' by cancel_changes.
Partial Friend Class frm_properties_trip
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_INPUT_TRIP
        PROJ_TABLE = PROJECT.tE_INPUT_TRIP
    End Sub
    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        copert_grid.base_table() = BASE_TABLE
        copert_grid.proj_table() = PROJ_TABLE
        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' A False result from cancel_changes(True) keeps the form open. MDI parent shutdowns
            ' bypass this check.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub


    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        If Not copert_grid.submit() Then Exit Sub

        ' Reached only after a successful submit, and only the OK button closes the form.
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
