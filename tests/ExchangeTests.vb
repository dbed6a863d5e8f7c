Imports OfficeOpenXml

''' <summary>
''' The exchange jobs through their workers, on a project with 2020 and 2021 and a few vehicles in
''' both (2020 active), under a main window as the program runs them.
''' </summary>
<Collection("app")>
Public Class ExchangeTests
    Inherits OnFormsThread
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own shown main window,
    ''' closed again in Dispose.
    ''' </summary>
    Private ReadOnly main As frm_main
    ''' <summary>
    ''' Created in the constructor and deleted with all its files in Dispose, so no test sees
    ''' another's workbooks.
    ''' </summary>
    Private Shared ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "exchange_tests")
    Private Shared ReadOnly years As Short() = {2020, 2021}

    Public Sub New()
        main = New frm_main()
        main.Show()
        Directory.CreateDirectory(dir)
        ' Every test starts from the project built here, with the years in the shared array; the
        ' other arguments are passed as they stand.
        Workers.NewProject(years, 1, 3, 5, 9, 20009)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The main window is closed before the folder and the exported files in it are removed.
        Workers.CloseMain(main)
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>The rows of every sheet of an .xlsx or .xls workbook: numbers as Double, the rest as text.</summary>
    Private Shared Function Book(f As String) As Dictionary(Of String, List(Of Object()))
        ' Keyed by sheet name in workbook order, which is the order the tests compare against.
        Dim b As New Dictionary(Of String, List(Of Object()))
        ' Chosen by extension: .xlsx goes through EPPlus with 1-based cells, anything else through
        ' NPOI's HSSF reader with 0-based rows and cells.
        If f.EndsWith(".xlsx") Then
            Using p As New ExcelPackage(New FileInfo(f))
                For Each s In p.Workbook.Worksheets
                    Dim rows = New List(Of Object())
                    b.Add(s.Name, rows)
                    ' A sheet with nothing in it has no Dimension. It still gets an entry, with no
                    ' rows, so its name shows in Keys.
                    If s.Dimension Is Nothing Then Continue For
                    For r = 1 To s.Dimension.End.Row
                        ' Each row spans the sheet's full used width, so .xlsx rows all have the
                        ' same length.
                        rows.Add(Enumerable.Range(1, s.Dimension.End.Column).Select(Function(c) s.Cells(r, c).Value).ToArray())
                    Next
                Next
            End Using
        Else
            Using st = File.OpenRead(f)
                Dim x As New NPOI.HSSF.UserModel.HSSFWorkbook(st)
                For i = 0 To x.NumberOfSheets - 1
                    Dim s = x.GetSheetAt(i), rows = New List(Of Object())
                    b.Add(s.SheetName, rows)
                    ' LastRowNum is the last index, not a count, so the loop includes it. A
                    ' missing row becomes an empty array, keeping list positions equal to sheet
                    ' row numbers.
                    For r = 0 To s.LastRowNum
                        Dim row = s.GetRow(r)
                        ' LastCellNum is one past the last cell, so the range covers every cell up
                        ' to it. Rows can differ in length here, which is why Column and Cell
                        ' check r.Length.
                        rows.Add(If(row Is Nothing, {}, Enumerable.Range(0, row.LastCellNum).Select(Function(c) row.GetCell(c)).Select(Function(c) If(c Is Nothing, Nothing, If(c.CellType = NPOI.SS.UserModel.CellType.Numeric, CObj(c.NumericCellValue), c.ToString()))).ToArray()))
                    Next
                Next
            End Using
        End If
        Return b
    End Function

    ''' <summary>Every cell of every sheet as "SHEET!A1=value".</summary>
    Private Shared Function Cells(f As String) As String()
        ' Column letters come from ChrW(65 + j) and row numbers from i + 1, so j = 5, i = 2 gives
        ' "STOCK!F3=…". Invariant culture writes 123456 as "123456" and decimals with a dot; a
        ' Nothing cell ends in "=".
        Return Book(f).SelectMany(Function(s) s.Value.SelectMany(Function(r, i) r.Select(Function(v, j) s.Key & "!" & ChrW(65 + j) & (i + 1) & "=" & Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))).ToArray()
    End Function

    ''' <summary>The numbers under a header of the first row (its first line).</summary>
    Private Shared Function Column(b As Dictionary(Of String, List(Of Object())), sheet As String, header As String) As Double()
        ' Only the header text before the first line feed is compared, so "2021_OP" plus a second
        ' line still matches. A blank header converts to "" rather than throwing.
        Dim c = Array.FindIndex(b(sheet)(0), Function(v) Convert.ToString(v).Split(ChrW(10))(0) = header)
        Assert.True(c >= 0, sheet & " has no column " & header)
        ' The header row is skipped, so result index k is sheet row k + 2. A short row or a text
        ' cell, such as a key, counts as 0.0, which leaves sums unchanged.
        Return b(sheet).Skip(1).Select(Function(r) If(c < r.Length AndAlso TypeOf r(c) Is Double, CDbl(r(c)), 0.0)).ToArray()
    End Function

    Private Shared Sub AssertClose(expected As Double, actual As Double)
        ' The tolerance is relative: for expected 1000 the accepted range is 999.999999 to
        ' 1000.000001. For expected 0 only an exact 0 passes.
        Assert.InRange(actual, expected - Math.Abs(expected) * 0.000000001, expected + Math.Abs(expected) * 0.000000001)
    End Sub

    Private Shared Function Sql(query As String) As Double
        Return CDbl(DATA_BASE.get_datatable(query, PROJECT.sqlce_con, "X").Rows(0)(0))
    End Function

    Private Shared Function InputColumns(Optional filter As String = "") As String()
        ' The filter is appended to the DataTable.Select expression as it stands, so callers pass
        ' it starting with " AND".
        Return BASE._1_COLUMNS.Select("[TYPE] = 'INPUT'" & filter, "ORDERBY ASC").Select(Function(r) CStr(r("COLUMN_NAME"))).ToArray()
    End Function

    Private Shared Sub Export(w As worker_table_export_years, f As String, type As EXPORT_TABLE_TYPE)
        w.file_path = f : w.file_type_table = type
        ' Waiting here means the file is complete before anyone reads or edits it.
        w.Init() : Workers.Wait()
    End Sub

    ''' <summary>Exports every input of both years, as the form does with everything ticked.</summary>
    Private Shared Sub Export(f As String, type As EXPORT_TABLE_TYPE)
        Export(New worker_table_export_years(EXPORT_TYPE.INPUT, years, InputColumns()), f, type)
    End Sub

    ''' <summary>Imports every importable input into both years, then reloads the active year as the form does.</summary>
    Private Shared Sub Import(f As String, type As EXPORT_TABLE_TYPE)
        ' Only columns flagged IMPORT = 1 are read back, a subset of what Export writes.
        Dim w As New worker_table_import_years(years, InputColumns(" AND [IMPORT] = 1"))
        w.file_path = f : w.file_type_table = type
        w.Init()
        ' The active year id is taken before the import runs. Both workers are started before the
        ' single Wait that covers them.
        Dim r As New worker_year_reselect(PROJECT.active_year.year_ID)
        r.Init() : Workers.Wait()
    End Sub

    ''' <summary>Sets a cell, found by the text in its row's second cell and its column's header.</summary>
    Private Shared Sub SetCell(f As String, sheet As String, rowText As String, header As String, value As Object)
        If f.EndsWith(".xlsx") Then
            Using p As New ExcelPackage(New FileInfo(f))
                Dim s = p.Workbook.Worksheets(sheet)
                ' The row is matched on column B text and the column on row 1 text. First throws
                ' if either is absent, which fails the calling test.
                Dim r = Enumerable.Range(1, s.Dimension.End.Row).First(Function(i) s.Cells(i, 2).Text = rowText)
                Dim c = Enumerable.Range(1, s.Dimension.End.Column).First(Function(i) s.Cells(1, i).Text = header)
                s.Cells(r, c).Value = value
                p.Save()
            End Using
        Else
            ' The whole .xls is read and its stream closed before File.Create below overwrites the
            ' same path.
            Dim b As NPOI.HSSF.UserModel.HSSFWorkbook
            Using st = File.OpenRead(f)
                b = New NPOI.HSSF.UserModel.HSSFWorkbook(st)
            End Using
            Dim s = b.GetSheet(sheet)
            Dim r = Enumerable.Range(0, s.LastRowNum + 1).Select(Function(i) s.GetRow(i)).First(Function(x) x.GetCell(1)?.ToString() = rowText)
            Dim c = s.GetRow(0).Cells.First(Function(x) x.ToString() = header).ColumnIndex
            ' HSSF cells take text or a Double, so every non-string value (123456, -5, 0.5) is
            ' stored as a Double.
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
        ' Vehicle 6, a truck with road slopes (an id column), is in the 2020 fleet only: its 2021 cells have no information.
        PROJECT.vehicle_funcs.select_vehicles({6S}) : Workers.Wait()
        Export(f, type)
        Dim exported = Cells(f)
        ' Column F holds the second year, so its header reads 2021.
        Assert.Contains("STOCK!F1=2021", exported)
        Assert.Contains("HIGHWAY_SLOPE!F2=#N/I!", exported)
        ' The Diesel row's 2021 cell is F3, the one cell the comparisons below expect to differ.
        SetCell(f, "STOCK", "Diesel", "2021", 123456)
        Import(f, type)
        Export(f2, type)
        Assert.Empty(Workers.Messages)
        ' Annual activity is not an input: the export works it out from the stored stock and mileage.
        Dim lines = Function(x As String()) x.Where(Function(l) Not l.StartsWith("ANNUAL_ACTIVITY!"))
        ' Except runs in both directions, leaving exactly one line each way: F3 went from 150000
        ' to 123456. Every other cell, the #N/I! marks included, survived export, import and
        ' export unchanged.
        Assert.Equal({"STOCK!F3=123456"}, lines(Cells(f2)).Except(lines(exported)))
        Assert.Equal({"STOCK!F3=150000"}, lines(exported).Except(lines(Cells(f2))))
        ' Selecting 2021 loads its rows. Vehicle 3 is the row labelled Diesel, so its POPULATION
        ' is the edited cell.
        PROJECT.year_funcs.Selects(2021) : Workers.Wait()
        Assert.Equal(123456.0, PROJECT.tE_INPUT_VEHICLES.Rows.Find(3S)("POPULATION"))
    End Sub

    <Fact>
    Public Sub Input_xls_with_a_label_typed_as_a_text_formula_imports_back()
        Dim f = Path.Combine(dir, "formula.xls")
        Export(f, EXPORT_TABLE_TYPE.EXCEL_2003)
        SetCell(f, "STOCK", "Diesel", "2021", 123456)
        ' The fuel label of that row becomes ="Diesel": a formula whose value is the same text.
        Dim b As NPOI.HSSF.UserModel.HSSFWorkbook
        Using st = File.OpenRead(f)
            b = New NPOI.HSSF.UserModel.HSSFWorkbook(st)
        End Using
        ' Row index 2 is sheet row 3, the row edited above; cell 1 is column B, the label SetCell
        ' matched on.
        Dim c = b.GetSheet("STOCK").GetRow(2).GetCell(1)
        c.SetCellFormula("""Diesel""")
        ' The cached result is set to the same text, so a reader taking the formula's value still
        ' sees Diesel.
        c.SetCellValue("Diesel")
        Using st = File.Create(f)
            b.Write(st)
        End Using
        Import(f, EXPORT_TABLE_TYPE.EXCEL_2003)
        Assert.Empty(Workers.Messages)
        PROJECT.year_funcs.Selects(2021) : Workers.Wait()
        Assert.Equal(123456.0, PROJECT.tE_INPUT_VEHICLES.Rows.Find(3S)("POPULATION"))
    End Sub

    <Fact>
    Public Sub Input_workbook_with_a_bad_value_is_refused_with_the_validators_message()
        Dim f = Path.Combine(dir, "bad.xlsx")
        ' The cell checks name the cell, the share check the row (on the table's first sheet).
        For Each c In {("STOCK", "many", "Input value was not in correct format.", "Cell : F3"), ("STOCK", -5, "Negative numbers are not allowed.", "Cell : F3"),
                       ("URBAN_PEAK_SHARE", 0.5, "Sum of vehicle share must equal to 100%.", "Row : 3")}
            ' Exported again on each pass, so every case starts from a correct file with just its
            ' one bad cell.
            Export(f, EXPORT_TABLE_TYPE.EXCEL_2010)
            SetCell(f, c.Item1, "Diesel", "2021", c.Item2)
            Import(f, EXPORT_TABLE_TYPE.EXCEL_2010)
            ' Each refused import must give exactly one message. Clearing it keeps the next case
            ' from seeing old ones.
            Dim m = Workers.Messages.Single()
            Assert.Contains(c.Item3, m)
            Assert.Contains(c.Item4, m)
            Workers.Messages.Clear()
            ' The project table stays empty, so a refused workbook stores none of its rows.
            Assert.Equal(0, DATA_BASE.get_datatable("SELECT * FROM E_INPUT_VEHICLES", PROJECT.sqlce_con, "E_INPUT_VEHICLES").Rows.Count)
        Next
    End Sub

    <Fact>
    Public Sub Factors_results_and_breakdown_exports_hold_the_calculated_numbers()
        ' The exports read the H_ and F_ tables, so the calculation for all years has to finish
        ' first.
        PROJECT.calc_all_years() : Workers.Wait()
        Dim modes As Short() = {1, 2, 3, 4, 32767}, emissions As Short() = {1, 2, 3, 32767}
        Dim f = Path.Combine(dir, "results.xlsx")
        Export(New worker_table_export_years(EXPORT_TYPE.EMISSIONS, years, {CShort(POLLUTANTS.CO), CShort(POLLUTANTS.NMVOC)}, modes, emissions), f, EXPORT_TABLE_TYPE.EXCEL_2010)
        Dim b = Book(f)
        ' Only CO and NMVOC were asked for, yet the NMVOCSPEC sheets are expected too. The order
        ' is SHEETS, then hot, cold, evaporation where present, and total for each.
        Assert.Equal({"SHEETS", "CO_HOT", "CO_COLD", "CO_TOTAL", "NMVOC_HOT", "NMVOC_COLD", "NMVOC_EVAP", "NMVOC_TOTAL", "NMVOCSPEC_HOT", "NMVOCSPEC_COLD", "NMVOCSPEC_EVAP", "NMVOCSPEC_TOTAL"}, b.Keys)
        For Each y In years
            For Each m In {"OP", "PK", "R", "H"}
                ' Headers take the form year_mode, e.g. "2020_OP". The column's sum must match the
                ' SQL sum over the same year and mode.
                AssertClose(Sql("SELECT SUM(" & m & "_EMISSIONS) FROM H_EMISSIONS WHERE POLLUTANT_ID = 1 AND YEAR = " & y), Column(b, "CO_TOTAL", y & "_" & m).Sum())
            Next
            ' COALESCE lets rows with a null mode count as 0 instead of making the whole sum null.
            AssertClose(Sql("SELECT SUM(COALESCE(OP_EMISSIONS,0) + COALESCE(PK_EMISSIONS,0) + COALESCE(R_EMISSIONS,0) + COALESCE(H_EMISSIONS,0)) FROM H_EMISSIONS WHERE POLLUTANT_ID = 10 AND EMISSION_ID = 3 AND YEAR = " & y), Column(b, "NMVOC_EVAP", y & "_T").Sum())
        Next

        f = Path.Combine(dir, "breakdown.xls")
        Export(New worker_table_export_years(EXPORT_TYPE.ENERGY_BREAKDOWN, years, {CShort(POLLUTANTS.CO2)}, modes, emissions), f, EXPORT_TABLE_TYPE.EXCEL_2003)
        b = Book(f)
        Assert.Equal({"SHEETS", "CO2_HOT", "CO2_COLD", "CO2_TOTAL"}, b.Keys)
        AssertClose(Sql("SELECT SUM(OP_EMISSIONS + PK_EMISSIONS + R_EMISSIONS + H_EMISSIONS) FROM H_ENERGY_BREAKDOWN WHERE POLLUTANT_ID = 11 AND YEAR = 2021"), Column(b, "CO2_TOTAL", "2021_T").Sum())

        f = Path.Combine(dir, "factors.xlsx")
        Export(New worker_table_export_years(EXPORT_TYPE.FACTORS, years, {CShort(POLLUTANTS.CO)}), f, EXPORT_TABLE_TYPE.EXCEL_2010)
        b = Book(f)
        Assert.Contains("EVAP_DRN_CON", b.Keys)
        ' FindIndex counts the header row, while Column skips it, hence the - 1. Diesel in sheet
        ' row 3 gives list index 2, then diesel = 1, which is Column's entry for sheet row 3.
        Dim diesel = b("HOT_CO").FindIndex(Function(r) "Diesel".Equals(r(1))) - 1
        ' Compared exactly, since the cell carries one stored factor and no sum.
        Assert.Equal(Sql("SELECT OP_HOT_FACTOR FROM F_EF_HOT_FINAL WHERE POLLUTANT_ID = 1 AND VEH_ID = 3 AND YEAR = 2021"), Column(b, "HOT_CO", "2021_OP")(diesel))
        ' A factor set for the project (G_) is the one exported.
        Using cmd As New System.Data.SqlServerCe.SqlCeCommand("INSERT INTO G_EF_HOT_FINAL (YEAR, VEH_ID, POLLUTANT_ID, OP_HOT_FACTOR) VALUES (2021, 3, 1, @v)", PROJECT.sqlce_con)
            cmd.Parameters.Add("@v", System.Data.SqlDbType.Float).Value = 4.5 : cmd.ExecuteNonQuery()
        End Using
        f = Path.Combine(dir, "factors_set.xlsx")
        Export(New worker_table_export_years(EXPORT_TYPE.FACTORS, years, {CShort(POLLUTANTS.CO)}), f, EXPORT_TABLE_TYPE.EXCEL_2010)
        Assert.Equal(4.5, Column(Book(f), "HOT_CO", "2021_OP")(diesel))
        Assert.Empty(Workers.Messages)
    End Sub

    ''' <summary>A cell by its 1-based row and column, Nothing past the end.</summary>
    Private Shared Function Cell(b As Dictionary(Of String, List(Of Object())), sheet As String, row As Integer, col As Integer) As Object
        Dim rows = b(sheet)
        ' Both indexes are 1-based. Past the last row or past a short row gives Nothing, which
        ' Convert.ToString turns into "".
        Return If(row <= rows.Count AndAlso col <= rows(row - 1).Length, rows(row - 1)(col - 1), Nothing)
    End Function

    Private Shared Function Vehicles(filter As String) As String
        ' Comma-joined ids, placed inside the SQL IN (…) lists below.
        Return String.Join(",", BASE.tB_VEHICLES.Select(filter).Select(Function(r) r("VEH_ID")))
    End Function

    <Fact>
    Public Sub CRF_export_fills_the_mapped_cells_of_the_template()
        PROJECT.calc_all_years() : Workers.Wait()
        Dim template = Path.Combine(dir, "crf_template.xlsx"), f = Path.Combine(dir, "crf.xlsx")
        ' Each sheet gets its years in row 4 (C 2019, D 2020, E 2021), a 2019 number at C5 and a
        ' 2020 number at D15, so clearing and keeping can both be checked.
        Using p As New ExcelPackage(New FileInfo(template))
            For Each name In {"Fuel", "CO2", "CH4", "N2O"}
                Dim s = p.Workbook.Worksheets.Add(name)
                s.Cells(1, 1).Value = "Road transport: " & name
                s.Cells(4, 1).Value = "Vehicles" : s.Cells(4, 3).Value = 2019 : s.Cells(4, 4).Value = 2020 : s.Cells(4, 5).Value = 2021
                s.Cells(5, 1).Value = "Passenger cars, gasoline" : s.Cells(16, 1).Value = "Method"
                s.Cells(5, 3).Value = 7.0 : s.Cells(15, 4).Value = 9.0
            Next
            p.Save()
        End Using
        ' The last argument is False here: only the chosen years' columns are cleared. The later
        ' True run clears the rest as well.
        Dim w As New worker_export_CRF(years, {1S, 2S, 3S, 4S, 5S, 6S, 7S, 8S}, template, False)
        w.file_path = f : w.file_type_table = EXPORT_TABLE_TYPE.EXCEL_2010
        w.Init() : Workers.Wait()
        Assert.Empty(Workers.Messages)
        Dim b = Book(f)
        Dim dieselCars = "SELECT SUM(OP_EMISSIONS + PK_EMISSIONS + R_EMISSIONS + H_EMISSIONS) FROM H_ENERGY_BREAKDOWN WHERE YEAR = 2021 AND FOSSILBIO_ID = 1 AND FUEL_FOSSILBIO_ID IN (3, 14) AND VEH_ID IN (" & Vehicles("CATEGORY_ID = 1") & ") AND POLLUTANT_ID = "
        ' Row 6, column 5 is the first car row under 2021. Fuel is compared as stored; CO2 and N2O
        ' are divided by 1000.
        AssertClose(Sql(dieselCars & "5"), Cell(b, "Fuel", 6, 5))
        AssertClose(Sql(dieselCars & "11") / 1000, Cell(b, "CO2", 6, 5))
        AssertClose(Sql(dieselCars & "8") / 1000, Cell(b, "N2O", 6, 5))
        ' Row 16, labelled Method, receives method texts in the year columns.
        Assert.Equal({"NCV", "T2", "T3"}, {Cell(b, "Fuel", 16, 4), Cell(b, "CO2", 16, 5), Cell(b, "CH4", 16, 4)})
        ' The chosen years' columns are cleared from row 5 down, other years keep their numbers.
        Assert.Equal(7.0, Cell(b, "Fuel", 5, 3))
        ' D15 sat under 2020, a chosen year, so its 9.0 is gone.
        Assert.Equal("", Convert.ToString(Cell(b, "Fuel", 15, 4)))
        Assert.Equal("Road transport: Fuel", Cell(b, "Fuel", 1, 1))

        ' Clearing everything first also blanks the other years.
        w = New worker_export_CRF({2021S}, {1S}, template, True)
        w.file_path = f : w.file_type_table = EXPORT_TABLE_TYPE.EXCEL_2010
        w.Init() : Workers.Wait()
        b = Book(f)
        ' Only 2021 was chosen, yet the clear-all run blanks 2019's C5.
        Assert.Equal("", Convert.ToString(Cell(b, "Fuel", 5, 3)))
        AssertClose(Sql(dieselCars & "5"), Cell(b, "Fuel", 6, 5))

        ' A text label among the year headers is passed over.
        Using p As New ExcelPackage(New FileInfo(template))
            ' C4 becomes text instead of 2019. The export must still run without a message and
            ' fill E6.
            p.Workbook.Worksheets("Fuel").Cells(4, 3).Value = "Base year"
            p.Save()
        End Using
        w = New worker_export_CRF({2021S}, {1S}, template, False)
        w.file_path = f : w.file_type_table = EXPORT_TABLE_TYPE.EXCEL_2010
        w.Init() : Workers.Wait()
        Assert.Empty(Workers.Messages)
        AssertClose(Sql(dieselCars & "5"), Cell(Book(f), "Fuel", 6, 5))
    End Sub

    <Theory>
    <InlineData("nfr.xlsx")>
    <InlineData("nfr.xls")>
    Public Sub NFR_export_writes_the_NFR_sheet_of_each_year(name As String)
        PROJECT.calc_all_years() : Workers.Wait()
        Dim f = Path.Combine(dir, name)
        ' Sheet names use the last two digits of the year, "NFR-" & y Mod 100, so 2020 becomes
        ' NFR-20.
        Dim sheets = {"NFR-20", "NFR-21"}
        If name.EndsWith(".xlsx") Then
            Using p As New ExcelPackage(New FileInfo(f))
                For Each s In sheets
                    ' The same cell as NPOI's row 25, cell 0 below: row 26, column A.
                    p.Workbook.Worksheets.Add(s).Cells(26, 1).Value = "1.A.3.b"
                Next
                p.Save()
            End Using
        Else
            Dim x As New NPOI.HSSF.UserModel.HSSFWorkbook()
            For Each s In sheets
                x.CreateSheet(s).CreateRow(25).CreateCell(0).SetCellValue("1.A.3.b")
            Next
            Using st = File.Create(f)
                x.Write(st)
            End Using
        End If
        ' As the form does: one worker for each chosen year.
        For Each y In years
            ' All workers are started before one Wait, each writing its own year's sheet of the
            ' same file.
            Dim w As New worker_export_NFR(f, y, False)
            w.Init()
        Next
        Workers.Wait()
        Assert.Empty(Workers.Messages)
        Dim b = Book(f)
        For Each y In years
            Dim s = "NFR-" & (y Mod 100)
            Assert.Equal("1.A.3.b", Cell(b, s, 26, 1))
            ' Row 27 passenger cars, row 29 heavy duty vehicles and buses; column M carbon monoxide,
            ' AF the energy of liquid fuels; keys where the program has no number.
            AssertClose(Sql("SELECT SUM(COALESCE(OP_EMISSIONS,0) + COALESCE(PK_EMISSIONS,0) + COALESCE(R_EMISSIONS,0) + COALESCE(H_EMISSIONS,0)) FROM H_EMISSIONS WHERE POLLUTANT_ID = 1 AND EMISSION_ID NOT IN (3,14,15,16,17) AND YEAR = " & y & " AND VEH_ID IN (" & Vehicles("CATEGORY_ID = 1") & ")") * 0.001, Cell(b, s, 27, 13))
            AssertClose(Sql("SELECT SUM(OP_EMISSIONS + PK_EMISSIONS + R_EMISSIONS + H_EMISSIONS) FROM H_ENERGY_BREAKDOWN WHERE POLLUTANT_ID = 5 AND EMISSION_ID <> 3 AND FUEL_FOSSILBIO_ID IN (2,3,4) AND YEAR = " & y & " AND VEH_ID IN (" & Vehicles("CATEGORY_ID = 1") & ")"), Cell(b, s, 27, 32))
            Assert.Equal({"NE", "NA", "NO"}, {Cell(b, s, 27, 23), Cell(b, s, 31, 5), Cell(b, s, 33, 33)})
            ' A number 0, not a blank or a key.
            Assert.Equal(0.0, Cell(b, s, 29, 13))
        Next
    End Sub

    <Fact>
    Public Sub Exchange_workers_refuse_what_they_cannot_do()
        Dim f = Path.Combine(dir, "x.xlsx")
        ' The empty year list and the absent 2019 give the first two messages. Neither writes the
        ' file, so the import below cannot find it.
        Export(New worker_table_export_years(EXPORT_TYPE.INPUT, {}, {"POPULATION"}), f, EXPORT_TABLE_TYPE.EXCEL_2010)
        Export(New worker_table_export_years(EXPORT_TYPE.INPUT, {2019S}, {"POPULATION"}), f, EXPORT_TABLE_TYPE.EXCEL_2010)
        Import(f, EXPORT_TABLE_TYPE.EXCEL_2010)
        Dim crf As New worker_export_CRF(years, {1S}, f, False)
        ' An empty file path for CRF and for NFR gives the last two messages. Messages are checked
        ' in the order the jobs ran.
        crf.file_path = "" : crf.Init() : Workers.Wait()
        Dim nfr As New worker_export_NFR("", 2020, False)
        nfr.Init() : Workers.Wait()
        Dim expected = {"Please select at least one year to be exported.", "Year 2019 does not exists in project.", "Cannot find selected file.",
                        "Please select a proper filename.", "Please select a proper NFR file path."}
        Assert.Equal(expected.Length, Workers.Messages.Count)
        For i = 0 To expected.Length - 1
            Assert.Contains(expected(i), Workers.Messages(i))
        Next
        ' None of the refused jobs created the workbook.
        Assert.False(File.Exists(f))

        ' A workbook without the year's NFR sheet is left as it was.
        Using p As New ExcelPackage(New FileInfo(f))
            p.Workbook.Worksheets.Add("NFR-19").Cells(1, 1).Value = "kept"
            p.Save()
        End Using
        ' Compared byte for byte: without an NFR-20 sheet the file is not rewritten at all.
        Dim before = File.ReadAllBytes(f)
        nfr = New worker_export_NFR(f, 2020, False)
        nfr.Init() : Workers.Wait()
        Assert.Equal(before, File.ReadAllBytes(f))
    End Sub
End Class
