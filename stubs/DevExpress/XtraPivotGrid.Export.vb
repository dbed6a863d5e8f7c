' Stand-in for the UI library's pivot grid exports (PivotGridControl.ExportToXlsx / ExportToXls / ExportToCsv):
' the pivot as shown (filter lines, column headers, row values, cell values as numbers) written with EPPlus,
' NPOI or as plain text.

Namespace DevExpress.XtraPivotGrid
    Partial Public Class PivotGridControl
        ''' <summary>The pivot as a table: one line per filtered filter field, the column header lines, the rows.</summary>
        Private Function ExportTable() As List(Of Object())
            Dim t As New List(Of Object())
            For Each f In GetFieldsByArea(PivotArea.FilterArea).Where(Function(x) x.FilterValues.Included IsNot Nothing)
                t.Add({f.HeaderDisplayText, String.Join(", ", f.FilterValues.ValuesIncluded.Select(Function(v) FieldText(f, v, PivotGridValueType.Value)))})
            Next
            Dim colTexts = DataCols.Select(Function(d) ItemTexts(d.Col, colF, colF.Count)).ToList()
            For level = 0 To colF.Count - 1
                Dim l = level
                t.Add(New Object(HeadCols - 1) {}.Concat(colTexts.Select(Function(c) c(l))).ToArray())
            Next
            t.Add(Enumerable.Range(0, HeadCols).Select(Function(i) CObj(If(i < rowF.Count, rowF(i).HeaderDisplayText, ""))).Concat(DataCols.Select(Function(d) d.Field.HeaderDisplayText)).ToArray())
            For row = 0 To RowItems.Count - 1
                Dim r = row
                t.Add(heads(r).Cast(Of Object).Concat(Enumerable.Range(0, DataCols.Count).Select(Function(c) vals(r, c))).ToArray())
            Next
            Return t
        End Function

        Private Function ColumnFormat(c As Integer) As String
            Return If(c >= HeadCols, DataCols(c - HeadCols).Field.CellFormat.FormatString, "")
        End Function

        Private Shared Function IsNumber(v As Object) As Boolean
            Return v IsNot Nothing AndAlso Not TypeOf v Is String AndAlso TypeOf v Is IConvertible
        End Function

        ''' <summary>
        ''' Only SheetName and ShowGridLines are read from the options in this stub; the library's
        ''' XLSX export also applies its other settings, such as TextExportMode.
        ''' </summary>
        Public Sub ExportToXlsx(filePath As String, options As DevExpress.XtraPrinting.XlsxExportOptions)
            IO.File.Delete(filePath)
            Using p As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(filePath))
                Dim ws = p.Workbook.Worksheets.Add(If(options.SheetName <> "", options.SheetName, "Sheet1"))
                Dim t = ExportTable()
                For r = 0 To t.Count - 1
                    For c = 0 To t(r).Length - 1
                        If t(r)(c) Is Nothing Then Continue For
                        ws.Cells(r + 1, c + 1).Value = If(IsNumber(t(r)(c)), CObj(Convert.ToDouble(t(r)(c))), t(r)(c))
                        If IsNumber(t(r)(c)) AndAlso ColumnFormat(c) <> "" Then ws.Cells(r + 1, c + 1).Style.Numberformat.Format = ColumnFormat(c)
                    Next
                Next
                ws.View.ShowGridLines = options.ShowGridLines
                p.Save()
            End Using
        End Sub

        ''' <summary>
        ''' As with XLSX, only SheetName and ShowGridLines take effect here, while the library's XLS
        ''' export also uses its other XlsExportOptions settings.
        ''' </summary>
        Public Sub ExportToXls(filePath As String, options As DevExpress.XtraPrinting.XlsExportOptions)
            Dim book As New NPOI.HSSF.UserModel.HSSFWorkbook()
            Dim ws = book.CreateSheet(If(options.SheetName <> "", options.SheetName, "Sheet1"))
            Dim styles As New Dictionary(Of String, NPOI.SS.UserModel.ICellStyle)
            Dim t = ExportTable()
            For r = 0 To t.Count - 1
                Dim row = ws.CreateRow(r)
                For c = 0 To t(r).Length - 1
                    Dim v = t(r)(c)
                    If v Is Nothing Then Continue For
                    Dim cell = row.CreateCell(c)
                    If Not IsNumber(v) Then cell.SetCellValue(v.ToString()) : Continue For
                    cell.SetCellValue(Convert.ToDouble(v))
                    Dim fmt = ColumnFormat(c)
                    If fmt = "" Then Continue For
                    If Not styles.ContainsKey(fmt) Then
                        styles(fmt) = book.CreateCellStyle()
                        styles(fmt).DataFormat = book.CreateDataFormat().GetFormat(fmt)
                    End If
                    cell.CellStyle = styles(fmt)
                Next
            Next
            ws.DisplayGridlines = options.ShowGridLines
            Using s As New IO.FileStream(filePath, IO.FileMode.Create)
                book.Write(s)
            End Using
        End Sub

        Public Sub ExportToCsv(filePath As String, options As DevExpress.XtraPrinting.CsvExportOptions)
            Dim sep = options.Separator
            Dim field = Function(v As Object) As String
                           If v Is Nothing Then Return ""
                           If IsNumber(v) Then Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
                           Dim s = v.ToString()
                           If options.QuoteStringsWithSeparators AndAlso (s.Contains(sep) OrElse s.Contains("""") OrElse s.Contains(vbLf)) Then s = """" & s.Replace("""", """""") & """"
                           Return s
                       End Function
            ' Always writes UTF-8 and ignores options.Encoding, which the library's CSV export
            ' honors.
            IO.File.WriteAllLines(filePath, ExportTable().Select(Function(r) String.Join(sep, r.Select(field))), System.Text.Encoding.UTF8)
        End Sub
    End Class
End Namespace
