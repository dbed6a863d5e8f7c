' Shows the evaporative factor tables in the grid, filtered by category and evaporation type, and
' relabels value columns with a unit matching the selected type. The filter_changed handler is
' attached on load and detached only when closing actually proceeds. Apply, OK, Cancel and closing
' go through the grid's submit and cancel_changes calls.
Imports DevExpress.XtraGrid.Views.BandedGrid

Friend Class frm_factors_evap
    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        BASE_TABLE = PROJECT.tF_EF_EVAP
        PROJ_TABLE = PROJECT.tG_EF_EVAP
    End Sub
#Region "Form Events"
    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.empty_rows_text = "Values not yet calculated"

        copert_grid.add_filter("CATEGORY_ID", True)
        copert_grid.add_filter("EVAP_ID", False)


        AddHandler copert_grid.filter_changed, AddressOf copert_filter_changed

        copert_grid.apply_datasource()
    End Sub

    Private Sub copert_filter_changed(sender As Object, copert_filter_changed As copert_event_args)
        ' Finds the filter editor named EVAP_ID among the grid's child controls; its EditValue is
        ' cast to Short and then to EVAPS, so it must hold a numeric value.
        For Each ctr As Control In copert_grid.Controls
            If TypeOf ctr Is DevExpress.XtraEditors.LookUpEdit Then
                If ctr.Name.Equals("EVAP_ID") Then
                    Dim eid As EVAPS = CType(CShort(CType(ctr, DevExpress.XtraEditors.LookUpEdit).EditValue), EVAPS)

                    For Each column As BandedGridColumn In copert_grid.grid_view.Columns

                        ' Only visible grid columns backed by a base-table field are relabelled,
                        ' and among those only the ones COLUMN marks as values.
                        If column.Visible AndAlso BASE_TABLE.Columns.Contains(column.FieldName) Then
                            Dim tCol As New COLUMN(BASE_TABLE.Columns(column.FieldName), False)

                            If tCol.IS_VALUE Then

                                ' Diurnal gives g/day, soak types g/procedure, running-loss types
                                ' g/trip; any other EVAPS value leaves the caption as it was.
                                Select Case eid
                                    Case EVAPS.diurnal
                                        column.Caption = tCol.get_caption_full_unit("[g/day]")
                                    Case EVAPS.warm_soak_carb, EVAPS.hot_soak_carb, EVAPS.hot_soak_fi
                                        column.Caption = tCol.get_caption_full_unit("[g/procedure]")
                                    Case EVAPS.warm_running_losses_carb, EVAPS.hot_running_losses_carb, EVAPS.hot_running_losses_fi
                                        column.Caption = tCol.get_caption_full_unit("[g/trip]")
                                End Select
                            End If

                        End If
                    Next
                End If
            End If
        Next
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If

        ' A cancelled close keeps the handler attached, so the form still updates captions while
        ' it stays open.
        If Not e.Cancel Then
            RemoveHandler copert_grid.filter_changed, AddressOf copert_filter_changed
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        If Not copert_grid.submit() Then Exit Sub
        If sender Is btn_ok Then Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Close()
    End Sub
#End Region
End Class
