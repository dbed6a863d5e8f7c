' Edits per-vehicle fuel blend shares in a grid that pairs a base table with a project table, plus
' four extra decimal columns whose values are read from the project's fuel balance table by
' vehicle ID. On load the grid is configured, the unbound-data handler is attached, re_calc shows
' or hides the four columns according to the active year's fuel_balance flag, and only then is the
' data source applied. OK and Apply submit the grid's changes; Cancel discards them and closes. A
' default-fuels form opened from the button is kept in a field so it can be destroyed once this
' form actually closes.
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Base

Friend Class frm_vehicles_blend_share

    Private BASE_TABLE, PROJ_TABLE As DataTable
    Private frm_fuel_main As frm_vehicles_blend_share_default

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_INPUT_VEHICLES_BLENDS
        PROJ_TABLE = PROJECT.tE_INPUT_VEHICLES_BLENDS

    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load

        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE

        copert_grid.empty_cell_text = " ~ NO BLEND"
        copert_grid.show_bands = True

        copert_grid.add_filter("CATEGORY_ID", True)

        copert_grid.add_unbound("1_FOSSILBIO_PERC_FB", UnboundColumnType.Decimal)
        copert_grid.add_unbound("2_FOSSILBIO_PERC_FB", UnboundColumnType.Decimal)
        copert_grid.add_unbound("1_BLEND_PERC_FB", UnboundColumnType.Decimal)
        copert_grid.add_unbound("2_BLEND_PERC_FB", UnboundColumnType.Decimal)

        ' The handler is attached before re_calc and apply_datasource, so the four unbound columns
        ' already have a value source when the grid first binds its data.
        AddHandler copert_grid.grid_view.CustomUnboundColumnData, AddressOf grid_view_CustomUnboundColumnData

        re_calc()
        copert_grid.apply_datasource()

    End Sub

    ''' <summary>
    ''' Public, so calling it again after the active year's fuel_balance flag changes updates which
    ''' of the four balance columns are visible.
    ''' </summary>
    Public Sub re_calc()

        If PROJECT.active_year.fuel_balance Then
            copert_grid.show_columns("1_FOSSILBIO_PERC_FB", "2_FOSSILBIO_PERC_FB", "1_BLEND_PERC_FB", "2_BLEND_PERC_FB")
        Else
            copert_grid.hide_columns("1_FOSSILBIO_PERC_FB", "2_FOSSILBIO_PERC_FB", "1_BLEND_PERC_FB", "2_BLEND_PERC_FB")
        End If

    End Sub

    Private Sub grid_view_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs)

        Dim fieldName As String = e.Column.FieldName

        ' Only get requests on decimal unbound columns are served, so edits made in these columns
        ' are never written back to any table.
        If Not e.Column.UnboundType = UnboundColumnType.Decimal OrElse Not e.IsGetData Then Exit Sub

        Dim row As DataRow = TryCast(e.Row, DataRowView).Row

        ' Rows.Find searches by primary key, so tH_FUEL_BALANCE must have its key on VEH_ID; for
        ' example, VEH_ID 12 in column 1_BLEND_PERC_FB shows the 1_BLEND_PERC_FB value of balance
        ' row 12.
        Dim bal_row As DataRow = PROJECT.tH_FUEL_BALANCE.Rows.Find(New Object() {row("VEH_ID")})

        If bal_row Is Nothing Then
            ' A vehicle with no balance row gets DBNull.Value rather than a number.
            e.Value = DBNull.Value
        Else
            e.Value = bal_row(fieldName)
        End If

    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' When the MDI parent is closing, the change check is skipped; otherwise the close is
        ' cancelled if cancel_changes(True) returns False.
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
        ' The child form is destroyed only when this form really closes.
        If Not e.Cancel AndAlso frm_fuel_main IsNot Nothing Then frm_fuel_main.destroy()

    End Sub

    Private Sub btn_set_main_fuels_Click(sender As Object, e As EventArgs) Handles btn_set_main_fuels.Click

        ' This form is passed as an argument, and the returned form is kept so FormClosing can
        ' destroy it.
        frm_fuel_main = CType(FORMS.load_form(GetType(frm_vehicles_blend_share_default), Parent.FindForm, {Me}, "", Nothing), frm_vehicles_blend_share_default)

    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click

        ' If submit fails, the form stays open for both OK and Apply.
        If Not copert_grid.submit() Then Exit Sub

        If sender Is btn_ok Then Me.Close()

    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click

        ' The result is ignored here, and Close then raises FormClosing, which calls
        ' cancel_changes(True) again.
        copert_grid.cancel_changes(False)
        Me.Close()

    End Sub

End Class
