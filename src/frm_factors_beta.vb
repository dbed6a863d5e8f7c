' Shows the factor values of two tables side by side in the shared grid, filtered by category,
' month and pollutant, and lets the user keep or discard edits. The grid holds the edit state, and
' the buttons and the closing handler only ask it to submit or cancel.
Imports COPERT.TOOLS

Imports System.Windows.Forms
Imports COPERT.PROJECT

Friend Class frm_factors_beta

    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Sub New()
        InitializeComponent()

        BASE_TABLE = tF_CF_BETA_VEH
        PROJ_TABLE = tG_CF_BETA_VEH
    End Sub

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
        ' When the parent MDI form is closing, the form closes without asking the grid.
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' If the grid's cancel_changes returns False, the close is called off and the form
            ' stays open.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    ''' <summary>
    ''' OK and Apply share this handler, and a failed submit keeps the form open for both.
    ''' </summary>
    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        If Not copert_grid.submit() Then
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
