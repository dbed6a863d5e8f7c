' Shows hot emission factors in a copert_grid fed from PROJECT's base and project tables and
' filtered by category and pollutant. A filter_changed handler is attached at load and detached
' only on a close that goes through. After each filter change it recaptions the value columns with
' a unit chosen from the pollutant filter. Save, apply and discard run through the grid's submit
' and cancel_changes.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.Utils.Commands

Friend Class frm_factors_hot
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Public Sub New()
        InitializeComponent()

        BASE_TABLE = PROJECT.tF_EF_HOT_FINAL
        PROJ_TABLE = PROJECT.tG_EF_HOT_FINAL
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.empty_rows_text = "Values not yet calculated"
        copert_grid.add_filter("CATEGORY_ID", True)
        copert_grid.add_filter("POLLUTANT_ID", False)

        AddHandler copert_grid.filter_changed, AddressOf copert_filter_changed
        copert_grid.apply_datasource()
    End Sub

    ''' <summary>
    ''' Finds the pollutant filter among the grid's child controls by the name POLLUTANT_ID, and
    ''' skips LookUpEdits with any other name.
    ''' </summary>
    Private Sub copert_filter_changed(ByVal sender As Object, ByVal copert_filter_changed As copert_event_args)
        'changes the currently seen captions when the pollutant changes
        For Each ctr As Control In copert_grid.Controls
            If TypeOf ctr Is LookUpEdit Then
                If Not ctr.Name.Equals("POLLUTANT_ID") Then Continue For

                Dim POL_ID As POLLUTANTS = CType(CType(ctr, LookUpEdit).EditValue, Short)
                For Each col As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn In copert_grid.grid_view.Columns
                    If col.Visible Then
                        If BASE_TABLE.Columns.Contains(col.FieldName) Then
                            ' Only visible columns that also exist in BASE_TABLE and that COLUMN
                            ' marks as IS_VALUE are recaptioned. For POLLUTANTS.EC the unit passed
                            ' is "MJ/km"; for any other pollutant it is an empty string.
                            Dim dt_col As New COLUMN(BASE_TABLE.Columns.Item(col.FieldName), False)
                            If dt_col.IS_VALUE Then col.Caption = dt_col.get_caption_full_unit(IIf(POL_ID = POLLUTANTS.EC, "MJ/km", ""))
                        End If
                    End If
                Next
            End If
        Next
    End Sub
    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then e.Cancel = Not copert_grid.cancel_changes(True)
        ' The handler is removed only when the close is not cancelled, so a form kept open by
        ' cancel_changes still updates its captions.
        If Not e.Cancel Then RemoveHandler copert_grid.filter_changed, AddressOf copert_filter_changed
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        If Not copert_grid.submit() Then Exit Sub
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' The result of cancel_changes is ignored here; Close then raises FormClosing, which calls
        ' cancel_changes(True) again unless the MDI parent is closing.
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub
End Class
