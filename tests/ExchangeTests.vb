Imports OfficeOpenXml

''' <summary>
''' The exchange jobs through their workers, on a project with 2020 and 2021 and a few vehicles in
''' both (2020 active), under a main window as the program runs them.
''' </summary>
<Collection("app")>
Public Class ExchangeTests
    Implements IDisposable
    Private ReadOnly main As frm_main
    Private Shared ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "exchange_tests")

    Public Sub New()
        ' Worker completions run on this thread while Workers.Wait pumps, so chained workers start.
        Threading.SynchronizationContext.SetSynchronizationContext(New Windows.Forms.WindowsFormsSynchronizationContext())
        main = New frm_main()
        main.Show()
        Directory.CreateDirectory(dir)
        If PROJECT.is_opened Then PROJECT.close() : Workers.Wait()
        PROJECT.create(CShort(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3, "Year") : Workers.Wait()
        PROJECT.year_funcs.Add(New Short() {2020, 2021}) : Workers.Wait()
        PROJECT.year_funcs.Selects(2020) : Workers.Wait()
        PROJECT.vehicle_funcs.select_vehicles(New Short() {1, 3, 5, 9, 20009}, True, True) : Workers.Wait()
        Workers.Messages.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If PROJECT.is_opened Then PROJECT.close() : Workers.Wait()
        main.bar_manager.Dispose()
        main.Dispose()
        MAIN_FORM.frm_main_obj = Nothing
        PROGRESS.frm_main_obj = Nothing
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function InputColumns(Optional filter As String = "") As String()
        Return BASE._1_COLUMNS.Select("[TYPE] = 'INPUT'" & filter, "ORDERBY ASC").Select(Function(r) CStr(r("COLUMN_NAME"))).ToArray()
    End Function

    ''' <summary>Every cell of every sheet, as text, from an .xlsx or .xls workbook.</summary>
    Private Shared Function Cells(f As String) As String
        Dim sb As New Text.StringBuilder
        If f.EndsWith(".xlsx") Then
            Using p As New ExcelPackage(New FileInfo(f))
                For Each s In p.Workbook.Worksheets
                    If s.Dimension Is Nothing Then Continue For
                    For Each c In s.Cells(s.Dimension.Address)
                        sb.AppendLine(s.Name & "!" & c.Address & "=" & Convert.ToString(c.Value, Globalization.CultureInfo.InvariantCulture))
                    Next
                Next
            End Using
        Else
            Using st = File.OpenRead(f)
                Dim b As New NPOI.HSSF.UserModel.HSSFWorkbook(st)
                For i = 0 To b.NumberOfSheets - 1
                    For Each r As NPOI.SS.UserModel.IRow In b.GetSheetAt(i)
                        For Each c In r.Cells
                            sb.AppendLine(b.GetSheetName(i) & "!" & c.Address.ToString() & "=" & If(c.CellType = NPOI.SS.UserModel.CellType.Numeric, c.NumericCellValue.ToString(Globalization.CultureInfo.InvariantCulture), c.ToString()))
                        Next
                    Next
                Next
            End Using
        End If
        Return sb.ToString()
    End Function

    Private Shared Sub Export(f As String, type As EXPORT_TABLE_TYPE)
        Dim w As New worker_table_export_years(EXPORT_TYPE.INPUT, New Short() {2020, 2021}, InputColumns())
        w.file_path = f : w.file_type_table = type
        w.Init() : Workers.Wait()
    End Sub

    Private Shared Sub Import(f As String, type As EXPORT_TABLE_TYPE)
        Dim w As New worker_table_import_years(New Short() {2020, 2021}, InputColumns(" AND [IMPORT] = 1"))
        w.file_path = f : w.file_type_table = type
        w.Init()
        ' As the import form does: the active year reloads.
        Dim r As New worker_year_reselect(PROJECT.active_year.year_ID)
        r.Init()
        Workers.Wait()
    End Sub

    ''' <summary>Sets a cell of a sheet, found by the text of its row's first cell and its column's header.</summary>
    Private Shared Sub SetCell(f As String, sheet As String, rowText As String, header As String, value As Object)
        If f.EndsWith(".xlsx") Then
            Using p As New ExcelPackage(New FileInfo(f))
                Dim s = p.Workbook.Worksheets(sheet)
                Dim r = Enumerable.Range(1, s.Dimension.End.Row).First(Function(i) {1, 2}.Any(Function(k) s.Cells(i, k).Text = rowText))
                Dim c = Enumerable.Range(1, s.Dimension.End.Column).First(Function(i) s.Cells(1, i).Text = header)
                s.Cells(r, c).Value = value
                p.Save()
            End Using
        Else
            Dim b As NPOI.HSSF.UserModel.HSSFWorkbook
            Using st = File.OpenRead(f)
                b = New NPOI.HSSF.UserModel.HSSFWorkbook(st)
            End Using
            Dim s = b.GetSheet(sheet)
            Dim r = Enumerable.Range(0, s.LastRowNum + 1).Select(Function(i) s.GetRow(i)).First(Function(x) {0, 1}.Any(Function(k) x.GetCell(k)?.ToString() = rowText))
            Dim c = s.GetRow(0).Cells.First(Function(x) x.ToString() = header).ColumnIndex
            If TypeOf value Is String Then r.GetCell(c).SetCellValue(CStr(value)) Else r.GetCell(c).SetCellValue(CDbl(value))
            Using st = File.Create(f)
                b.Write(st)
            End Using
        End If
    End Sub

    <Theory>
    <InlineData("input.xlsx", EXPORT_TABLE_TYPE.EXCEL_2010)>
    <InlineData("input.xls", EXPORT_TABLE_TYPE.EXCEL_2003)>
    Public Sub Input_workbook_imports_back_with_the_edited_value(name As String, type As EXPORT_TABLE_TYPE)
        Dim f = Path.Combine(dir, name), f2 = Path.Combine(dir, "again_" & name)
        Export(f, type)
        Dim exported = Cells(f)
        Assert.Contains("STOCK!F1=2021", exported)
        SetCell(f, "STOCK", "Diesel", "2021", 123456)
        Import(f, type)
        Export(f2, type)
        Assert.Empty(Workers.Messages)
        ' Annual activity is not an input: the export works it out from the stored stock and mileage.
        Dim lines = Function(x As String) x.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) Not l.StartsWith("ANNUAL_ACTIVITY!"))
        Assert.Equal({"STOCK!F3=123456"}, lines(Cells(f2)).Except(lines(exported)))
        Assert.Equal({"STOCK!F3=150000"}, lines(exported).Except(lines(Cells(f2))))
        PROJECT.year_funcs.Selects(2021) : Workers.Wait()
        Assert.Equal(123456.0, PROJECT.tE_INPUT_VEHICLES.Rows.Find(3S)("POPULATION"))
    End Sub

    <Fact>
    Public Sub Input_workbook_with_a_bad_value_is_refused_with_the_validators_message()
        Dim f = Path.Combine(dir, "bad.xlsx")
        ' The cell checks name the cell, the share check the row (on the table's first sheet).
        For Each c In {("STOCK", "many", "Input value was not in correct format.", "Cell : F3"), ("STOCK", -5, "Negative numbers are not allowed.", "Cell : F3"),
                       ("URBAN_PEAK_SHARE", 0.5, "Sum of vehicle share must equal to 100%.", "Row : 3")}
            Export(f, EXPORT_TABLE_TYPE.EXCEL_2010)
            SetCell(f, c.Item1, "Diesel", "2021", c.Item2)
            Import(f, EXPORT_TABLE_TYPE.EXCEL_2010)
            Dim m = Workers.Messages.Single()
            Assert.Contains(c.Item3, m)
            Assert.Contains(c.Item4, m)
            Workers.Messages.Clear()
            Assert.Equal(0, DATA_BASE.get_datatable("SELECT * FROM E_INPUT_VEHICLES", PROJECT.sqlce_con, "E_INPUT_VEHICLES").Rows.Count)
        Next
    End Sub
End Class
