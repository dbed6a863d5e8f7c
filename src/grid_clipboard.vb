Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraEditors
Imports System.ComponentModel
''' <summary>
''' Clipboard copy and paste for the banded grid of one copert_grid, working on the cached control
''' and view.
''' </summary>
Class grid_clipboard
    Dim copert_grid As copert_grid
    Dim grid_control As DevExpress.XtraGrid.GridControl
    Dim grid_view As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
    ''' <summary>
    ''' Caches the grid control and banded view of the given copert_grid so that copy and paste can
    ''' use them directly.
    ''' </summary>
    Sub New(ByRef copertgrid As copert_grid)
        Me.copert_grid = copertgrid
        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view
    End Sub
    ''' <summary>
    ''' Builds tab-separated text from the selected cells and puts it on the clipboard. Rows are
    ''' joined by newlines, with no newline after the last row. When with_headers is True, a line of
    ''' quoted captions comes first. is_busy is set for the whole run and cleared in Finally, so the
    ''' early Exit Sub also clears it.
    ''' </summary>
    Friend Sub copy(ByVal with_headers As Boolean)

        Try
            MAIN_FORM.is_busy = True

            Dim rows() As Integer
            If grid_view.SelectedRowsCount = 0 Then Exit Sub
            rows = grid_view.GetSelectedRows
            Dim j As Integer
            ' Walks backwards so that removing index j does not shift entries not yet visited;
            ' negative handles have no data row and are dropped. Example: {-1, 0, 3} becomes {0,
            ' 3}.
            For j = rows.Length - 1 To 0 Step -1
                If rows(j) < 0 Then
                    rows = FUNCS.array_remove_at(rows, j)
                End If
            Next
            Dim value As String
            ' One output line per remaining row, filled by the counter j in the same order as
            ' rows.
            Dim values(rows.Length - 1) As String
            Dim band_column As BandedGridColumn
            Dim columns(-1) As BandedGridColumn
            Dim lineseparator = vbNewLine
            Dim coloumnseparator As String = vbTab
            Dim header As String = ""
            ' The column set is taken only from the cells selected in the first row. Every row
            ' then uses the same columns, so the output is always rectangular.
            For Each band_column In grid_view.VisibleColumns
                If grid_view.IsCellSelected(rows(0), band_column) Then
                    If with_headers Then
                        ' Each caption is quoted and followed by a tab. The Trim on the next line
                        ' removes the final tab before the newline is added.
                        header += """" + band_column.Caption + """" + coloumnseparator
                    End If
                    FUNCS.array_insert(Of BandedGridColumn)(columns, band_column)
                End If
            Next
            If with_headers Then header = header.Trim + vbNewLine
            Dim rw As DataRow
            j = 0
            For Each row In rows
                rw = grid_view.GetDataRow(row)
                For Each band_column In columns

                    ' Bound cells are read from the DataRow. Null gives empty_cell_text. Numeric
                    ' ID columns give their quoted display text, and other numeric columns give
                    ' the raw value. Non-numeric values are quoted.
                    If band_column.UnboundType = DevExpress.Data.UnboundColumnType.Bound Then
                        If rw(band_column.FieldName) Is DBNull.Value Then
                            value = copert_grid.empty_cell_text
                        Else
                            If DATA_TABLES.is_numeric(copert_grid.baseline_table.Columns(band_column.FieldName)) Then
                                Dim COL As New COLUMN(copert_grid.baseline_table.Columns(band_column.FieldName), False)
                                If COL.IS_ID Then
                                    value = """" + grid_view.GetRowCellDisplayText(row, band_column.FieldName) + """"
                                Else
                                    value = rw(band_column.FieldName)
                                End If

                            Else
                                value = """" & rw(band_column.FieldName) & """"
                            End If
                        End If
                    Else
                        ' Unbound cells are read through the view. Null gives an empty string
                        ' here, not empty_cell_text. String columns give quoted display text,
                        ' Decimal columns give the raw value, and all others give display text.
                        Dim o As Object = grid_view.GetRowCellValue(row, band_column)
                        If o Is DBNull.Value Then
                            value = ""
                        Else
                            If band_column.UnboundType = DevExpress.Data.UnboundColumnType.String Then
                                value = """" & grid_view.GetRowCellDisplayText(row, band_column) & """"
                            ElseIf band_column.UnboundType = DevExpress.Data.UnboundColumnType.Decimal Then
                                value = grid_view.GetRowCellValue(row, band_column)
                            Else
                                value = grid_view.GetRowCellDisplayText(row, band_column.FieldName)
                            End If
                        End If
                    End If
                    ' Adds a tab after every column except the last, so columns A, B, C produce
                    ' "a<tab>b<tab>c" with no trailing tab.
                    If band_column IsNot columns(columns.Count - 1) Then value &= coloumnseparator
                    values(j) &= value
                Next
                j += 1
            Next


            ' The header is empty when with_headers is False, so the result is then just the
            ' joined lines.
            Dim result As String = (header & String.Join(lineseparator, values))
            Clipboard.SetText(result)

        Catch q As Exception
            ERROR_LOGGER.LOG(q, "Copy general error")
            XtraMessageBox.Show("There was an error while copying data", "Copy error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            MAIN_FORM.is_busy = False
        End Try
    End Sub
    ''' <summary>
    ''' Pastes clipboard text into the grid as a block. It splits the text into lines, then splits
    ''' each line on tabs. It writes into bound columns starting at the focused row and column, all
    ''' inside one history block. Any validation or update failure jumps to myexit. Cells already
    ''' written before that point keep their new values.
    ''' </summary>
    Friend Sub paste()


        Dim dt As IDataObject = Clipboard.GetDataObject()
        Dim txt As String
        Dim r As Integer
        Dim rows(), values() As String
        Dim newline = vbNewLine.ToCharArray
        Dim coloumnseparator As String = vbTab
        Dim delim = coloumnseparator.ToCharArray
        Dim startrow As Integer
        Dim maxc As Integer
        ' The focused column and row are captured first. They anchor the paste and are restored at
        ' myexit.
        Dim Col As BandedGridColumn = grid_view.FocusedColumn
        startrow = grid_view.FocusedRowHandle

        ' BeginHistory is outside Try and EndHistory(True) is in Finally, so every exit from Try,
        ' including a GoTo myexit, closes the history block.
        copert_grid.BeginHistory()
        Try

            values = Nothing
            If grid_view.SelectedRowsCount = 0 Then GoTo myexit

            ' Attached only while the paste runs; Finally removes it on every path.
            AddHandler CType(copert_grid.BindingContext.Item(grid_control.DataSource), CurrencyManager).ListChanged, AddressOf ListChangedEventHandler

            If (Not (dt) Is Nothing) Then

                If dt.GetDataPresent(DataFormats.Text) Then
                    txt = dt.GetData(DataFormats.Text)
                    ' Text from other programs under X11 ends its lines with LF alone.
                    rows = txt.Split({New String(newline), vbLf}, System.StringSplitOptions.None)
                    ' Drops the empty element left by a trailing newline. For example, "a<tab>b"
                    ' followed by a newline splits into {"a<tab>b", ""} and becomes {"a<tab>b"}.
                    ' Text copied by copy, which has no trailing newline, yields the same row
                    ' count.
                    If String.IsNullOrEmpty(rows(rows.Length - 1)) Then
                        rows = FUNCS.array_remove_at(rows, rows.Length - 1)
                    End If

                    Dim Column As BandedGridColumn
                    For r = 0 To rows.Length - 1

                        txt = rows(r)
                        values = txt.Split(delim)
                        ' Checks only for the first line: every target column from the focused one
                        ' rightward must be editable. If any is read-only, the paste stops before
                        ' anything is written. Positions past the last visible column return
                        ' Nothing and are skipped.
                        If r = 0 Then
                            For maxc = 0 To values.Length - 1
                                Column = grid_view.GetVisibleColumn(Col.VisibleIndex + maxc)
                                If Not Column Is Nothing Then
                                    If Column.ReadOnly Or Not Column.OptionsColumn.AllowEdit Then

                                        grid_view.SetColumnError(Column, "You cannot paste data in read-only columns")
                                        GoTo myexit
                                    End If
                                End If
                            Next
                        End If
                        Dim row As DataRow
                        ' Lines that reach past the last row find no data row and are skipped, so
                        ' surplus clipboard lines are dropped.
                        row = grid_view.GetDataRow(startrow + r)
                        If Not row Is Nothing Then
                            For maxc = 0 To values.Length - 1
                                Column = grid_view.GetVisibleColumn(Col.VisibleIndex + maxc)

                                If Not Column Is Nothing Then

                                    Dim BasCol As DataColumn = copert_grid.baseline_table.Columns(Column.FieldName)
                                    If Type.GetTypeCode(BasCol.DataType) <> TypeCode.Boolean Then
                                        ' Boolean columns are excluded because True converts to -1
                                        ' in Visual Basic and would match this check. Other cells
                                        ' that already hold -1 are left unchanged; text that is no
                                        ' number cannot be -1.
                                        If row(Column.FieldName) IsNot DBNull.Value AndAlso IsNumeric(row(Column.FieldName)) AndAlso row(Column.FieldName) = -1 Then Continue For ' do not paste if the current value is -1
                                    End If

                                    If Column.UnboundType = DevExpress.Data.UnboundColumnType.Bound Then

                                        Dim val As Object
                                        ' Removes the quotes and spaces that copy puts around
                                        ' text, so that "\"Diesel\"" is written as Diesel.
                                        val = values(maxc).Trim({""""c, " "c})
                                        ' validate_cell returns either the value to store or an
                                        ' Exception. An Exception focuses the failing row, shows
                                        ' its message on the column, and stops the paste.
                                        val = copert_grid.validate_cell(row, val, Column.FieldName)
                                        If TypeOf val Is Exception Then
                                            grid_view.FocusedRowHandle = startrow + r
                                            grid_view.SetColumnError(Column, CType(val, Exception).Message)
                                            GoTo myexit
                                        End If
                                        Dim old_data As Object
                                        ' For a row that was Unchanged before this write, old_data
                                        ' stays Nothing as a marker that RejectChanges can restore
                                        ' the whole row.
                                        If row.RowState <> DataRowState.Unchanged Then
                                            old_data = row(Column.FieldName)
                                        Else
                                            old_data = Nothing
                                        End If

                                        row(Column.FieldName) = val

                                        ' If the view refuses the row update, the row and its
                                        ' linked project row are restored, either by rejecting all
                                        ' changes or by putting back the previous cell value, and
                                        ' the paste stops.
                                        If Not grid_view.UpdateCurrentRow Then
                                            Dim prow = copert_grid.get_project_row(row)
                                            If old_data Is Nothing Then
                                                row.RejectChanges()
                                                If prow IsNot Nothing Then prow.RejectChanges()
                                            Else
                                                row(Column.FieldName) = old_data
                                                If prow IsNot Nothing Then prow(Column.FieldName) = old_data
                                            End If
                                            GoTo myexit
                                        End If
                                    ElseIf Column.UnboundType <> DevExpress.Data.UnboundColumnType.Bound Then
                                        ' Only bound columns accept pasted values; an unbound
                                        ' target stops the paste with a column error.
                                        grid_view.FocusedRowHandle = startrow + r
                                        grid_view.SetColumnError(Column, "Cannot paste on unbound column.")
                                        GoTo myexit
                                    End If
                                End If
                            Next
                        End If
                    Next

                    ' Selects the pasted block one column at a time, from startrow down by the
                    ' number of lines. The width comes from values, which at this point holds the
                    ' cells of the last line.
                    grid_view.EndDataUpdate()
                    grid_view.BeginSelection()
                    For maxc = 0 To values.Length - 1
                        Column = grid_view.GetVisibleColumn(Col.VisibleIndex + maxc)
                        grid_view.SelectCells(startrow, Column, startrow + rows.Length - 1, Column)
                    Next
                    grid_view.EndSelection()

                    grid_view.BeginDataUpdate()
                Else
                    ' Reached when the clipboard has data but none of it is in text format.
                    XtraMessageBox.Show("The data you are trying to paste are not valid", "Invalid data", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                XtraMessageBox.Show("Clipboard is empty", "Empty clipboard", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If


        Catch q As Exception

            ERROR_LOGGER.LOG(q, "Paste general error")
            XtraMessageBox.Show("There was an error while pasting data", "Paste error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            RemoveHandler CType(copert_grid.BindingContext.Item(grid_control.DataSource), CurrencyManager).ListChanged, AddressOf ListChangedEventHandler
            copert_grid.EndHistory(True)

        End Try
myexit:
        ' Focus always returns to the anchor cell, even after an error moved it to the failing
        ' row.
        grid_view.FocusedRowHandle = startrow
        grid_view.FocusedColumn = grid_view.GetVisibleColumn(Col.VisibleIndex)
    End Sub
    ''' <summary>
    ''' For each item change that names a property, the list index is converted to a row handle. The
    ''' handler then reads that cell's current value and writes it back through SetRowCellValue, so
    ''' each pasted value also passes through the view.
    ''' </summary>
    Private Sub ListChangedEventHandler(sender As Object, e As ListChangedEventArgs)

        Dim p_descr = e.PropertyDescriptor
        If Not p_descr Is Nothing AndAlso e.ListChangedType = ListChangedType.ItemChanged Then
            Dim i As Integer
            Dim o As Object
            i = grid_view.GetRowHandle(e.NewIndex)
            o = grid_view.GetRowCellValue(i, p_descr.DisplayName.ToString)
            grid_view.SetRowCellValue(i, p_descr.DisplayName.ToString, o)
        End If
    End Sub
End Class
