' Edits per-vehicle technology shares in a grid that pairs a base table with a project table,
' filtered by CATEGORY_ID. A ShowingEditor handler blocks editing of any of the four numbered
' tech-percentage columns for a technology index the vehicle does not have. OK and Apply submit;
' Cancel discards and closes.
Imports DevExpress.XtraGrid.Views.Base

Friend Class frm_vehicles_tech_share

    Private BASE_TABLE, PROJ_TABLE As DataTable

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_INPUT_VEHICLES_TECHS
        PROJ_TABLE = PROJECT.tE_INPUT_VEHICLES_TECHS

    End Sub

    Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load

        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE

        copert_grid.show_bands = True
        copert_grid.add_filter("CATEGORY_ID", True)

        copert_grid.apply_datasource()

        ' The handler is attached only after the data source is applied.
        AddHandler copert_grid.grid_view.ShowingEditor, AddressOf grid_view_ShowingEditor

    End Sub

    Friend Sub grid_view_ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs)

        ' Row and column come from the grid's focus, not from the event's sender.
        Dim row As DataRow = CType(copert_grid.grid_view.GetRow(copert_grid.grid_view.FocusedRowHandle), DataRowView).Row
        Dim col As String = copert_grid.grid_view.FocusedColumn.FieldName

        ' VEH_ID must fit in a Short; a larger value makes CShort throw.
        Dim veh As New vehicle(CShort(row("VEH_ID")))

        For i As Integer = 1 To 4

            ' For example, column 3_TECH_PERC calls has_tech_index(3) and cancels the editor if it
            ' returns False; columns outside 1 to 4 leave e.Cancel unchanged.
            If col.Equals(CStr(i) & "_TECH_PERC") Then
                e.Cancel = Not veh.has_tech_index(CShort(i))
                Exit For
            End If

        Next

    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' MDI parent closing skips the check; otherwise a False result from cancel_changes keeps
        ' the form open.
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If

    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click

        If Not copert_grid.submit() Then Exit Sub

        If sender Is btn_ok Then Me.Close()

    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click

        ' Close then raises FormClosing, which calls cancel_changes(True) again.
        copert_grid.cancel_changes(False)
        Me.Close()

    End Sub

End Class
