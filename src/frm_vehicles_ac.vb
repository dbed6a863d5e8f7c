' Edits vehicle input rows in a grid that pairs a base table with the project's table, filtered by
' category. OK and Apply save through the grid's submit, and only OK closes the form. Closing,
' unless the MDI parent is closing, asks the grid through cancel_changes(True) and stays open if
' that returns False.
Imports DevExpress.XtraEditors

Friend Class frm_vehicles_ac

#Region "Form Related Variables"

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

#End Region

#Region "Form Constructor"

    Public Sub New()
        InitializeComponent()

        BASE_TABLE = BASE.tC_INPUT_VEHICLES_ac
        PROJ_TABLE = PROJECT.tE_INPUT_VEHICLES_ac
    End Sub

#End Region


#Region "On Load Procedure"

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load

        'apply datasource
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE

        'Filters
        copert_grid.add_filter("CATEGORY_ID", True)

        ' The filter is added before apply_datasource builds the grid's data source.
        copert_grid.apply_datasource()

    End Sub

#End Region

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'check for changes
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

#Region "Form Button Clicks"

    'APPLY/OK BUTTONS
    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click


        'save changes to project db
        If Not copert_grid.submit() Then
            ' A failed submit keeps the form open with its edits.
            Return
        End If

        'close if ok button clicked
        If sender Is btn_ok Then
            ' Apply shares this handler and leaves the form open.
            Me.Close()
        End If

    End Sub

    ' CANCEL button

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        'undo changes and close
        copert_grid.cancel_changes(False)

        ' Close raises FormClosing, which calls cancel_changes(True) again after the edits were
        ' undone.
        Me.Close()
    End Sub

#End Region


End Class
