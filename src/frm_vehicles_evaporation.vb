' A form for editing evaporation input rows for vehicles, comparing the base table with the
' project's table in copert_grid and filtering by category. Edits are committed through submit by
' Apply or OK. Cancel or closing the form goes through cancel_changes, unless the MDI parent is
' closing.
Imports DevExpress.XtraEditors
Imports COPERT.ModRemoveData
Imports COPERT.GlobalConstants

Friend Class frm_vehicles_evaporation
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_INPUT_VEHICLES_evap
        PROJ_TABLE = PROJECT.tE_INPUT_VEHICLES_evap
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.show_bands = True

        ' Adds a filter on CATEGORY_ID before the grid is bound.
        copert_grid.add_filter("CATEGORY_ID", True)

        copert_grid.apply_datasource()
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        If Not copert_grid.submit Then
            Exit Sub

        End If
        If sender Is btn_ok Then
            Me.Close()
        End If
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Edits are discarded with cancel_changes(False), and the form then closes whatever that
        ' call returns.
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
