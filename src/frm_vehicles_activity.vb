' A form for editing vehicle fleet rows in copert_grid, with a category filter and the ACTIVITY
' column hidden. Two unbound decimal columns, MILEAGE_FB and FLEET_MILEAGE_FB, are looked up by
' VEH_ID in PROJECT.tH_FUEL_BALANCE. re_calc shows or hides those two columns according to the
' active year's fuel_balance flag. Load sets up the tables, filter and columns, and then calls
' apply_datasource.
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports COPERT.ModRemoveData
Imports COPERT.GlobalConstants
Imports DevExpress.XtraGrid.Views.Base

Friend Class frm_vehicles_activity
    Dim BASE_TABLE As DataTable
    Dim PROJ_TABLE As DataTable

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_INPUT_VEHICLES_fleet
        PROJ_TABLE = PROJECT.tE_INPUT_VEHICLES_fleet
    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE
        copert_grid.show_bands = True

        copert_grid.add_filter("CATEGORY_ID", True)
        copert_grid.hide_columns({"ACTIVITY"})

        'Added fuel balance related columns
        copert_grid.add_unbound("MILEAGE_FB", UnboundColumnType.Decimal)
        copert_grid.add_unbound("FLEET_MILEAGE_FB", UnboundColumnType.Decimal)
        ' Both unbound columns get their values only through this handler.
        AddHandler copert_grid.grid_view.CustomUnboundColumnData, AddressOf grid_view_CustomUnboundColumnData

        re_calc()

        copert_grid.apply_datasource()
    End Sub

    ''' <summary>
    ''' Public, so it can be run again after Load to match the columns to the current fuel_balance
    ''' flag.
    ''' </summary>
    Public Sub re_calc()
        If PROJECT.active_year.fuel_balance Then
            copert_grid.show_columns({"MILEAGE_FB", "FLEET_MILEAGE_FB"})
        Else
            copert_grid.hide_columns({"MILEAGE_FB", "FLEET_MILEAGE_FB"})
        End If
    End Sub

    Private Sub grid_view_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs)
        Dim col_name = e.Column.FieldName
        ' Only read requests for decimal unbound columns are answered, and the column's field name
        ' is also used as the column name in the fuel balance row.
        If e.Column.UnboundType = UnboundColumnType.Decimal AndAlso e.IsGetData Then
            Dim row As DataRow = TryCast(e.Row, DataRowView).Row
            ' Rows.Find looks up the primary key of tH_FUEL_BALANCE, which must be a single key
            ' matching VEH_ID.
            Dim found_row As DataRow = PROJECT.tH_FUEL_BALANCE.Rows.Find({row("VEH_ID")})
            If found_row Is Nothing Then
                ' A vehicle with no fuel balance row shows an empty cell instead of a number.
                e.Value = DBNull.Value
                Exit Sub
            End If
            e.Value = found_row(col_name)
        End If
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' Closing is cancelled when cancel_changes(True) returns False, except when the MDI
            ' parent is closing.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        ' Apply keeps the form open after a successful submit, OK closes it, and on a failed
        ' submit both leave it open.
        If Not copert_grid.submit Then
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
