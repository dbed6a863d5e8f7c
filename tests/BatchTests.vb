''' <summary>
''' The batch mode (J35) as a user starts it: the program with a command line, in a process of its
''' own (it ends itself), on the example input that ships with the sources.
''' </summary>
<Collection("app")>
Public Class BatchTests
    Inherits OnFormsThread
    Implements IDisposable
    Private Shared ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "batch_tests")
    Private Shared ReadOnly example As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/Examples/batch_input.xlsx"))
    Private Const user As String = "Passenger Cars/Petrol/Small/Euro 7"

    Public Sub New()
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>The exit code of the last Batch run.</summary>
    Private Shared exitCode As Integer

    ''' <summary>Runs the program in the test folder, answers its "Press any key" and returns what it printed.</summary>
    Private Shared Function Batch(ParamArray args As String()) As String
        Dim start As New Diagnostics.ProcessStartInfo("mono", String.Join(" ", {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "COPERT.exe")}.Concat(args).Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .WorkingDirectory = dir}
        Using p = Diagnostics.Process.Start(start)
            p.StandardInput.WriteLine()
            Dim output = p.StandardOutput.ReadToEndAsync()
            Dim ended = p.WaitForExit(120000)
            If Not ended Then p.Kill()
            Assert.True(ended, "The program did not end: " & output.Result)
            exitCode = p.ExitCode
            Return output.Result
        End Using
    End Function

    ''' <summary>Every filled cell of a workbook as "SHEET!A1=value".</summary>
    Private Shared Function Cells(f As String) As String()
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(f))
            Return p.Workbook.Worksheets.Where(Function(s) s.Dimension IsNot Nothing).SelectMany(Function(s) s.Cells(s.Dimension.Address).Where(Function(c) c.Value IsNot Nothing).Select(Function(c) s.Name & "!" & c.Address & "=" & Convert.ToString(c.Value, Globalization.CultureInfo.InvariantCulture))).ToArray()
        End Using
    End Function

    ''' <summary>The numbers under a header of a sheet (first line of the header), summed by the rows' four vehicle labels ("/"-joined).</summary>
    Private Shared Function Column(f As String, sheet As String, header As String) As Dictionary(Of String, Double)
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(f))
            Dim s = p.Workbook.Worksheets(sheet)
            Dim c = Enumerable.Range(1, s.Dimension.End.Column).First(Function(i) s.Cells(1, i).Text.Split(ChrW(10))(0) = header)
            Return Enumerable.Range(2, s.Dimension.End.Row - 1).GroupBy(Function(r) String.Join("/", Enumerable.Range(1, 4).Select(Function(i) s.Cells(r, i).Text))).
                ToDictionary(Function(g) g.Key, Function(g) g.Sum(Function(r) If(TypeOf s.Cells(r, c).Value Is Double, CDbl(s.Cells(r, c).Value), 0.0)))
        End Using
    End Function

    Private Shared Sub AssertClose(expected As Double, actual As Double)
        Assert.InRange(actual, expected - Math.Abs(expected) * 0.000000001, expected + Math.Abs(expected) * 0.000000001)
    End Sub

    <Fact>
    Public Sub Convert_turns_the_input_workbook_into_the_JSON_model_and_back()
        Batch("-i", example, "-oC", "input.json")
        Dim model = Newtonsoft.Json.JsonConvert.DeserializeObject(Of CopertData)(File.ReadAllText(Path.Combine(dir, "input.json")))
        Assert.Equal("165000", model.SHEETS.First(Function(s) s.NAME = "STOCK").YEARS.First(Function(y) y.YEAR = "2021").DATA(1).VAL)
        ' The user vehicle's factors keep their road-type columns.
        Assert.Equal({"2020_OP", "2020_PK", "2020_R", "2020_H", "2021_OP", "2021_PK", "2021_R", "2021_H"}, model.SHEETS.First(Function(s) s.NAME = "NEW_CO_EF").YEARS.Select(Function(y) y.YEAR))
        ' -keep has no .cop to keep without a calculation, and is no reason to stop.
        Batch("-i", "input.json", "-oC", "back.xlsx", "-keep")
        ' Every data sheet comes back cell for cell; the list of sheets is no data.
        Assert.Equal(Cells(example).Where(Function(c) Not c.StartsWith("SHEETS!")), Cells(Path.Combine(dir, "back.xlsx")))
    End Sub

    <Fact>
    Public Sub Run_imports_and_calculates_the_input_and_writes_emissions_breakdown_user_vehicles_and_the_project()
        Dim out = Batch("-i", example, "-oEF", "emissions.xlsx", "-oEB", "breakdown.xlsx", "-keep", "AT")
        Assert.Contains("Country         : Austria", out)
        Assert.Contains("1 custom user vehicle(s)", out)
        Dim co = Column(Path.Combine(dir, "emissions.xlsx"), "CO_TOTAL", "2021_T")
        Dim ch4 = Column(Path.Combine(dir, "breakdown.xlsx"), "CH4_TOTAL", "2021_T")
        ' The project is kept beside the output, here the working folder.
        Using z = Ionic.Zip.ZipFile.Read(Path.Combine(dir, "emissions.cop"))
            z.ExtractAll(dir)
        End Using
        Using con As New System.Data.SqlServerCe.SqlCeConnection("Data Source=" & Path.Combine(dir, "copuser.saf"))
            con.Open()
            Dim sql = Function(q As String) CDbl(New System.Data.SqlServerCe.SqlCeCommand(q, con).ExecuteScalar())
            Assert.Equal(8.0, sql("SELECT COUNTRY_ID FROM D_PROJECT"))
            ' 2021 has the input's diesel cars, not the baseline's 150000.
            Assert.Equal(165000.0, sql("SELECT POPULATION FROM E_INPUT_VEHICLES WHERE YEAR = 2021 AND VEH_ID = 3"))
            AssertClose(sql("SELECT SUM(COALESCE(OP_EMISSIONS,0) + COALESCE(PK_EMISSIONS,0) + COALESCE(R_EMISSIONS,0) + COALESCE(H_EMISSIONS,0)) FROM H_EMISSIONS WHERE POLLUTANT_ID = 1 AND YEAR = 2021"), co.Where(Function(x) x.Key <> user).Sum(Function(x) x.Value))
            AssertClose(sql("SELECT SUM(OP_EMISSIONS + PK_EMISSIONS + R_EMISSIONS + H_EMISSIONS) FROM H_ENERGY_BREAKDOWN WHERE POLLUTANT_ID = 6 AND YEAR = 2021"), ch4.Values.Sum())
        End Using
        Assert.Equal(5, co.Count)
        Assert.All(co.Values, Sub(v) Assert.True(v > 0))
        ' The user vehicle: its factor times stock, mean activity and share of each road type.
        AssertClose(12000 * 10000 * (0.00081 * 0.3 + 0.00108 * 0.2 + 0.00045 * 0.3 + 0.00063 * 0.2), co(user))

        ' The same input as JSON gives the same numbers, written as JSON; without evaporation there is no NMVOC_EVAP.
        Batch("-i", example, "-oC", "input.json")
        Batch("-i", "input.json", "-oEF", "emissions.json", "-noevap")
        Dim model = Newtonsoft.Json.JsonConvert.DeserializeObject(Of CopertData)(File.ReadAllText(Path.Combine(dir, "emissions.json")))
        Dim coJson = model.SHEETS.First(Function(s) s.NAME = "CO_TOTAL").YEARS.First(Function(y) y.YEAR = "2021_T").DATA
        Assert.Equal(co.Keys, coJson.Select(Function(d) String.Join("/", d.KEY.Take(4))))
        For Each d In coJson
            AssertClose(co(String.Join("/", d.KEY.Take(4))), d.VALtoDouble.Value)
        Next
        Assert.DoesNotContain(model.SHEETS, Function(s) s.NAME = "NMVOC_EVAP")
    End Sub

    <Fact>
    Public Sub Labels_with_a_trailing_space_are_read_as_the_trimmed_labels()
        ' The user vehicle's EURO label carries a trailing space in every sheet.
        Dim spaced = Path.Combine(dir, "spaced.xlsx")
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(example))
            For Each s In p.Workbook.Worksheets.Where(Function(w) w.Dimension IsNot Nothing)
                For r = 2 To s.Dimension.End.Row
                    If s.Cells(r, 4).Text = "Euro 7" Then s.Cells(r, 4).Value = "Euro 7 "
                Next
            Next
            p.SaveAs(New FileInfo(spaced))
        End Using
        Dim out = Batch("-i", spaced, "-oEF", "emissions.xlsx")
        Assert.Contains("1 custom user vehicle(s)", out)
        AssertClose(12000 * 10000 * (0.00081 * 0.3 + 0.00108 * 0.2 + 0.00045 * 0.3 + 0.00063 * 0.2), Column(Path.Combine(dir, "emissions.xlsx"), "CO_TOTAL", "2021_T")(user))
    End Sub

    <Fact>
    Public Sub Wrong_arguments_print_the_framed_message_and_write_nothing()
        File.WriteAllText(Path.Combine(dir, "notes.txt"), "")
        File.WriteAllText(Path.Combine(dir, "taken.xlsx"), "")
        For Each c In {({"-oEF", "x.xlsx"}, "Cannot find input filepath in command parameters."),
                       ({"-i", "notes.txt", "-oEF", "x.xlsx"}, "Unsupported input file format."),
                       ({"-i", example, "-oEF", "taken.xlsx"}, "Output file already exists."),
                       ({"-i", example, "-oC", "x.xlsm"}, "Input and Convert file file must not be the same type"),
                       ({"-i", example, "-oC", "x.txt"}, "Unsupported convert file format."),
                       ({"-i", example, "-keep"}, "Cannot find any output or convert filepath in command parameters.")}
            Dim out = Batch(c.Item1)
            Assert.True(out.Contains("    ERROR    ") AndAlso out.Contains("*!" & Environment.NewLine & c.Item2), out)
            Assert.EndsWith("Press any key to continue..." & Environment.NewLine, out)
            Assert.Equal(1, exitCode)
        Next
        Assert.Equal({"notes.txt", "taken.xlsx"}, Directory.GetFiles(dir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub
End Class
