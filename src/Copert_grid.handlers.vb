' Event handlers for a DevExpress banded grid owned by a copert_grid. Each handler class takes its
' grid control and view from the copert_grid passed to its constructor, and reads or sets shared
' state on that object (did_auto_width, is_history_updating, is_loading, baseline_table,
' project_table, the popup menu). In the mouse handler, a header press on MouseDown selects whole
' columns or bands and sets a drag anchor. MouseMove then widens the column range while the anchor
' is set, and MouseUp clears the anchor and may open the context menu. The keyboard handler sends
' shortcuts to clipboard, delete and undo/redo actions, and the selection handler reshapes
' Ctrl-driven selections into one rectangle.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

''' <summary>
''' Column-drag selection state lives in two visible-column indexes, where -1 means no drag is in
''' progress. MouseDown on a header sets them, MouseMove reads and updates them, and MouseUp resets
''' them.
''' </summary>
Class handler_mouse
    Private ReadOnly copert_grid As copert_grid
    Private ReadOnly grid_control As GridControl
    Private ReadOnly grid_view As BandedGridView

    ''' <summary>
    ''' Visible index of the column where a header drag began.
    ''' </summary>
    Private start_col_visible_index As Integer
    ''' <summary>
    ''' Column the pointer was last over during a drag, kept so MouseMove rebuilds the selection
    ''' only when the pointer reaches a different column.
    ''' </summary>
    Private last_col_visible_index As Integer
    '----------------------------------------------------------------------------------------
    Public Sub New(ByRef copertgrid As copert_grid)
        Me.copert_grid = copertgrid
        Me.grid_control = copertgrid.grid_control
        Me.grid_view = copertgrid.grid_view
        start_col_visible_index = -1
        last_col_visible_index = start_col_visible_index
    End Sub
    '----------------------------------------------------------------------------------------
    Friend Sub grid_view_DoubleClick(sender As Object, e As EventArgs)
        ' The cast expects the view to deliver a DXMouseEventArgs for double clicks.
        Dim e0 As DXMouseEventArgs = CType(e, DXMouseEventArgs)
        Dim gridHitInfo As GridHitInfo = Me.grid_view.CalcHitInfo(New Point(e0.X, e0.Y))

        If gridHitInfo.HitTest = GridHitTest.ColumnEdge Then
            copert_grid.did_auto_width = True

            Dim i As Integer
            Dim col As BandedGridColumn
            Dim j As Integer
            Dim all_are_selected As Boolean
            For i = 0 To grid_view.VisibleColumns.Count - 1
                col = CType(grid_view.GetVisibleColumn(i), BandedGridColumn)
                all_are_selected = True

                ' The loop stops at the first unselected row. With RowCount 0 it does not run at
                ' all, so every column counts as fully selected.
                For j = 0 To grid_view.RowCount - 1
                    If (Not grid_view.IsCellSelected(j, col)) Then
                        all_are_selected = False
                        Exit For
                    End If
                Next

                If all_are_selected Then col.BestFit()
            Next
            copert_grid.did_auto_width = False
        End If
    End Sub
    '----------------------------------------------------------------------------------------
    Friend Sub grid_view_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim hit_info As BandedGridHitInfo = grid_view.CalcHitInfo(New Point(e.X, e.Y))

        If e.Button = MouseButtons.Left Then
            Try
                ' Editor handling applies only when a column is focused and that column is
                ' editable.
                If grid_view.FocusedColumn IsNot Nothing AndAlso Not grid_view.FocusedColumn.ReadOnly Then
                    If grid_view.ActiveEditor IsNot Nothing Then
                        ' Check whether the currently focused editor and the focused
                        ' cell correspond to the same data row. If the editing value
                        ' was modified by the in-place editor, save changes to
                        ' the data source and quit the in-place editing mode.
                        ' Otherwise, cancel editing.
                        If hit_info.RowHandle <> grid_view.FocusedRowHandle OrElse hit_info.Column Is Nothing OrElse Not hit_info.Column.VisibleIndex = grid_view.FocusedColumn.VisibleIndex Then
                            If grid_view.ValidateEditor() Then
                                grid_view.PostEditor()
                                grid_view.UpdateCurrentRow()
                            End If
                            grid_view.HideEditor()
                            grid_view.CancelUpdateCurrentRow()
                        End If
                    Else
                        ' An editor opens only for a click on the cell that is already focused,
                        ' and only when its field exists in baseline_table.
                        If hit_info.HitTest = BandedGridHitTest.RowCell AndAlso
                           copert_grid.baseline_table.Columns.Contains(grid_view.FocusedColumn.FieldName) AndAlso
                           hit_info.RowHandle.Equals(grid_view.FocusedRowHandle) AndAlso
                           hit_info.Column Is grid_view.FocusedColumn Then

                            ' The following code displays in-place editors immediately if the FocusedColumn and mouse pointer are located in the same cell.
                            ' The first mouse click focuses the cell and the second activates the editor.
                            If grid_view.FocusedColumn.ColumnEdit IsNot Nothing AndAlso TypeOf grid_view.FocusedColumn.ColumnEdit Is RepositoryItemGridLookUpEdit Then
                                ' The popup is opened at once, so a single click on a focused
                                ' lookup cell shows its list.
                                grid_view.ShowEditor()

                                If grid_view.ActiveEditor IsNot Nothing Then
                                    TryCast(Me.grid_view.ActiveEditor, GridLookUpEdit).ShowPopup()
                                    CType(e, DXMouseEventArgs).Handled = True
                                End If

                            ElseIf grid_view.FocusedColumn.ColumnEdit IsNot Nothing AndAlso TypeOf grid_view.FocusedColumn.ColumnEdit Is RepositoryItemCheckEdit Then
                                'if we have a check editor (for the requested column) then 
                                'change the value of the cell when user click in it.
                                Dim new_val As Boolean = Not CBool(grid_view.GetRowCellValue(hit_info.RowHandle, hit_info.Column))
                                grid_view.SetRowCellValue(hit_info.RowHandle, hit_info.Column, new_val)
                                CType(e, DXMouseEventArgs).Handled = True
                                ' Returning here skips the header-selection phase for this click.
                                Return

                            End If
                        End If
                    End If

                End If

            Catch ex As Exception
                ' Any failure while editing hides the editor and drops uncommitted row changes.
                grid_view.HideEditor()
                grid_view.CancelUpdateCurrentRow()
            End Try

            'start selection here (ON MOUSE DOWN), instead onmouse move !
            If hit_info.HitTest = BandedGridHitTest.BandButton Or hit_info.HitTest = BandedGridHitTest.ColumnButton Then
                grid_view.FocusedRowHandle = 0
                grid_view.FocusedColumn = grid_view.VisibleColumns(0)
                grid_view.SelectAll()

            ElseIf hit_info.HitTest = BandedGridHitTest.Column Then
                ' A column header press selects every row of that column and makes it the drag
                ' anchor.
                grid_view.ClearSelection()
                grid_view.FocusedRowHandle = 0
                grid_view.FocusedColumn = hit_info.Column

                grid_view.SelectCells(0, hit_info.Column, grid_view.RowCount - 1, hit_info.Column)

                start_col_visible_index = hit_info.Column.VisibleIndex
                last_col_visible_index = start_col_visible_index

            ElseIf hit_info.HitTest = BandedGridHitTest.Band Then
                grid_view.ClearSelection()
                grid_view.FocusedRowHandle = 0
                grid_view.FocusedColumn = hit_info.Column


                ' The band's column range comes from the lowest and highest VisibleIndex among
                ' visible columns it owns. For example, a band owning columns 4, 5 and 6 selects
                ' columns 4 to 6 with anchor 4.
                Dim leftmost As BandedGridColumn = Nothing
                Dim rightmost As BandedGridColumn = Nothing

                For Each col As BandedGridColumn In grid_view.VisibleColumns
                    If col.OwnerBand Is hit_info.Band Then
                        If leftmost Is Nothing OrElse col.VisibleIndex < leftmost.VisibleIndex Then
                            leftmost = col
                        End If
                        If rightmost Is Nothing OrElse col.VisibleIndex > rightmost.VisibleIndex Then
                            rightmost = col
                        End If
                    End If
                Next
                grid_view.SelectCells(0, leftmost, grid_view.RowCount - 1, rightmost)

                ' A drag that starts on a band header is anchored at the band's leftmost visible column.
                start_col_visible_index = If(leftmost Is Nothing, -1, leftmost.VisibleIndex)
                last_col_visible_index = start_col_visible_index

            ElseIf (Not My.Computer.Keyboard.CtrlKeyDown AndAlso hit_info.HitTest = BandedGridHitTest.RowCell) Or hit_info.HitTest = BandedGridHitTest.EmptyRow Then
                'This is in the case of an ongoing selection
                'selection with mouse (when it is single click)
                'and a click outside the grid occured

                If grid_view.GetSelectedCells.Length > 1 Then
                    grid_view.ClearSelection()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' While a header drag is active, reaching a different column header reselects full columns
    ''' from the anchor to that column. For example, with anchor 2, moving to header 5 selects
    ''' columns 2 to 5, and moving back to header 0 selects columns 0 to 2.
    ''' </summary>
    Friend Sub grid_view_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim hit_info As GridHitInfo = grid_view.CalcHitInfo(New Point(e.X, e.Y))

        If start_col_visible_index > -1 Then
            If hit_info.HitTest = GridHitTest.Column Then
                If Not last_col_visible_index = hit_info.Column.VisibleIndex Then
                    last_col_visible_index = hit_info.Column.VisibleIndex

                    Dim col As BandedGridColumn
                    ' BeginSelection and EndSelection group the unselect and reselect calls into
                    ' one selection update.
                    grid_view.BeginSelection()

                    For Each col In grid_view.VisibleColumns
                        grid_view.UnSelectCells(0, col, grid_view.RowCount - 1, col)
                    Next

                    ' SelectCells receives the lower column first, so the anchor ends up on
                    ' whichever side of the range the pointer is not.
                    If start_col_visible_index > hit_info.Column.VisibleIndex Then
                        grid_view.SelectCells(0, hit_info.Column, grid_view.RowCount - 1, grid_view.GetVisibleColumn(start_col_visible_index))
                    Else
                        grid_view.SelectCells(0, grid_view.GetVisibleColumn(start_col_visible_index), grid_view.RowCount - 1, hit_info.Column)
                    End If

                    grid_view.EndSelection()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every button release ends a header drag. The hit test uses the current cursor position,
    ''' converted to grid client coordinates.
    ''' </summary>
    Friend Sub grid_view_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim pos As Point = grid_control.PointToClient(Control.MousePosition)

        'init 
        start_col_visible_index = -1
        last_col_visible_index = start_col_visible_index

        ' A right click on a cell opens pop_grid at the click point. Its default and cancel
        ' buttons are shown only when project_table is set.
        If e.Button = MouseButtons.Right And grid_view.CalcHitInfo(pos).HitTest = BandedGridHitTest.RowCell Then
            'load the corresponding menu into the datagrid's popup menu
            If copert_grid.project_table Is Nothing Then
                copert_grid.pop_grid_btn_default.Visibility = BarItemVisibility.Never
                copert_grid.pop_grid_btn_cancel.Visibility = BarItemVisibility.Never
            Else
                copert_grid.pop_grid_btn_default.Visibility = BarItemVisibility.Always
                copert_grid.pop_grid_btn_cancel.Visibility = BarItemVisibility.Always
            End If

            copert_grid.pop_grid.ShowPopup(grid_control.PointToScreen(e.Location))
        End If
    End Sub
End Class
''----------------------------------------------------------------------------------------
Class handler_keyboard
    ''' <summary>
    ''' Maps keyboard shortcuts to clipboard, delete and undo/redo actions on the owning
    ''' copert_grid.
    ''' </summary>
    Private copert_grid As copert_grid
    Private grid_control As GridControl
    Private grid_view As BandedGridView
    '----------------------------------------------------------------------------------------
    Public Sub New(ByRef copertgrid As copert_grid)
        Me.copert_grid = copertgrid
        Me.grid_control = copertgrid.grid_control
        Me.grid_view = copertgrid.grid_view
    End Sub
    ''----------------------------------------------------------------------------------------
    Friend Sub grid_control_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Control AndAlso e.KeyCode = Keys.V Then
            e.SuppressKeyPress = True
            e.Handled = True

            ' Before pasting, any open editor is closed and its pending edit discarded. Failures
            ' while closing it are ignored.
            If grid_view.IsEditing OrElse grid_view.ActiveEditor IsNot Nothing Then
                Try
                    grid_view.HideEditor()
                    grid_view.CancelUpdateCurrentRow()

                Catch ex As Exception
                    'do nothing already handled

                End Try
            End If

            Dim temp As grid_clipboard = New grid_clipboard(copert_grid)
            temp.paste()

        ElseIf e.Control AndAlso (e.KeyCode = Keys.C OrElse e.KeyCode = Keys.Insert) AndAlso Not grid_view.IsEditing AndAlso grid_view.ActiveEditor Is Nothing Then
            e.SuppressKeyPress = True
            e.Handled = True

            Dim temp As grid_clipboard = New grid_clipboard(copert_grid)
            temp.copy(e.KeyCode = Keys.Insert)

        ElseIf (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back) AndAlso Not grid_view.IsEditing AndAlso grid_view.ActiveEditor Is Nothing Then
            e.SuppressKeyPress = True
            e.Handled = True
            copert_grid.delete_values()

        ElseIf e.Control AndAlso e.KeyCode = Keys.Z Then
            e.SuppressKeyPress = True
            e.Handled = True
            copert_grid.undo()

        ElseIf e.Control AndAlso e.KeyCode = Keys.R Then
            e.SuppressKeyPress = True
            e.Handled = True
            copert_grid.redo()

        End If
    End Sub
    ''----------------------------------------------------------------------------------------
    Friend Sub grid_control_ProcessGridKey(ByVal sender As Object, ByVal e As KeyEventArgs)
        'if key is RETURN move focus one row down and prevent triggering bell sound
        Try
            ' Enter commits the open editor and, if posting succeeds, moves focus one row down.
            ' Without an open editor, or if posting fails, Enter is left to the grid.
            If e.KeyCode = Keys.Enter Then
                If grid_view.ActiveEditor IsNot Nothing Then
                    If grid_view.PostEditor() Then
                        grid_view.FocusedRowHandle += 1
                        e.Handled = True
                    End If
                End If
            End If

        Catch ex As Exception
            ' An exception while posting or moving focus marks the key as handled.
            e.Handled = True
        End Try
    End Sub

End Class
''----------------------------------------------------------------------------------------
Class handler_selection
    ''' <summary>
    ''' Turns Ctrl-assisted selections into one rectangular block of cells.
    ''' </summary>
    Private copert_grid As copert_grid
    Private grid_control As GridControl
    Private grid_view As BandedGridView

    ''' <summary>
    ''' prev_row and prev_col hold the focused cell from the previous SelectionChanged. They are
    ''' refreshed in Finally on every call, including early exits.
    ''' </summary>
    Private prev_row As Integer
    Private prev_col As Integer

    Private counter As Integer
    '----------------------------------------------------------------------------------------
    Public Sub New(ByRef copertgrid As copert_grid)
        Me.copert_grid = copertgrid
        Me.grid_control = copertgrid.grid_control
        Me.grid_view = copertgrid.grid_view

        counter = 0
    End Sub
    '----------------------------------------------------------------------------------------
    Friend Sub grid_view_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        Try
            If copert_grid.is_history_updating = True Then Exit Sub
            If Not My.Computer.Keyboard.CtrlKeyDown Then Exit Sub

            ' is_busy is raised only after both early-exit checks pass. Finally lowers it unless
            ' the grid is loading.
            MAIN_FORM.is_busy = True

            Dim prev_focused_row_pos As Integer = grid_view.FocusedRowHandle
            Dim prev_focused_col As Integer = grid_view.FocusedColumn.VisibleIndex
            Dim list_selected_cells() As DevExpress.XtraGrid.Views.Base.GridCell = grid_view.GetSelectedCells

            If list_selected_cells.Length > 1 Then

                'find smallest and biggest values of cells
                'these values will constucts the new selected region
                Dim smallest_row_pos As Integer = Integer.MaxValue
                ' Bounding box of the selected cells: for example, cells at (row 2, col 1) and
                ' (row 5, col 3) give rows 2 to 5 and columns 1 to 3.
                Dim biggest_row_pos As Integer = -1
                Dim smallest_col_pos As Integer = Integer.MaxValue
                Dim biggest_col_pos As Integer = -1

                For Each cell As GridCell In list_selected_cells
                    If cell.RowHandle < smallest_row_pos Then smallest_row_pos = cell.RowHandle
                    If cell.RowHandle > biggest_row_pos Then biggest_row_pos = cell.RowHandle

                    If cell.Column.VisibleIndex < smallest_col_pos Then smallest_col_pos = cell.Column.VisibleIndex
                    If cell.Column.VisibleIndex > biggest_col_pos Then biggest_col_pos = cell.Column.VisibleIndex
                Next

                'do not handle select all cells
                If smallest_row_pos = 0 AndAlso
                   smallest_col_pos = 0 AndAlso
                   biggest_row_pos = grid_view.RowCount - 1 AndAlso
                   biggest_col_pos = grid_view.VisibleColumns.Count - 1 Then Exit Sub

                ' If focus moved above the previous row while the box reaches below it, the bottom
                ' edge is capped at the previous row. For example, prev_row 6, focus 3 and box
                ' rows 3 to 8 give rows 3 to 6.
                If prev_focused_row_pos < prev_row And biggest_row_pos > prev_row Then
                    'left selection
                    biggest_row_pos = prev_row
                End If

                ' The mirror case: focus moved below the previous row, so the top edge is raised
                ' to it.
                If prev_focused_row_pos > prev_row And smallest_row_pos < prev_row Then
                    'right selection
                    smallest_row_pos = prev_row
                End If


                ' The same capping is applied to columns, using the previous focused column.
                If prev_focused_col < prev_col And biggest_col_pos > prev_col Then
                    'right selection
                    biggest_col_pos = prev_col
                End If

                If prev_focused_col > prev_col And smallest_col_pos < prev_col Then
                    'left selection
                    smallest_col_pos = prev_col
                End If


                'CORRECT SELECTION SO CAN SUPPORT SELECTION FROM ROW 10 COL 30 to RO 30 COL 1

                If prev_focused_row_pos > smallest_row_pos And prev_focused_row_pos < biggest_row_pos Then
                    smallest_row_pos = prev_focused_row_pos
                End If

                If prev_focused_col > smallest_col_pos And prev_focused_col < biggest_col_pos Then
                    smallest_col_pos = prev_focused_col
                End If

                ' The grid's selection is cleared and the computed rectangle selected between
                ' BeginSelection and EndSelection, so the change is applied as one selection
                ' update.
                grid_view.BeginSelection()
                'unselect everything
                grid_view.ClearSelection()

                'select from smallest cell to biggest
                grid_view.SelectCells(smallest_row_pos, grid_view.GetVisibleColumn(smallest_col_pos), biggest_row_pos, grid_view.GetVisibleColumn(biggest_col_pos))
                grid_view.EndSelection()
            End If

        Catch ex As Exception
            'does nothing
            'exceptional situation when toggle off all columns and then toggle all on
        Finally
            ' prev_col falls back to 0 when no column is focused.
            prev_row = grid_view.FocusedRowHandle

            If grid_view.FocusedColumn IsNot Nothing Then
                prev_col = grid_view.FocusedColumn.VisibleIndex
            Else : prev_col = 0
            End If

            If Not copert_grid.is_loading Then
                MAIN_FORM.is_busy = False
            End If
        End Try
    End Sub

End Class
''-------------------------------------------------------------------------------------------
Class toggle_handlers
    ''' <summary>
    ''' Holds references to the grid, its control and its view, and has no members that use them.
    ''' </summary>
    Private copert_grid As copert_grid
    Private grid_control As GridControl
    Private grid_view As BandedGridView


End Class
