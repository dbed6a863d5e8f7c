' Keeps a grid's baseline table and its optional project-level overlay table in step, so users can
' edit, reset, delete, cancel and submit cell values. When a project table exists, sync_changes
' copies non-null project values over the matching baseline rows. The baseline row's Original
' version then holds the base value and its current version holds the shown value. Edits reach
' both tables through get_project_row, and the cell-level operations run between BeginHistory and
' EndHistory on the owning copert_grid. submit accepts project changes, deletes project rows that
' no longer override anything, then accepts again.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid

Friend Class grid_data

    Private copert_grid As copert_grid
    Private grid_control As DevExpress.XtraGrid.GridControl
    ''' <summary>
    ''' The banded view whose column Visible, ReadOnly and AllowEdit settings decide which cells the
    ''' reset, delete and cancel operations may touch.
    ''' </summary>
    Private grid_view As BandedGridView

    ''' <summary>
    ''' Caches the owner's control and view, but the tables are read from copert_grid on every call
    ''' rather than stored here.
    ''' </summary>
    Sub New(ByRef copertgrid As copert_grid)
        Me.copert_grid = copertgrid
        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view
    End Sub

#Region "filling data"

    ''' <summary>
    ''' Returns at once without a project table; otherwise re-applies the project overlay onto the
    ''' baseline rows.
    ''' </summary>
    Friend Sub sync_changes()
        If copert_grid.project_table Is Nothing Then Return
        grid_view.ClearColumnErrors()

        ' Dropping pending baseline edits first returns each row to its accepted base values, so
        ' overlays from an earlier sync or unsaved edits do not linger before the project values
        ' are copied in.
        copert_grid.baseline_table.RejectChanges()
        For Each data_row_base As DataRow In copert_grid.baseline_table.Rows
            ' After EndEdit, a row that received project values is Modified, and its Original
            ' version keeps the base value that remove_same and the cancel methods read back.
            data_row_base.BeginEdit()
            If data_row_base.HasErrors Then data_row_base.ClearErrors()

            Dim data_row_proj As DataRow = get_project_row(data_row_base)

            For Each data_col_base As DataColumn In copert_grid.baseline_table.Columns
                If Not copert_grid.project_table.Columns.Contains(data_col_base.ColumnName) Then
                    'the column is not visible at the project table
                    Continue For
                End If
                Dim col_base As New COLUMN(data_col_base, False)

                If Not data_row_proj Is Nothing Then
                    ' Only non-null project values override; a project row with 7 in one column
                    ' and DBNull elsewhere changes just that one baseline cell, and rows without a
                    ' project row keep their base values.
                    If Not data_row_proj(col_base.ColumnName) Is DBNull.Value Then data_row_base(col_base.ColumnName) = data_row_proj(col_base.ColumnName)
                End If
            Next
            data_row_base.EndEdit()
        Next
    End Sub

#End Region

#Region "General"

    ''' <summary>
    ''' submit changes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function submit() As Boolean
        ' Returns False only when the baseline table has row errors; with no changes it returns
        ' True without touching the tables or raising the year change.
        If has_errors() Then
            XtraMessageBox.Show("Please correct all errors first.", VARS.MSGBOX_TITLE, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return False
        Else
            If has_changes() Then
                grid_view.BeginDataUpdate()
                ' At base level the baseline table itself is the store, so its edits are accepted
                ' directly.
                If copert_grid.project_table Is Nothing Then
                    If Not copert_grid.show_bifuel_vehs Then
                        'aka me.has_project = false in new instance
                        PROJECT.bifuel_funcs.sync_bifuels_values(copert_grid.baseline_table)
                    End If
                    copert_grid.baseline_table.AcceptChanges()
                Else
                    ' Accepting first turns newly added project rows into Unchanged ones, so the
                    ' Delete calls in remove_same and remove_unchanged only mark rows as Deleted
                    ' instead of removing them from the Rows collection being enumerated.
                    copert_grid.project_table.AcceptChanges()

                    ' remove_same compares against the baseline's Original version, which still
                    ' holds base values because the baseline table is not accepted on this path.
                    remove_same()
                    remove_unchanged()

                    If Not copert_grid.show_bifuel_vehs Then PROJECT.bifuel_funcs.sync_bifuels_values(copert_grid.project_table)
                    ' This second accept physically removes the rows the two cleanup passes marked
                    ' as Deleted.
                    copert_grid.project_table.AcceptChanges()
                End If
                grid_view.EndDataUpdate()

                ' Raised only when something was committed.
                PROJECT.active_year.changed()
                Return True
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True when the changes were discarded; with show_msg False, or with nothing changed,
    ''' it discards without asking, and a No answer leaves both tables untouched and returns False.
    ''' </summary>
    Friend Function reject(show_msg As Boolean) As Boolean
        Dim res As Windows.Forms.DialogResult
        Dim func_res As Boolean = False

        If show_msg AndAlso has_changes() Then
            res = DevExpress.XtraEditors.XtraMessageBox.Show("You have made changes in this form." + vbNewLine + "Are you sure you want to cancel all?", VARS.MSGBOX_TITLE, Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question)
            If res = Windows.Forms.DialogResult.Yes Then func_res = True
        Else
            func_res = True
        End If

        If func_res Then
            ' An empty filter reverts both tables in full.
            cancel_changes("")
        End If

        Return func_res
    End Function

    ''' <summary>
    ''' Only baseline row errors count; errors set on project rows do not block submit.
    ''' </summary>
    Friend Function has_errors() As Boolean
        Return copert_grid.baseline_table.HasErrors
    End Function

    ''' <summary>
    ''' At project level, baseline rows are Modified by sync_changes anyway, so only matching
    ''' project rows are checked and baseline rows without one are ignored.
    ''' </summary>
    Friend Function has_changes() As Boolean
        For Each data_row_base As DataRow In copert_grid.baseline_table.Rows
            If copert_grid.project_table Is Nothing Then
                'base level
                If data_row_base.RowState <> DataRowState.Unchanged Then Return True
            Else
                'project level
                Dim data_row_project As DataRow = get_project_row(data_row_base)
                If Not data_row_project Is Nothing AndAlso Not data_row_project.RowState = DataRowState.Unchanged Then Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region "On proj table level"

    ''' <summary>
    ''' Reset to default values to selected DataCells (aka they are defined at project level (or they are deleted by the user)) </summary>
    Friend Sub default_values(selected_cells As GridCell())
        ' Returns at once without a project table, and only columns that also exist in the project
        ' table are reset.
        If copert_grid.project_table Is Nothing Then Return
        Try
            copert_grid.BeginHistory()

            For Each cell As GridCell In selected_cells
                Dim data_row_base As DataRow = grid_view.GetDataRow(cell.RowHandle)
                Dim data_col_name As String = cell.Column.FieldName

                If copert_grid.project_table.Columns.Contains(data_col_name) Then
                    If grid_view.Columns.Item(data_col_name).Visible AndAlso
                        Not grid_view.Columns.Item(data_col_name).ReadOnly AndAlso
                        grid_view.Columns.Item(data_col_name).OptionsColumn.AllowEdit Then

                        ' Restores the shown cell to the base value kept in the row's Original
                        ' version, undoing the overlay copied in by sync_changes or a later edit.
                        If Not data_row_base.RowState = DataRowState.Unchanged Then
                            data_row_base(data_col_name) = data_row_base(data_col_name, DataRowVersion.Original)
                        End If

                        'check in the seperate table
                        Dim data_row_proj As DataRow = get_project_row(data_row_base)
                        If Not data_row_proj Is Nothing Then
                            ' DBNull in the project row marks the column as not overridden, which
                            ' lets remove_unchanged drop the row on submit once no override
                            ' remains.
                            data_row_proj(data_col_name) = DBNull.Value
                        End If
                    End If
                End If

            Next

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Default values general error")
            XtraMessageBox.Show("There was an error while reseting data", "Reset error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            ' EndHistory runs even after an error, so the history scope opened above is closed on
            ' every path.
            copert_grid.EndHistory(True)
        End Try
    End Sub

#End Region

#Region "Base table level"

    ''' <summary>
    ''' Deletes a value in the BASE table but NOT in the PROJECT table
    ''' in both tables the row state has to be changed to UPDATED
    ''' </summary>
    ''' <param name="selected_cells">selected cells to be deleted</param>
    ''' <remarks>if the last project record that changes the value is deleted then the row should be notified</remarks>
    Friend Sub delete_values(selected_cells As GridCell())
        ' Returns at once unless the owner allows deletion. Boolean columns are skipped; other
        ' editable cells get DBNull in the baseline row and, when the column also exists in the
        ' project table, in the matching project row too.
        If Not copert_grid.allow_delete Then Return

        Try
            copert_grid.BeginHistory()

            For Each cell As GridCell In selected_cells
                Dim data_row_base As DataRow = grid_view.GetDataRow(cell.RowHandle)
                Dim data_col_name As String = cell.Column.FieldName

                'only valid (visible) and some spare cells
                If grid_view.Columns.Item(data_col_name).ColumnType.Equals(GetType(Boolean)) Then Continue For
                If grid_view.Columns.Item(data_col_name).Visible AndAlso
                    Not grid_view.Columns.Item(data_col_name).ReadOnly AndAlso
                    grid_view.Columns.Item(data_col_name).OptionsColumn.AllowEdit Then

                    'set it null
                    data_row_base(data_col_name) = DBNull.Value

                    'Special Case: Set the same value in the project table
                    If Not copert_grid.project_table Is Nothing AndAlso copert_grid.project_table.Columns.Contains(data_col_name) Then
                        ' With DBNull in the project cell, get_cell_value falls back to the
                        ' baseline cell, which now holds DBNull as well.
                        Dim data_row_proj As DataRow = get_project_row(data_row_base)
                        If Not data_row_proj Is Nothing Then data_row_proj(data_col_name) = DBNull.Value
                    End If
                End If
            Next

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Delete values general error")
            XtraMessageBox.Show("There was an error while deleting data", "Delete error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            copert_grid.EndHistory(True)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' With a filter, only baseline rows matching the DataTable.Select expression are reverted,
    ''' together with their project rows. The finally block also clears MAIN_FORM.is_busy, even
    ''' after an error.
    ''' </summary>
    Friend Sub cancel_changes(Optional filter As String = "")
        Try
            copert_grid.BeginHistory()

            If filter = "" Then
                copert_grid.baseline_table.RejectChanges()
                If Not copert_grid.project_table Is Nothing Then copert_grid.project_table.RejectChanges()
            Else
                ' OriginalRows makes the filter test the accepted values, so rows whose current
                ' values were edited away from the filter still match, and deleted rows are
                ' included.
                Dim arr As DataRow() = copert_grid.baseline_table.Select(filter, "", DataViewRowState.OriginalRows)
                For Each row_base As DataRow In arr
                    row_base.RejectChanges()
                    ' The project row is looked up after the baseline row is reverted, so the
                    ' lookup sees the restored values.
                    Dim row_proj As DataRow = get_project_row(row_base)
                    If Not row_proj Is Nothing Then row_proj.RejectChanges()
                Next
            End If

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Cancel changes general error")
            XtraMessageBox.Show("There was an error while canceling changes", "Cancel error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            copert_grid.EndHistory(True)
            MAIN_FORM.is_busy = False
        End Try
    End Sub

    ''' <summary>
    ''' Per-cell undo: at base level the cell returns to its Original version, while at project
    ''' level the target depends on whether the project row was added since the last submit.
    ''' </summary>
    Friend Sub cancel_changes(selected_cells As GridCell())
        Try
            copert_grid.BeginHistory()

            For Each cell As GridCell In selected_cells
                Dim data_row_base As DataRow = grid_view.GetDataRow(cell.RowHandle)
                Dim data_col_name As String = cell.Column.FieldName

                If Not grid_view.Columns.Item(data_col_name).Visible OrElse
                    grid_view.Columns.Item(data_col_name).ReadOnly OrElse
                    Not grid_view.Columns.Item(data_col_name).OptionsColumn.AllowEdit Then Continue For

                If copert_grid.project_table Is Nothing Then
                    If Not data_row_base.RowState = DataRowState.Unchanged Then
                        data_row_base(data_col_name) = data_row_base(data_col_name, DataRowVersion.Original)
                    End If
                Else
                    Dim data_row_proj As DataRow = get_project_row(data_row_base)
                    ' A missing or Unchanged project row has nothing to undo for this cell.
                    If data_row_proj Is Nothing OrElse data_row_proj.RowState = DataRowState.Unchanged Then Continue For
                    If data_row_proj.RowState = DataRowState.Added Then
                        'there was no change in base
                        'new project row, clear the project value
                        data_row_base(data_col_name) = data_row_base(data_col_name, DataRowVersion.Original)
                        data_row_proj(data_col_name) = DBNull.Value
                    Else
                        'there was change in base and we added a change in project 
                        data_row_base(data_col_name) = data_row_proj(data_col_name, DataRowVersion.Original)
                        data_row_proj(data_col_name) = data_row_proj(data_col_name, DataRowVersion.Original)
                    End If

                    'now check if after rejecting all columns are same as original (in project) - scope: row
                    Dim has_diff As Boolean = False
                    ' Scans non-key project columns that also appear in the grid to see whether
                    ' the project row still differs from its accepted state.
                    For Each column As Object In copert_grid.project_table.Columns
                        If copert_grid.project_table.PrimaryKey.Contains(column) Then
                        ElseIf Not grid_view.Columns.Item(column.ColumnName) Is Nothing Then
                            ' An Added row has no Original version to compare with, so any
                            ' non-null value counts as a remaining override.
                            If data_row_proj.RowState = DataRowState.Added Then
                                If data_row_proj(column) Is DBNull.Value Then
                                    Continue For
                                Else
                                    has_diff = True
                                    Exit For
                                End If
                            Else
                                ' For an existing row, a column whose current value differs from
                                ' its Original still counts as a change.
                                If Not data_row_proj(column, DataRowVersion.Original).Equals(data_row_proj(column)) Then
                                    has_diff = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' RejectChanges returns the row to Unchanged, or removes an Added row from the
                    ' table, so has_changes no longer reports it.
                    If Not has_diff Then
                        'no changes left, reject all (begin from project until row change is not accepted)
                        data_row_proj.RejectChanges()
                    End If
                End If

            Next

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Cancel changes general error")
            XtraMessageBox.Show("There was an error while canceling changes", "Cancel error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        Finally
            copert_grid.EndHistory(True)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the project row for a baseline row; callers treat Nothing as no override row.
    ''' </summary>
    Friend Function get_project_row(data_row_base As DataRow) As DataRow
        Return PROJECT.row_funcs.get_proj_row(data_row_base, copert_grid.project_table)
    End Function

    ''' <summary>
    ''' Uses the same lookup in the opposite direction, searching the baseline table for the
    ''' counterpart of a project row.
    ''' </summary>
    Friend Function get_base_row(data_row_proj As DataRow) As DataRow
        Return PROJECT.row_funcs.get_proj_row(data_row_proj, copert_grid.baseline_table)
    End Function

    ''' <summary>
    ''' Returns the effective value: a project value of 5 wins over a base value of 3, while a
    ''' DBNull project value or no project row yields the base value.
    ''' </summary>
    Friend Function get_cell_value(ByRef data_row_base As DataRow, col_name As String) As Object
        Dim data_row_proj As DataRow = get_project_row(data_row_base)

        If Not data_row_proj Is Nothing AndAlso Not data_row_proj(col_name) Is DBNull.Value Then
            Return data_row_proj(col_name)
        Else
            Return data_row_base(col_name)
        End If
    End Function

    ''' <summary>
    ''' Writes the value to the project row when one exists and to the baseline row in every case;
    ''' the result is always True.
    ''' </summary>
    Friend Function set_cell_value(ByRef data_row_base As DataRow, col_name As String, value As Object) As Boolean
        Dim data_row_proj As DataRow = get_project_row(data_row_base)
        If Not data_row_proj Is Nothing Then data_row_proj(col_name) = value
        data_row_base(col_name) = value
        Return True
    End Function

    ''' <summary>
    ''' Deletes project rows whose editable overrides all equal the base values. For example, a base
    ''' Original of 10 and a project value of 10 mark the row for deletion, while a project value of
    ''' 12 in an editable column keeps it.
    ''' </summary>
    Private Sub remove_same()
        For Each data_row_proj As DataRow In copert_grid.project_table.Rows
            ' Deleted rows are skipped because reading their current values throws.
            If data_row_proj.RowState = DataRowState.Deleted Then Continue For

            Dim is_same As Boolean = True
            Dim data_row_base As DataRow = get_base_row(data_row_proj)
            If Not data_row_base Is Nothing Then
                For Each data_col_proj As DataColumn In copert_grid.project_table.Columns
                    Dim col_name As String = data_col_proj.ColumnName
                    'primary_key
                    If copert_grid.project_table.PrimaryKey.Contains(data_col_proj) Then
                    ElseIf Not grid_view.Columns.Item(col_name) Is Nothing Then
                        ' DBNull cells, and differences in hidden, read-only or non-editable
                        ' columns, do not keep the row.
                        If data_row_proj(data_col_proj) Is DBNull.Value Then
                        ElseIf Not data_row_proj(data_col_proj).Equals(data_row_base(col_name, DataRowVersion.Original)) Then
                            'is different
                            If grid_view.Columns.Item(col_name).Visible AndAlso
                                Not grid_view.Columns.Item(col_name).ReadOnly AndAlso
                                grid_view.Columns.Item(col_name).OptionsColumn.AllowEdit Then
                                is_same = False
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

            ' A project row with no matching baseline row keeps is_same True and is deleted as
            ' well.
            If is_same Then data_row_proj.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Deletes project rows in which every visible, editable, non-key grid column is DBNull, such
    ''' as rows emptied by default_values or delete_values.
    ''' </summary>
    Private Sub remove_unchanged()
        For Each data_row_proj As DataRow In copert_grid.project_table.Rows
            If data_row_proj.RowState = DataRowState.Deleted Then Continue For

            Dim is_same As Boolean = True
            For Each data_col_proj As DataColumn In copert_grid.project_table.Columns
                Dim col_name As String = data_col_proj.ColumnName
                'primary_key
                If copert_grid.project_table.PrimaryKey.Contains(data_col_proj) Then
                ElseIf Not grid_view.Columns.Item(col_name) Is Nothing Then
                    ' A non-null value in a hidden, read-only or non-editable column does not keep
                    ' the row.
                    If data_row_proj(data_col_proj) Is DBNull.Value Then
                    Else
                        If grid_view.Columns.Item(col_name).Visible AndAlso
                            Not grid_view.Columns.Item(col_name).ReadOnly AndAlso
                            grid_view.Columns.Item(col_name).OptionsColumn.AllowEdit Then
                            is_same = False
                            Exit For
                        End If
                    End If
                End If
            Next

            ' submit calls this after its first AcceptChanges, so Delete only marks the row and
            ' the second AcceptChanges removes it.
            If is_same Then data_row_proj.Delete()
        Next
    End Sub

End Class
