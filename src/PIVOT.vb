' Converts pivot-grid drill-down data into a DataTable and moves keyboard focus between pivot
' cells. drill_to_datatable builds columns from the source's typed-list properties and then copies
' each row's values by column name. pivot_control_movenext_cell steps the focused cell down or
' right, wrapping at the grid's edge, and logs and reports any failure.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPivotGrid

Friend NotInheritable Class PIVOT

    Friend Shared Function drill_to_datatable(ByVal source As PivotDrillDownDataSource) As DataTable
        Dim table As DataTable = New DataTable()
        Dim properties = CType(source, System.ComponentModel.ITypedList)
        ' If the cast yields Nothing, an empty table without columns is returned.
        If properties Is Nothing Then Return table

        For Each item As System.ComponentModel.PropertyDescriptor In properties.GetItemProperties(Nothing)
            table.Columns.Add(item.Name, item.PropertyType)
        Next

        ' Each row's values are read in the same order as the columns were added, so the array
        ' matches the table schema. A source with no rows gives a table that has columns but no
        ' rows.
        For i = 0 To source.RowCount - 1
            Dim values = New List(Of Object)
            For Each column As DataColumn In table.Columns
                values.Add(source.GetValue(i, column.ColumnName))
            Next
            table.Rows.Add(values.ToArray)
        Next
        Return table
    End Function

    Friend Shared Sub pivot_control_movenext_cell(ByRef pivot_control As PivotGridControl, down As Boolean)
        Try
            ' Going down from the last row wraps to the top of the next column. With 3 rows, focus
            ' at column 2, row 2 moves to column 3, row 0.
            If down Then
                If pivot_control.Cells.RowCount = pivot_control.Cells.FocusedCell.Y + 1 Then
                    pivot_control.Cells.FocusedCell = New Point(pivot_control.Cells.FocusedCell.X + 1, 0)
                Else
                    pivot_control.Cells.FocusedCell = New Point(pivot_control.Cells.FocusedCell.X, pivot_control.Cells.FocusedCell.Y + 1)
                End If
            Else
                ' Going right from the last column wraps to the first column of the next row.
                If pivot_control.Cells.ColumnCount = pivot_control.Cells.FocusedCell.X + 1 Then
                    pivot_control.Cells.FocusedCell = New Point(0, pivot_control.Cells.FocusedCell.Y + 1)
                Else
                    pivot_control.Cells.FocusedCell = New Point(pivot_control.Cells.FocusedCell.X + 1, pivot_control.Cells.FocusedCell.Y)
                End If
            End If
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Pivot move cell")
            Call XtraMessageBox.Show("Cannot move to next cell." + vbNewLine +
                                        ex.Message, VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
