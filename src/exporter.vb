' Writes an importer's data to an output file, either as an Excel workbook at the export path or
' as JSON built from a temporary workbook. ExporterAbstract holds the path and importer and
' provides AddUserVehicles, which opens the workbook named by GetRealExportPath, appends one row
' per distinct user vehicle to each matching "_TOTAL" sheet, and saves it. ExporterXLSX edits the
' export path directly and saves input by copying the importer's file. ExporterJSON edits a random
' temporary xlsx, converts it to JSON in ConstructExportFile, and deletes it in Dispose. For JSON,
' rows added by AddUserVehicles reach the output only if AddUserVehicles runs before
' ConstructExportFile.
Imports OfficeOpenXml
Imports OfficeOpenXml.Table
Imports Newtonsoft.Json

Public MustInherit Class ExporterAbstract

    Protected ReadOnly exportPath As String
    Protected ReadOnly importer As ImporterAbstract

    Public Sub New(exportPath As String, importer As ImporterAbstract)
        Me.exportPath = exportPath
        Me.importer = importer
    End Sub

    Public Sub AddUserVehicles()

        Dim xlFuncs As New XLSXFuncs
        Dim fiTemplate As New IO.FileInfo(GetRealExportPath)
        Using xpExcel As New ExcelPackage(fiTemplate)
            Dim workBook As ExcelWorkbook = xpExcel.Workbook

            For Each importSheetName In importer.GetUserCustomeSheets.Select(Function(x) x.ColumnName)

                ' The target sheet name drops every "NEW_" and "_EF" piece from the import sheet
                ' name and appends "_TOTAL", so "NEW_CO2_EF" splits to "CO2" and matches
                ' "CO2_TOTAL"; import sheets with no such sheet are skipped.
                Dim userSheet = workBook.Worksheets.FirstOrDefault(Function(x) x.Name.Equals(String.Join("", importSheetName.Split({"NEW_", "_EF"}, StringSplitOptions.RemoveEmptyEntries)) & "_TOTAL"))
                If userSheet Is Nothing Then Continue For

                Dim rowLast = userSheet.Dimension.Rows

                ' Inserts one empty row per distinct vehicle ID across all VehIDsUser groups, so
                ' the loop below fills exactly the inserted block.
                userSheet.InsertRow(rowLast + 1, importer.VehIDsUser.SelectMany(Function(x) x.Value).Distinct.Count)

                For Each vehID In importer.VehIDsUser.SelectMany(Function(x) x.Value).Distinct
                    rowLast += 1

                    ' Row parity picks the named style: odd row numbers get "Odd", even ones
                    ' "Even", which requires both named styles to exist in the workbook.
                    userSheet.Cells(rowLast, 1, rowLast, userSheet.Dimension.Columns).StyleName = If(rowLast Mod 2 > 0, "Odd", "Even")
                    userSheet.Cells(rowLast, 1, rowLast, userSheet.Dimension.Columns).Style.Numberformat.Format = "#,##0.0"

                    'User data (Main, Sub...)
                    importer.GetVehLabels(vehID).Select(Function(x, i) New With {.ind = i, .val = x}).ToList.ForEach(
                        Sub(x)
                            ' The i-th label goes into column i+1, so labels fill the columns from
                            ' 1 upward.
                            userSheet.Cells(rowLast, x.ind + 1).Value = x.val
                        End Sub)
                    userSheet.Cells(rowLast, 5).Value = "Total"

                    'Active check mark
                    userSheet.Cells(rowLast, 6).Value = userSheet.Cells(2, 6).Value

                    'Values
                    For Each importYear In importer.Years

                        ' Stays Nothing until at least one component is written, so a year with no
                        ' usable data leaves its "_T" cell empty rather than writing 0.
                        Dim fuelTotal As Double? = Nothing

                        ' Each code is both the suffix of a year column header and the selector of
                        ' the share parameter below.
                        For Each importFuel In {"OP", "PK", "R", "H"}
                            Dim paramVal = importer.GetCellVal(importSheetName, importYear.ToString & "_" & importFuel, vehID)
                            ' Any missing parameter skips this code for the year, leaving its cell
                            ' blank and excluding it from the total.
                            If paramVal Is Nothing Then Continue For

                            Dim paramStock = importer.GetCellVal("STOCK", importYear.ToString, vehID)
                            If paramStock Is Nothing Then Continue For

                            Dim paramMeanActivity = importer.GetCellVal("MEAN_ACTIVITY", importYear.ToString, vehID)
                            If paramMeanActivity Is Nothing Then Continue For

                            Dim paramShare As Double? = Nothing
                            Select Case importFuel
                                Case "OP"
                                    paramShare = importer.GetCellVal("URBAN_OFF_PEAK_SHARE", importYear.ToString, vehID)
                                Case "PK"
                                    paramShare = importer.GetCellVal("URBAN_PEAK_SHARE", importYear.ToString, vehID)
                                Case "R"
                                    paramShare = importer.GetCellVal("RURAL_SHARE", importYear.ToString, vehID)
                                Case "H"
                                    paramShare = importer.GetCellVal("HIGHWAY_SHARE", importYear.ToString, vehID)
                            End Select
                            If paramShare Is Nothing Then Continue For

                            ' Searches header row columns 4 to 1003 for text like "2020_PK";
                            ' FirstOrDefault yields 0 when none matches, hence the check below.
                            Dim colIndex = Enumerable.Range(4, 1000).FirstOrDefault(Function(c) xlFuncs.IsCellStr(userSheet.Cells(1, c), importYear.ToString & "_" & importFuel))
                            If colIndex > 0 Then
                                ' For example, 0.5 × 100 stock × 10000 activity × 0.3 share gives
                                ' 150000.
                                userSheet.Cells(rowLast, colIndex).Value = paramVal * paramStock * paramMeanActivity * paramShare
                                If fuelTotal Is Nothing Then fuelTotal = 0
                                ' The total sums the values as read back from the cells just
                                ' written.
                                fuelTotal += Convert.ToDouble(userSheet.Cells(rowLast, colIndex).Value)
                            End If
                        Next

                        If fuelTotal IsNot Nothing Then
                            ' The year total goes into the column headed year plus "_T", e.g.
                            ' "2020_T", and only if such a header exists.
                            Dim colIndex = Enumerable.Range(4, 1000).FirstOrDefault(Function(c) xlFuncs.IsCellStr(userSheet.Cells(1, c), importYear.ToString & "_T"))
                            If colIndex > 0 Then userSheet.Cells(rowLast, colIndex).Value = fuelTotal
                        End If

                    Next

                Next

            Next

            ' Save writes back to the same file that was opened, so the workbook must already
            ' exist at GetRealExportPath.
            xpExcel.Save()
            workBook.Dispose()
        End Using
    End Sub

    Public MustOverride Function GetRealExportPath() As String
    Public MustOverride Sub ConstructExportFile()
    Public MustOverride Function SaveInput() As String

    Public MustOverride Sub Dispose()

End Class

Public Class ExporterJSON
    Inherits ExporterAbstract

    Private ReadOnly exportPathExcel As String

    Public Sub New(exportPath As String, importer As ImporterAbstract)
        MyBase.New(exportPath, importer)
        ' Each instance gets its own temporary workbook path, which Dispose deletes.
        Me.exportPathExcel = FILE_FOLD.get_rand_filename("xlsx")
    End Sub

    Public Overrides Sub Dispose()
        FILE_FOLD.file_delete(exportPathExcel)
    End Sub

    Public Overrides Function SaveInput() As String
        ' The importer's data is serialised directly, without going through the workbook.
        SaveJSONtoFile(importer.CopertData)
        Return exportPath
    End Function

    Public Overrides Function GetRealExportPath() As String
        Return exportPathExcel
    End Function

    Public Overrides Sub ConstructExportFile()

        Dim xlFuncs As New XLSXFuncs
        Dim fiTemplate As New IO.FileInfo(exportPathExcel)
        Dim xpTemplate As New ExcelPackage(fiTemplate)
        Dim workBook As ExcelWorkbook = xpTemplate.Workbook

        Dim copertData As CopertData = Nothing
        Try
            ' Sheets with at least one year header in row 1 become sheets, and each year-header
            ' column becomes a year named by its header text. Each row from 2 whose cell in that
            ' column passes IsCell and isn't "#N/I!" becomes an entry. Its KEY is the text of
            ' every column left of the first year column, e.g. columns 1–3 when the first year is
            ' in column 4, and its VAL is the cell text.
            copertData = New CopertData With {.SHEETS = workBook.Worksheets _
                                                                .Where(Function(s) Enumerable.Range(1, s.Dimension.End.Column) _
                                                                                             .Any(Function(col) xlFuncs.GetCellYear(s.Cells(1, col), 0) > 0)) _
                                                                .Select(Function(s) New CopertData_SHEET With {.NAME = s.Name, .YEARS = Enumerable.Range(1, s.Dimension.End.Column) _
                                                                                                                                                  .Where(Function(col) xlFuncs.GetCellYear(s.Cells(1, col), 0) > 0) _
                                                                                                                                                  .Select(Function(cellCol) New CopertData_YEAR With {.YEAR = s.Cells(1, cellCol).GetValue(Of String), .DATA = Enumerable.Range(2, s.Dimension.End.Row) _
                                                                                                                                                                                                                          .Where(Function(row) xlFuncs.IsCell(s.Cells(row, cellCol)) AndAlso Not xlFuncs.IsCellStr(s.Cells(row, cellCol), "#N/I!")) _
                                                                                                                                                                                                                          .Select(Function(row) New CopertData_DATA With {.KEY = Enumerable.Range(1, Enumerable.Range(1, s.Dimension.End.Column).First(Function(col) xlFuncs.GetCellYear(s.Cells(1, col), 0) > 0) - 1) _
                                                                                                                                                                                                                                                                                          .Select(Function(cellColV) s.Cells(row, cellColV).GetValue(Of String)).ToList,
                                                                                                                                                                                                                          .VAL = s.Cells(row, cellCol).GetValue(Of String)}).ToList}).ToList}).ToList}

        Finally
            ' Runs even if the query throws; in that case the exception propagates and no JSON is
            ' written.
            workBook.Dispose()
            xpTemplate.Dispose()
        End Try
        SaveJSONtoFile(copertData)

    End Sub

    Private Sub SaveJSONtoFile(copertData As CopertData)
        ' Overwrites any existing file at the export path.
        IO.File.WriteAllText(exportPath, JsonConvert.SerializeObject(copertData))
    End Sub

End Class

Public Class ExporterXLSX
    Inherits ExporterAbstract

    Public Sub New(exportPath As String, importer As ImporterAbstract)
        MyBase.New(exportPath, importer)
    End Sub

    Public Overrides Sub Dispose()
        'NOP
    End Sub

    Public Overrides Function SaveInput() As String
        ' Overwrites any file already at the export path with the importer's constructed file.
        IO.File.Copy(importer.ConstructActualImportFile, exportPath, True)
        Return exportPath
    End Function

    Public Overrides Function GetRealExportPath() As String
        ' AddUserVehicles therefore edits the final output file itself.
        Return exportPath
    End Function

    ''' <summary>
    ''' The workbook at the export path is already the output, so nothing needs converting.
    ''' </summary>
    Public Overrides Sub ConstructExportFile()
        'NOP
    End Sub

End Class
