Public Class frm_scr_usage

    ''' <summary>
    ''' OPEN the Form
    ''' </summary>
    ''' <remarks></remarks>

    ' Data table linked with the grid
    Private BASE_TABLE As DataTable = BASE.tC_PARAMS_SCR
    Private PROJ_TABLE As DataTable = PROJECT.tE_PARAMS_SCR

    ' INITIALISATION FORM
    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' set default parameters
        Me.copert_grid.base_table = BASE_TABLE
        ' Both tables and the CATEGORY_ID filter are set before apply_datasource is called.
        Me.copert_grid.proj_table = PROJ_TABLE
        ' set project filters!
        Me.copert_grid.add_filter("CATEGORY_ID", True)
        ' initiate datasource
        Me.copert_grid.apply_datasource()
        ' set scr_co2_effect!
        Me.apply_scr.Checked = PROJECT.active_year.scr_co2_effect
    End Sub

    ''' <summary>
    ''' CLOSE the Form
    ''' </summary>
    ''' <remarks></remarks>

    ' close the form
    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Ask to save data
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' Skip the save prompt only when the MDI parent is closing. A False result keeps the
            ' form open.
            e.Cancel = Not Me.copert_grid.cancel_changes(True)
        End If
    End Sub

    ''' <summary>
    ''' The CO2 flag is written to the active year before submit. If submit fails, the flag stays
    ''' set and the form stays open.
    ''' </summary>
    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        ' set scr_co2_effect
        PROJECT.active_year.scr_co2_effect = apply_scr.Checked
        ' if changes cant be submit, cancel action
        If Not Me.copert_grid.submit() Then Return
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.copert_grid.cancel_changes(False)
        Me.Close()
    End Sub


End Class
