' Edits per-vehicle CO2 correction inputs in the shared base/project grid and shows a computed
' RESULT column beside them. Load wires the grid: it hides TIME_EFFECT, adds the unbound column,
' binds the data and then attaches two handlers. One handler fills RESULT from the row's values
' through the vehicle's fossil fuel. The other revalidates rows after an edit, and the OK and
' Apply buttons also store the on/off toggle on the active project year.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base
Friend Class frm_vehicles_CO2_correction

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_INPUT_CO2_CORRECTION
        PROJ_TABLE = PROJECT.tE_INPUT_CO2_CORRECTION
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.hide_columns("TIME_EFFECT")
        copert_grid.allow_delete = 1

        ' The unbound column is added before apply_datasource, and the handlers are attached after
        ' it, once grid_view is bound.
        copert_grid.add_unbound("RESULT", DevExpress.Data.UnboundColumnType.Decimal)
        copert_grid.apply_datasource()
        AddHandler copert_grid.grid_view.CustomUnboundColumnData, AddressOf grid_view_CustomUnboundColumnData
        AddHandler copert_grid.grid_view.CellValueChanged, AddressOf grid_view_CellValueChanged
        ' The toggle starts from the active year's co2_effect flag and is written back only by OK
        ' or Apply.
        toggle_apply.IsOn = PROJECT.active_year.co2_effect

    End Sub

    Private Sub grid_view_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs)
        ' Only Decimal unbound columns are computed, and only when the grid reads a value.
        If e.Column.UnboundType = DevExpress.Data.UnboundColumnType.Decimal AndAlso e.IsGetData Then
            Dim row As DataRow = TryCast(e.Row, DataRowView).Row
            Dim veh As New vehicle(CShort(row("VEH_ID")))
            Dim proj_row As DataRow = copert_grid.get_project_row(row)
            ' RESULT stays empty for rows with no project row or with CAPACITY, MASS or CO2_TA
            ' missing.
            If proj_row IsNot Nothing Then
                Dim val1 = copert_grid.get_cell_value(row, "CAPACITY")
                Dim val2 = copert_grid.get_cell_value(row, "MASS")
                Dim val3 = copert_grid.get_cell_value(row, "CO2_TA")
                Dim val4 = copert_grid.get_cell_value(row, "TIME_EFFECT")
                If val1 IsNot DBNull.Value AndAlso val2 IsNot DBNull.Value AndAlso val3 IsNot DBNull.Value Then
                    ' A missing TIME_EFFECT is passed as 0 and does not blank the result.
                    e.Value = veh.fuel.fuel_fossil.co2_corrected(CDbl(val1), CDbl(val2), CDbl(val3), If(val4 Is DBNull.Value, 0, CDbl(val4)))
                Else
                    e.Value = DBNull.Value
                End If
            Else
                e.Value = DBNull.Value
            End If
        End If
    End Sub

    Private Sub grid_view_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)
        Dim col_name As String = e.Column.FieldName
        Dim row As DataRow = CType(copert_grid.grid_view.GetRow(e.RowHandle), DataRowView).Row
        ' An edit revalidates every base row with the same VEH_ID, not just the edited row.
        Dim rows() As DataRow = BASE_TABLE.Select("VEH_ID = " & row("VEH_ID"))
        For Each row In rows
            copert_grid.validate_row(row)
        Next
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_apply.Click, btn_ok.Click
        ' The toggle is stored before submit, so it is kept even when submit fails and the form
        ' stays open.
        PROJECT.active_year.co2_effect = toggle_apply.IsOn
        If Not copert_grid.submit Then Return
        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub


End Class
