' Form for editing bi-fuel vehicle shares in a banded grid with a CATEGORY_ID filter. Two decimal
' unbound columns show each vehicle's fuel-balance percentages from tH_FUEL_BALANCE, found by
' VEH_ID. These columns are visible only while the active year's fuel_balance flag is set. Saving,
' cancelling and close confirmation go through the grid's submit and cancel_changes methods.
Imports DevExpress.XtraGrid.Views.Base

Public Class frm_vehicles_bifuel_share

    Private BASE_TABLE As DataTable
    Private PROJ_TABLE As DataTable

    Sub New()
        InitializeComponent()

        BASE_TABLE = BASE.tC_INPUT_VEHICLES_BIFUELS
        PROJ_TABLE = PROJECT.tE_INPUT_VEHICLES_BIFUELS

    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        copert_grid.base_table = Me.BASE_TABLE
        copert_grid.proj_table = Me.PROJ_TABLE
        copert_grid.show_bands = True
        copert_grid.add_filter("CATEGORY_ID", True)

        copert_grid.add_unbound("1_BIFUEL_PERC_FB", DevExpress.Data.UnboundColumnType.Decimal)
        copert_grid.add_unbound("2_BIFUEL_PERC_FB", DevExpress.Data.UnboundColumnType.Decimal)

        ' The handler is attached before re_calc and apply_datasource run, so unbound values are
        ' served as soon as the data is bound.
        AddHandler copert_grid.grid_view.CustomUnboundColumnData, AddressOf grid_view_CustomUnboundColumnData

        re_calc()

        copert_grid.apply_datasource()

    End Sub

    ''' <summary>
    ''' Only switches the visibility of the two fuel-balance columns; their values come from the
    ''' unbound-data handler.
    ''' </summary>
    Public Sub re_calc()

        If PROJECT.active_year.fuel_balance Then
            copert_grid.show_columns({"1_BIFUEL_PERC_FB", "2_BIFUEL_PERC_FB"})

        Else
            copert_grid.hide_columns({"1_BIFUEL_PERC_FB", "2_BIFUEL_PERC_FB"})

        End If

    End Sub

    Private Sub grid_view_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs)
        Dim column_name As String = e.Column.FieldName

        ' Only get requests are answered, so edits typed into these cells are never written back
        ' to tH_FUEL_BALANCE.
        If e.Column.UnboundType = DevExpress.Data.UnboundColumnType.Decimal AndAlso e.IsGetData Then
            Dim row_view As DataRow = TryCast(e.Row, DataRowView).Row

            ' Rows.Find needs a primary key on tH_FUEL_BALANCE that matches the single VEH_ID
            ' value. The grid field name is then used directly as the column name in that table.
            Dim row_fb As DataRow = PROJECT.tH_FUEL_BALANCE.Rows.Find({row_view.Item("VEH_ID")})

            ' A vehicle with no fuel-balance row shows an empty cell instead of zero.
            If row_fb Is Nothing Then
                e.Value = DBNull.Value
            Else
                e.Value = row_fb.Item(column_name)
            End If

        End If

    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' A close not caused by the MDI parent asks cancel_changes(True); a False result keeps
            ' the form open.
            e.Cancel = Not copert_grid.cancel_changes(True)

        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        If Not copert_grid.submit() Then Return

        ' Apply keeps the form open after a successful submit; a failed submit leaves it open for
        ' both buttons.
        If sender Is Me.btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        copert_grid.cancel_changes(False)
        Me.Close()

    End Sub

End Class
