' Edits the monthly RVP inputs through a shared grid control that pairs a base table with a
' project table; the constructor picks the tables, Load binds them, and the buttons and form
' closing route to the grid's submit or cancel.
Imports DevExpress.Utils
Friend Class frm_fuel_rvp

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_INPUT_MONTHS_rvp
        PROJ_TABLE = PROJECT.tE_INPUT_MONTHS_rvp
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE

        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' A close forced by the MDI parent skips the grid's prompt; otherwise a False result from
        ' cancel_changes(True) keeps the form open.
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_apply.Click, btn_ok.Click
        If Not copert_grid.submit Then Return
        ' Apply keeps the form open after a successful submit, OK closes it, and a failed submit
        ' leaves it open either way.
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub


End Class
