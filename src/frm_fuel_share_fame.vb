Public Class frm_fuel_share_fame

    ' define data tables default values for grid!   
    Private BASE_TABLE As DataTable = BASE.tC_FUEL_FAME
    Private PROJ_TABLE As DataTable = PROJECT.tE_FUEL_FAME

    ' INITIALISATION FORM
    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' set default parameters
        Me.copert_grid.base_table = BASE_TABLE
        Me.copert_grid.proj_table = PROJ_TABLE
        ' initiate datasource
        Me.copert_grid.apply_datasource()
    End Sub

    ' close the form
    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Ask to save data
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' Prompt only when the close is not caused by the MDI parent closing. A False result
            ' from cancel_changes keeps the form open.
            e.Cancel = Not Me.copert_grid.cancel_changes(True)
        End If
    End Sub

    ''' <summary>
    ''' OK and Apply share this handler. Only OK closes the form, and only after a successful
    ''' submit.
    ''' </summary>
    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        ' if changes cant be submit, cancel action
        If Not Me.copert_grid.submit() Then Return
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.copert_grid.cancel_changes(False)
        Me.Close()
    End Sub

End Class
