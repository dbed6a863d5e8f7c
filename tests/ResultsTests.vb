Imports DevExpress.XtraPivotGrid

''' <summary>
''' The results windows (J24) and their copy and exports (J25) on a calculated project, then the
''' pivot rules they rest on (grouping, totals, regrouping when a field is hidden).
''' </summary>
<Collection("app")>
Public Class ResultsTests
    Inherits OnFormsThread
    Implements IDisposable

    Private ReadOnly main As frm_main

    ''' <summary>A project with 2020 and 2021 and all vehicles, both years calculated, 2020 active; a main window.</summary>
    Public Sub New()
        Workers.NewProject({2020S, 2021S})
        PROJECT.calc_all_years() : Workers.Wait()
        Workers.Messages.Clear()
        main = New frm_main()
        ' The first Show keeps the window hidden in console mode; children load only in a shown one.
        main.Show() : main.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Workers.CloseMain(main)
    End Sub

    ''' <summary>Opens a results window from the main menu, as the user does.</summary>
    Private Function Open(menu As String, item As String) As frm_emissions
        Dim found = main.MainMenuStrip.Items.OfType(Of Windows.Forms.ToolStripMenuItem)().First(Function(i) i.Text = menu)
        found.DropDownItems.OfType(Of Windows.Forms.ToolStripMenuItem)().First(Function(i) i.Text = item).PerformClick()
        Workers.Wait()
        Return DirectCast(main.ActiveMdiChild, frm_emissions)
    End Function

    Private Shared Function Value(p As PivotGridControl, column As Integer, row As Integer) As Double
        Return Convert.ToDouble(If(p.Cells.GetCellInfo(column, row).Value, 0.0))
    End Function

    ''' <summary>The sum of a column over the rows that are neither totals nor grand totals.</summary>
    Private Shared Function ValueRowsSum(p As PivotGridControl, column As Integer) As Double
        Return Enumerable.Range(0, p.Cells.RowCount).Where(Function(r) p.Cells.GetCellInfo(column, r).RowValueType = PivotGridValueType.Value).Sum(Function(r) Value(p, column, r))
    End Function

    ''' <summary>The shown row of a vehicle (matched on the row fields it has).</summary>
    Private Shared Function RowOf(p As PivotGridControl, veh As Short) As Integer
        Dim v = BASE.tB_VEHICLES.Rows.Find(veh)
        Return Enumerable.Range(0, p.Cells.RowCount).First(Function(r) p.Cells.GetCellInfo(0, r).RowValueType = PivotGridValueType.Value AndAlso
            p.GetFieldsByArea(PivotArea.RowArea).All(Function(f) v(f.FieldName).Equals(Convert.ToInt16(p.Cells.GetCellInfo(0, r).GetFieldValue(f)))))
    End Function

    <Fact>
    Public Sub Each_results_window_shows_the_calculated_results_with_units()
        Dim input = BASE.tC_INPUT_VEHICLES.Rows.Find(CShort(1))
        Dim km = CDbl(input("POPULATION")) * CDbl(input("MILEAGE"))
        Dim factor = CDbl(PROJECT.tH_EMISSIONS.Compute("SUM(TL_EMISSIONS)", "VEH_ID = 1 AND POLLUTANT_ID = 5")) / km * 1000000.0
        Dim nmvoc = Convert.ToInt16(BASE.tA_NMVOC.Rows(0)("NMVOC_ID"))

        ' The grand total column of the emission windows holds the calculated totals of energy use.
        For Each w In {({"Results", "Total Emissions", "Emissions for Year ~ 2020", "Energy Consumption [TJ]"}),
                       ({"Timeseries Results", "Total Emissions", "Emissions for All Years", "Energy Consumption [TJ]"}),
                       ({"Results", "Energy && GHG breakdown", "Energy & GHG breakdown for Year ~ 2020", "Energy Consumption [TJ]"}),
                       ({"Results", "NMVOC Speciation", "NMVOC Speciation", BASE.tA_NMVOC.Rows(0)("NAME") & " [kg]"})}
            Dim f = Open(w(0), w(1))
            Dim p = f.pivot_control
            Assert.Equal(w(2), f.Text)
            Assert.Equal(w(3), p.Fields(If(w(1) = "NMVOC Speciation", "NMVOC_ID", "POLLUTANT_ID")).Caption)
            Dim total = If(w(1) = "NMVOC Speciation", PROJECT.tH_NMVOC.Compute("SUM(TL_NMVOC)", "NMVOC_ID = " & nmvoc),
                           If(w(0) = "Timeseries Results", PROJECT.tI_EMISSIONS, If(w(1) = "Total Emissions", PROJECT.tH_EMISSIONS, PROJECT.tH_ENERGY_BREAKDOWN)).Compute("SUM(TL_EMISSIONS)", "POLLUTANT_ID = 5"))
            Assert.True(CDbl(total) > 0)
            Assert.Equal(CDbl(total), ValueRowsSum(p, p.Cells.ColumnCount - 1), 6)
            f.Close()
        Next

        ' The implied factors are the energy use per km, for the active year and in the year's column of the time series.
        Dim one = Open("Results", "Implied Emission Factors")
        Assert.Equal("Implied Emission Factors for Year ~ 2020", one.Text)
        Assert.Equal("Energy Consumption [MJ/km]", one.pivot_control.Fields("POLLUTANT_ID").Caption)
        Assert.Equal(factor, Value(one.pivot_control, 0, RowOf(one.pivot_control, 1)), 6)
        Dim series = Open("Timeseries Results", "Implied Emission Factors").pivot_control
        Dim c2020 = Enumerable.Range(0, series.Cells.ColumnCount).First(Function(c) CShort(2020).Equals(series.Cells.GetCellInfo(c, 0).GetFieldValue(series.Fields("YEAR"))))
        Assert.Equal(factor, Value(series, c2020, RowOf(series, 1)), 6)
    End Sub

    ''' <summary>The cells of the first sheet (of the "Data" sheet where there is one) of an exported file.</summary>
    Private Shared Function Cells(path As String) As List(Of Object())
        Select Case IO.Path.GetExtension(path)
            Case ".xlsx"
                Using book As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(path))
                    Dim ws = If(book.Workbook.Worksheets("Data"), book.Workbook.Worksheets(1))
                    Return Enumerable.Range(1, ws.Dimension.End.Row).Select(Function(r) Enumerable.Range(1, ws.Dimension.End.Column).Select(Function(c) ws.Cells(r, c).Value).ToArray()).ToList()
                End Using
            Case ".xls"
                Using s = IO.File.OpenRead(path)
                    Dim ws = New NPOI.HSSF.UserModel.HSSFWorkbook(s).GetSheetAt(0)
                    Return Enumerable.Range(0, ws.LastRowNum + 1).Select(Function(r) If(ws.GetRow(r)?.Cells.Select(Function(c) If(c.CellType = NPOI.SS.UserModel.CellType.Numeric, CObj(c.NumericCellValue), c.ToString())).ToArray(), {})).ToList()
                End Using
            Case Else
                Dim rows As New List(Of Object())
                Using csv As New Microsoft.VisualBasic.FileIO.TextFieldParser(path) With {.Delimiters = {","}, .HasFieldsEnclosedInQuotes = True}
                    Do Until csv.EndOfData
                        rows.Add(csv.ReadFields().Select(Function(t) If(Double.TryParse(t, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing), CObj(Double.Parse(t, Globalization.CultureInfo.InvariantCulture)), t)).ToArray())
                    Loop
                End Using
                Return rows
        End Select
    End Function

    ''' <summary>The sum of the last value of each line that is no total line: the grand total column of a pivot, the total column of a table.</summary>
    Private Shared Function LastColumnSum(rows As List(Of Object())) As Double
        Return rows.Select(Function(r) r.Where(Function(v) v IsNot Nothing AndAlso v.ToString() <> "").ToArray()).
            Where(Function(r) r.Length > 0 AndAlso TypeOf r.Last() Is Double AndAlso Not r.Any(Function(v) v.ToString().EndsWith("Total"))).Sum(Function(r) CDbl(r.Last()))
    End Function

    <Fact>
    Public Sub Copy_and_each_export_hold_the_numbers_shown()
        Dim f = Open("Results", "Total Emissions")
        Dim p = f.pivot_control
        Dim total = CDbl(PROJECT.tH_EMISSIONS.Compute("SUM(TL_EMISSIONS)", "POLLUTANT_ID = 5"))

        ' Copy: the selected cells, tab-separated; with headers the column and row values come first.
        p.Cells.Selection = New Drawing.Rectangle(0, 0, 2, 2)
        f.pivot_copy_to_clipboard()
        Dim line = Function(r As Integer) Value(p, 0, r) & vbTab & Value(p, 1, r)
        Assert.Equal(line(0) & vbCrLf & line(1), Windows.Forms.Clipboard.GetText())
        f.pivot_copy_to_clipboard(True)
        Assert.StartsWith(vbTab & vbTab & vbTab & vbTab & "Hot" & vbTab & "Hot" & vbCrLf, Windows.Forms.Clipboard.GetText())
        Assert.EndsWith("Euro 6" & vbTab & line(1), Windows.Forms.Clipboard.GetText())

        ' Each export, as the Export menu starts it once a file is chosen, writes a file holding the total shown.
        For Each type As EXPORT_PIVOT_TYPE In [Enum].GetValues(GetType(EXPORT_PIVOT_TYPE))
            Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "results_" & type.ToString() & If(type <= 3, ".xlsx", If(type <= 5, ".xls", ".csv")))
            Dim worker As New worker_pivot_export With {.file_path = path, .file_type_pivot = type, .pivot_control = p, .base_table = PROJECT.tH_EMISSIONS, .IS_SINGLE_YEAR = True}
            worker.Init() : Workers.Wait()
            Assert.Empty(Workers.Messages)
            Assert.Equal(total, LastColumnSum(Cells(path)), 6)
        Next
        ' The Excel pivot table is built on the exported data with the window's fields.
        Using book As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(IO.Path.Combine(IO.Path.GetTempPath(), "results_EXCEL_2010_PIVOT_TABLE.xlsx")))
            Dim pivot = book.Workbook.Worksheets("PivotTable").PivotTables(0)
            Assert.Equal({"Category", "Fuel", "Segment", "Euro Standard"}, pivot.RowFields.Select(Function(x) x.Name))
            Assert.Equal({"Emission Type"}, pivot.ColumnFields.Select(Function(x) x.Name))
            Assert.Equal(5, pivot.DataFields.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Rows_group_by_their_fields_with_totals_for_groups_of_several()
        Dim p = Open("Results", "Total Emissions").pivot_control
        Dim last = p.Cells.ColumnCount - 1
        Dim rows = Enumerable.Range(0, p.Cells.RowCount).Select(Function(r) p.Cells.GetCellInfo(last, r)).ToList()
        Dim fuel = p.Fields("FUEL_LABEL_ID"), category = p.Fields("CATEGORY_ID")
        Dim under = Function(t As PivotCellEventArgs, f As PivotGridField) rows.Where(Function(x) x.RowValueType = PivotGridValueType.Value AndAlso
                        t.GetFieldValue(f).Equals(x.GetFieldValue(f)) AndAlso t.GetFieldValue(category).Equals(x.GetFieldValue(category))).Sum(Function(x) CDbl(x.Value))
        ' A total follows each group of several values (petrol and diesel cars, the cars), none a group of one (the LPG
        ' car, the van); each is the sum of its group. There is no grand total row here.
        Dim totals = rows.Where(Function(x) x.RowValueType = PivotGridValueType.Total).ToList()
        Assert.Equal({"1/1", "1/3", "1/"}, totals.Select(Function(t) t.GetFieldValue(category) & "/" & t.GetFieldValue(fuel)))
        For Each t In totals
            Assert.Equal(under(t, If(t.GetFieldValue(fuel) Is Nothing, category, fuel)), CDbl(t.Value), 6)
        Next
        Assert.DoesNotContain(rows, Function(x) x.RowValueType = PivotGridValueType.GrandTotal)

        ' Hiding the fuel field and moving the emission type to the rows regroups the same sums.
        fuel.Visible = False
        p.Fields("EMISSION_ID").Area = PivotArea.RowArea
        p.RefreshData()
        Assert.Equal(5, p.Cells.ColumnCount)
        Dim medium = BASE.tB_VEHICLES.Select("CATEGORY_ID = 1 AND SEGMENT_ID = 3 AND EURO_ID = 13").Select(Function(v) v("VEH_ID")).ToArray()
        Dim r0 = Enumerable.Range(0, p.Cells.RowCount).First(Function(r) {1, 3, 13, 1}.SequenceEqual({"CATEGORY_ID", "SEGMENT_ID", "EURO_ID", "EMISSION_ID"}.Select(Function(n) Convert.ToInt32(p.Cells.GetCellInfo(4, r).GetFieldValue(p.Fields(n))))))
        Assert.Equal(CDbl(PROJECT.tH_EMISSIONS.Compute("SUM(TL_EMISSIONS)", "POLLUTANT_ID = 5 AND EMISSION_ID = 1 AND VEH_ID IN (" & String.Join(",", medium) & ")")), Value(p, 4, r0), 6)

        ' The energy breakdown ends with a grand total row.
        Dim e = Open("Results", "Energy && GHG breakdown").pivot_control
        For c = 0 To e.Cells.ColumnCount - 1
            Assert.Equal(PivotGridValueType.GrandTotal, e.Cells.GetCellInfo(c, e.Cells.RowCount - 1).RowValueType)
            Assert.Equal(ValueRowsSum(e, c), Value(e, c, e.Cells.RowCount - 1), 6)
        Next
    End Sub
End Class
