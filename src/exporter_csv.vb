' Writes a DataTable as comma-separated UTF-8 text, with a header row of column captions followed
' by one line per data row. It can also export the pivot grid through DevExpress CSV export to
' file_path_used.
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPrinting


Public Class exporter_csv
    Inherits exporter_base

    Public Sub New(ByRef data_table As DataTable, ByVal file_path_used As String)
        MyBase.New(data_table, file_path_used)
    End Sub

    Public Overrides Sub to_pivot_table()

    End Sub

    Protected Overrides Sub to_data_table()
        Dim strtowrite As System.IO.StreamWriter = Nothing

        'This string separate items
        Dim delimeter As String = ","
        Dim row, column As Integer
        ' The file is opened in overwrite mode, so an existing file is replaced, not extended.
        strtowrite = New System.IO.StreamWriter(file_path_used, False, System.Text.Encoding.UTF8)
        ' All writing sits inside Try, so the Finally closes the file even if a write throws.
        Try

        'Write data
        For column = 0 To data_table.Columns.Count - 1

            ' A numeric caption is written bare. Any other caption is quoted with embedded quotes
            ' doubled, so a"b becomes "a""b".
            If IsNumeric(data_table.Columns(column).Caption) Then
                strtowrite.Write(data_table.Columns(column).Caption + delimeter)
            Else
                strtowrite.Write(Chr(34) & data_table.Columns(column).Caption.Replace(Chr(34), Chr(34) + Chr(34)) & Chr(34) + delimeter)
            End If
        Next

        strtowrite.WriteLine()

        For row = 0 To data_table.Rows.Count - 1
            For column = 0 To data_table.Columns.Count - 1
                ' Double.MinValue is a sentinel written as the quoted text #N/I!. This test must
                ' come before IsNumeric, which would otherwise print the number itself.
                If data_table.Rows(row).Item(column).Equals(Double.MinValue) Then
                    strtowrite.Write(Chr(34) + "#N/I!" + Chr(34) + delimeter)
                ElseIf IsNumeric(data_table.Rows(row).Item(column)) Then
                    ' Invariant culture keeps a period as the decimal mark, so 1234.5 never
                    ' becomes 1234,5, which would split into two fields.
                    strtowrite.Write(Convert.ToString(data_table.Rows(row).Item(column), System.Globalization.CultureInfo.InvariantCulture) & delimeter)
                ElseIf data_table.Rows(row).Item(column) Is DBNull.Value Then
                    ' DBNull gives an empty field: just the delimiter.
                    strtowrite.Write(delimeter)
                Else
                    strtowrite.Write(Chr(34) & data_table.Rows(row).Item(column).ToString().Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34) + delimeter)
                End If
            Next
            strtowrite.WriteLine()
        Next

        Finally
        'Shut down the streamwriter
        strtowrite.Close()

        strtowrite.Dispose()
        strtowrite = Nothing
        End Try
    End Sub

    Protected Overrides Sub to_data_set()

    End Sub

    Public Overrides Sub to_pivot()

        ' Strings containing a comma are quoted. TextExportMode.Value writes the underlying cell
        ' values rather than their display text.
        Dim csvOpt As New CsvExportOptions
        csvOpt.QuoteStringsWithSeparators = True
        csvOpt.Separator = ","

        csvOpt.TextExportMode = TextExportMode.Value
        pivot_control.ExportToCsv(file_path_used, csvOpt)
    End Sub

End Class
