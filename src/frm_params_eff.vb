''' <summary>
''' Lets the user edit vehicle performance percentages by binding the shared copert_grid control to
''' a base table and a project table, filtered by category and pollutant. The grid needs both tables
''' and its filters set before apply_datasource builds its data. OK and Apply submit the edits
''' through the grid, Cancel discards them, and any other close defers to the grid's cancel_changes
''' unless the MDI parent is closing.
''' </summary>
Friend Class frm_params_eff

    ''' <summary>
    ''' OPEN the Form
    ''' </summary>
    ''' <remarks></remarks>

    ' Data table linked with the grid
    Private BASE_TABLE As DataTable = BASE.tC_PARAMS_EFFICIENCY
    Private PROJ_TABLE As DataTable = PROJECT.tE_PARAMS_EFFICIENCY

    ' INITIALISATION FORM
    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' set default parameters
        Me.copert_grid.base_table = BASE_TABLE
        Me.copert_grid.proj_table = PROJ_TABLE
        ' Filters are registered before apply_datasource so that they are in place when the data
        ' source is built.
        Me.copert_grid.add_filter("CATEGORY_ID", True)
        Me.copert_grid.add_filter("POLLUTANT_ID", True)
        ' initiate datasource
        Me.copert_grid.apply_datasource()
    End Sub

    ''' <summary>
    ''' CLOSE the Form
    ''' </summary>
    ''' <remarks></remarks>

    ' close the form
    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Ask to save data
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' The close is stopped whenever cancel_changes(True) returns False.
            e.Cancel = Not Me.copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        ' if changes cant be submit, cancel action
        If Not Me.copert_grid.submit() Then Return
        ' Apply shares this handler, so only OK closes the form, and only after a successful
        ' submit.
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.copert_grid.cancel_changes(False)
        ' Close raises FormClosing, which calls cancel_changes(True) again after the False call
        ' above.
        Me.Close()
    End Sub

    Private Sub btn_info_Click(sender As Object, e As EventArgs) Handles btn_info.Click
        DevExpress.XtraEditors.XtraMessageBox.Show(
            vbCrLf &
                "        This form can be used to simulate vehicle performance improvements. Changing the default value from 100% to 90% will reduce the corresponding emission factor by 10%." &
                vbCrLf & "        " & vbCrLf &
                "        Example:" & vbCrLf &
                "        Default calculated emission factor = 150 g/km (vehicle performance value = 100%)" & vbCrLf &
                "        Calculated emission factor with 90% in the vehicle performance improvement form = 150g/km * 90% = 135 g/km." &
            vbCrLf & "        ",
            "Vehicle performance improvement"
        )
    End Sub
End Class
