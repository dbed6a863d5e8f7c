' Data handlers for the banded grid view: they fill unbound vehicle cells, gate editing, record
' edits and validate. When a cell changes, the edited value is copied into
' copert_grid.project_table, creating a row keyed by the active year and the baseline primary key
' if none matches. The row is then validated and a history entry is added, unless history is being
' replayed. ValidatingEditor and ValidateRow both delegate to copert_grid.validate_cell, which
' reports a failure by returning an Exception object. The resulting row error is shown on the
' focused column by InvalidRowException.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid

Friend Class handler_data

    Private copert_grid As copert_grid
    Private grid_control As GridControl
    Private grid_view As BandedGridView


#Region "handlers"

    Public Sub New(ByRef copertgrid As copert_grid)
        copert_grid = copertgrid
        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view
    End Sub

    Friend Sub grid_view_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs)

        Dim column_name As String = e.Column.FieldName
        ' Only fields that exist as columns of BASE.tB_VEHICLES are filled here; other unbound
        ' columns are left untouched.
        If Not BASE.tB_VEHICLES.Columns.Contains(column_name) Then Exit Sub 'new column

        Dim row As DataRow = TryCast(e.Row, DataRowView).Row
        ' Find uses the primary key of tB_VEHICLES with the grid row's VEH_ID. If no vehicle
        ' matches, the cell shows an empty string.
        Dim vrow As DataRow = BASE.tB_VEHICLES.Rows.Find(row("VEH_ID"))
        If Not vrow Is Nothing Then e.Value = vrow(column_name) Else e.Value = ""

    End Sub

    Friend Sub grid_view_ShowingEditor(ByVal sender As Object, ByVal e As CancelEventArgs)

        Dim row As DataRow = DirectCast(grid_view.GetRow(grid_view.FocusedRowHandle), DataRowView).Row
        Dim field_name As String = grid_view.FocusedColumn.FieldName
        e.Cancel = row.Table.Columns.Contains(field_name) AndAlso TypeOf row(field_name) Is Double AndAlso row(field_name) Is DBNull.Value ' cancel if null

    End Sub

    Friend Sub grid_view_CellValueChanging(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)

        Dim i As Boolean = False

    End Sub

    Friend Sub grid_view_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)

        Dim row = DirectCast(grid_view.GetRow(e.RowHandle), DataRowView).Row
        If Not copert_grid.project_table Is Nothing Then


            ' If get_project_row finds no match, a new detached row is built with YEAR set to the
            ' active year's ID and every baseline primary-key column copied over, so the row can
            ' be matched to the grid row again later.
            Dim project_row As DataRow = copert_grid.get_project_row(row)


            If project_row Is Nothing Then
                project_row = copert_grid.project_table.NewRow
                project_row("YEAR") = PROJECT.active_year.year_ID
                For Each col As DataColumn In copert_grid.baseline_table.PrimaryKey
                    project_row(col.ColumnName) = row(col.ColumnName)
                Next
            End If

            ' Only fields that the project table also has are copied; other edits stay in the
            ' grid's own row only.
            If copert_grid.project_table.Columns.Contains(e.Column.FieldName) Then
                project_row(e.Column.FieldName) = row(e.Column.FieldName)
            End If
            ' A row created above is still Detached and is added only after its values are set. A
            ' row found by get_project_row is already attached and is not added again.
            If project_row.RowState = DataRowState.Detached Then
                copert_grid.project_table.Rows.Add(project_row)
            End If

        End If

        ' While copert_grid is replaying history, validation and recording are skipped, so
        ' replayed changes create no new history entries.
        If Not copert_grid.is_history_updating Then


            copert_grid.validate_row(row)
            copert_grid.add_history()

        End If


    End Sub


    Friend Sub grid_view_InvalidRowException(ByVal sender As Object, ByVal e As InvalidRowExceptionEventArgs)
        Dim current_column As BandedGridColumn = grid_view.FocusedColumn
        ' NoAction stops the view from raising its own error display; the message is attached to
        ' the focused column instead.
        e.ExceptionMode = ExceptionMode.NoAction
        grid_view.SetColumnError(current_column, e.ErrorText)

    End Sub

    Friend Sub grid_view_InvalidValueException(ByVal sender As Object, ByVal e As InvalidValueExceptionEventArgs)

        ' Outside history replay the event keeps its default mode; during replay the exception is
        ' thrown.
        If Not copert_grid.is_history_updating Then Exit Sub
        e.ExceptionMode = ExceptionMode.ThrowException


    End Sub


    Friend Sub grid_view_ValidateRow(ByVal sender As Object, ByVal e As ValidateRowEventArgs)


        If e.Valid Then

            ' Only the focused column is checked, using its current value in the row.
            ' validate_cell signals failure by returning an Exception, whose message becomes the
            ' row error text.
            Dim result As Object = copert_grid.validate_cell((TryCast(e.Row, DataRowView).Row), e.Row(copert_grid.grid_view.FocusedColumn.FieldName), copert_grid.grid_view.FocusedColumn.FieldName)
            If TypeOf result Is Exception Then
                e.ErrorText = DirectCast(result, Exception).Message
                e.Valid = False
            End If
        End If

    End Sub

    Friend Sub grid_view_ValidatingEditor(ByVal sender As Object, ByVal e As BaseContainerValidateEditorEventArgs)
        If e.Valid Then


            ' Unlike ValidateRow, this checks the editor's pending value before it is written to
            ' the row.
            Dim result As Object = copert_grid.validate_cell(grid_view.GetDataRow(grid_view.FocusedRowHandle), e.Value, grid_view.FocusedColumn.FieldName)
            If TypeOf result Is Exception Then
                e.ErrorText = DirectCast(result, Exception).Message
                e.Valid = False
            End If
        End If

    End Sub

#End Region

End Class
