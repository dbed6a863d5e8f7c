' Drives a command-line run: the constructor opens and titles a console, attaches failure and
' completion handlers and validates the arguments. Run then reads the input file, builds a writer
' for each requested output, prints a summary, and either configures and calculates a project over
' every imported year or, when only conversion is asked for, goes straight to the project's
' completion step. ProcessFinished, subscribed to the shared PROJECT's finished event, writes the
' converted input and rebuilds each requested export file before exiting. TerminateApp ends the
' process with code 0, or with code 1 after showing an error.
Option Explicit On
Option Strict On
Option Infer Off

Public Class BatchRun

    ''' <summary>
    ''' Parsed command-line arguments, created once in the constructor after the handlers are
    ''' attached and read throughout Run.
    ''' </summary>
    Private ReadOnly argsInputs As ArgsInputs
    ''' <summary>
    ''' Reader for the input file, chosen by its path type; each exporter is built around this
    ''' instance.
    ''' </summary>
    Private importer As ImporterAbstract = Nothing
    ''' <summary>
    ''' Writers for the converted input, the emissions table and the energy breakdown; any of them
    ''' may stay Nothing, which switches that output off.
    ''' </summary>
    Private exporterConvert As ExporterAbstract
    Private exporterFactors As ExporterAbstract
    Private exporterBreakdown As ExporterAbstract

    ''' <summary>
    ''' Order matters: the console is allocated before anything is written, and the handlers are
    ''' attached before the arguments are checked, so an exception during checking is still reported
    ''' by them.
    ''' </summary>
    Public Sub New()

        'Show console
        My.ConsoleMethods.AllocConsole()
        My.ConsoleMethods.SetClosingHandler()

        HasConsoleAccess = My.ConsoleMethods.GetConsoleAccess()

        ' Console.Clear throws when there is no usable console, so it runs only when access was
        ' confirmed.
        If HasConsoleAccess Then Console.Clear()

        Console.Title = "COPERT v." & COPERT_VERSION_STRING_SHOW & " CLI"

        Console.WriteLine("====================================================")
        Console.WriteLine("======" & PadCenter(Console.Title, 40, CChar(" ")) & "======")
        Console.WriteLine("======     PLEASE DO NOT CLOSE THIS WINDOW    ======")
        Console.WriteLine("====================================================")
        Console.WriteLine(" ")
        Console.WriteLine("Loading base tables . . .")
        Console.WriteLine(" ")

        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf UnhandledException
        AddHandler Application.ThreadException, AddressOf ThreadException
        AddHandler PROJECT.eventProcessFinished, AddressOf ProcessFinished

        Me.argsInputs = New ArgsInputs

        ' CheckInputs returns an empty string when the arguments are usable; any other text is
        ' shown as an error and ends the process with code 1.
        Dim message As String = Me.argsInputs.CheckInputs()
        If Not String.IsNullOrEmpty(message) Then TerminateApp(message)

        ' The title is extended only after validation, so it names the file the run will read.
        Console.Title = "COPERT v." & COPERT_VERSION_STRING_SHOW & " CLI - " & IO.Path.GetFileName(Me.argsInputs.InputFile)

    End Sub


    ''' <summary>
    ''' Run does not exit by itself; the process ends in TerminateApp, reached through
    ''' ProcessFinished or an error handler.
    ''' </summary>
    Public Sub Run()

        Console.WriteLine("Reading input file . . .")
        Console.WriteLine(" ")

        If Me.argsInputs.GetPathType(Me.argsInputs.InputFile) = EXPIMP_TYPE.XLSX Then
            Me.importer = New ImporterXLSX(Me.argsInputs.InputFile)
        ElseIf Me.argsInputs.GetPathType(Me.argsInputs.InputFile) = EXPIMP_TYPE.JSON Then
            Me.importer = New ImporterJSON(Me.argsInputs.InputFile)
        End If

        ' Init must run before any exporter is built and before Years, the sheet lists and the
        ' vehicle IDs are read below.
        Me.importer.Init()

        ' The same type test picks a writer for each output; a path of neither type leaves that
        ' exporter Nothing, so the output is skipped.
        If Me.argsInputs.GetPathType(Me.argsInputs.ConvertFile) = EXPIMP_TYPE.XLSX Then
            Me.exporterConvert = New ExporterXLSX(Me.argsInputs.ConvertFile, Me.importer)
        ElseIf Me.argsInputs.GetPathType(Me.argsInputs.ConvertFile) = EXPIMP_TYPE.JSON Then
            Me.exporterConvert = New ExporterJSON(Me.argsInputs.ConvertFile, Me.importer)
        End If

        If Me.argsInputs.GetPathType(Me.argsInputs.OutputFileFactors) = EXPIMP_TYPE.XLSX Then
            Me.exporterFactors = New ExporterXLSX(Me.argsInputs.OutputFileFactors, Me.importer)
        ElseIf Me.argsInputs.GetPathType(Me.argsInputs.OutputFileFactors) = EXPIMP_TYPE.JSON Then
            Me.exporterFactors = New ExporterJSON(Me.argsInputs.OutputFileFactors, Me.importer)
        End If

        If Me.argsInputs.GetPathType(Me.argsInputs.OutputFileBreakdown) = EXPIMP_TYPE.XLSX Then
            Me.exporterBreakdown = New ExporterXLSX(Me.argsInputs.OutputFileBreakdown, Me.importer)
        ElseIf Me.argsInputs.GetPathType(Me.argsInputs.OutputFileBreakdown) = EXPIMP_TYPE.JSON Then
            Me.exporterBreakdown = New ExporterJSON(Me.argsInputs.OutputFileBreakdown, Me.importer)
        End If

        '---------------------------------------------
        Console.WriteLine(" ")
        Console.WriteLine(" ")

        Console.WriteLine("--------------------------------")
        Console.WriteLine("----  Import file analysis  ----")
        Console.WriteLine("--------------------------------")
        Console.WriteLine("Input filename  : " & Me.argsInputs.InputFile)

        ' A calculation is needed when either the emissions or the breakdown output was requested;
        ' conversion alone needs none.
        If Not Me.exporterFactors Is Nothing OrElse Not Me.exporterBreakdown Is Nothing Then

            If Not String.IsNullOrEmpty(Me.argsInputs.OutputFileFactors) Then Console.WriteLine("Output Emissions filename : " & Me.argsInputs.OutputFileFactors)
            If Not String.IsNullOrEmpty(Me.argsInputs.OutputFileBreakdown) Then Console.WriteLine("Output Breakdown filename : " & Me.argsInputs.OutputFileBreakdown)

            Console.WriteLine("Run COPERT      : YES")
            Console.WriteLine("Keep *.cop file : " + If(Me.argsInputs.KeepCopFile, "YES", "NO"))
            Console.WriteLine("Evaporation Run : " + If(Me.argsInputs.NoEvapCalc, "NO", "YES"))
        End If

        If Not Me.exporterConvert Is Nothing Then

            Console.WriteLine("Convert Input   : YES")

        End If

        ' The country name is printed only when the given ID is a key of the country table.
        If Not BASE.tA_COUNTRY.Rows.Find(Me.argsInputs.CountryId) Is Nothing Then
            Console.WriteLine("Country         : " + BASE.tA_COUNTRY.Rows.Find(Me.argsInputs.CountryId)("NAME").ToString())
        End If

        Console.WriteLine(" ")
        Console.WriteLine(Me.importer.Years.Count.ToString() + " valid years. [" + String.Join(", ", Me.importer.Years) + "]")
        Console.WriteLine(" ")
        Console.WriteLine(Me.importer.ImportedSheetsBase.Count.ToString() + " COPERT import data sheet(s).")
        ' Vehicle IDs are grouped per key, so they are flattened and deduplicated; a vehicle
        ' listed under three years counts once.
        Console.WriteLine(Me.importer.VehIDsBase.SelectMany(Function(x) x.Value).Distinct().Count().ToString() + " COPERT vehicle(s)")
        Console.WriteLine(" ")
        Console.WriteLine(Me.importer.ImportedSheetsUser.Count.ToString() + " custom import data sheet(s).")
        Console.WriteLine(Me.importer.VehIDsUser.SelectMany(Function(x) x.Value).Distinct().Count().ToString() + " custom user vehicle(s)")
        Console.WriteLine("--------------------------------")


        '---------------------------------------------
        If Not Me.exporterFactors Is Nothing OrElse Not Me.exporterBreakdown Is Nothing Then

            Console.WriteLine(" ")
            Console.WriteLine(" ")
            Console.WriteLine("Running scenario . . .")
            Console.WriteLine(" ")

            PROGRESS.Reset()

            ' An ID missing from the country table falls back to a fixed country ID instead of
            ' failing.
            If Not BASE.tA_COUNTRY.Rows.Find(Me.argsInputs.CountryId) Is Nothing Then
                PROJECT.create(Me.argsInputs.CountryId, RUN_MODE.YEAR, TIER_TYPE.TIER_3, "Year")
            Else
                PROJECT.create(Convert.ToInt16(117), RUN_MODE.YEAR, TIER_TYPE.TIER_3, "Year")
            End If

            ' All imported years are added in one call before the loop below selects them one by
            ' one.
            PROJECT.year_funcs.Add(Me.importer.Years.ToArray(), -1S)

            ' For each year: select it, apply the evaporation flag, then select that year's base
            ' vehicles, so VehIDsBase needs an entry for every year in Years.
            For Each year As Short In Me.importer.Years

                PROJECT.year_funcs.Selects(year, True)

                PROJECT.year_funcs.change_flags(Me.argsInputs.NoEvapCalc)

                PROJECT.vehicle_funcs.select_vehicles(Me.importer.VehIDsBase(year).ToArray(), False, True)

            Next

            ' The base data sheets for all years are imported from the file built by
            ' ConstructActualImportFile, as an Excel 2010 table.
            Dim worker As New worker_table_import_years(Me.importer.Years.ToArray(), Me.importer.ImportedSheetsBase.ToArray())
            worker.file_path = Me.importer.ConstructActualImportFile()
            worker.file_type_table = EXPORT_TABLE_TYPE.EXCEL_2010
            worker.Init()

            ' After the import, the last imported year is selected again.
            Dim worker_yr As New worker_year_reselect(Me.importer.Years.Last())
            worker_yr.Init()

            ' Calculation goes year by year, each year selected first, with the fuel balance
            ' computed before the year itself.
            For Each year As Short In Me.importer.Years

                PROJECT.year_funcs.Selects(year, True)

                PROJECT.calc_fuel_balanced()

                PROJECT.calc_year()

            Next

            Dim factors As worker_table_export_years
            Dim selectedPollutants() As Short
            ' Every pollutant except ID 4 is exported, ordered by name.
            If Not Me.exporterFactors Is Nothing Then

                selectedPollutants = BASE.tA_POLLUTANT.Select("POLLUTANT_ID <> 4", "NAME ASC").Cast(Of DataRow)().Select(Function(x) Convert.ToInt16(x("POLLUTANT_ID"))).ToArray()

                factors = New worker_table_export_years(
                                        EXPORT_TYPE.EMISSIONS,
                                        Me.importer.Years.ToArray(),
                                        selectedPollutants)

                ' The worker writes to GetRealExportPath; ProcessFinished later checks that this
                ' same path exists and builds the final file from it.
                factors.file_path = Me.exporterFactors.GetRealExportPath()
                factors.file_type_table = EXPORT_TABLE_TYPE.EXCEL_2010
                factors.Init()

            End If

            Dim breakdown As worker_table_export_years
            If Not Me.exporterBreakdown Is Nothing Then

                ' Builds a filter such as POLLUTANT_ID IN (a,b,c,d) from the four enum members;
                ' CStr yields each member's numeric value, which Short.Parse turns back into an
                ' ID.
                selectedPollutants = BASE.tA_POLLUTANT.Select("POLLUTANT_ID IN (" + String.Join(",", New List(Of POLLUTANTS)({
                                                                                                               POLLUTANTS.EC,
                                                                                                               POLLUTANTS.CO2,
                                                                                                               POLLUTANTS.CH4,
                                                                                                               POLLUTANTS.N2O
                                                                                                               }).ConvertAll(Function(a As POLLUTANTS) As Short
                                                                                                                                 Return Short.Parse(CStr(a))
                                                                                                                             End Function)) + ")", "NAME ASC").Cast(Of DataRow)().Select(Function(x) Convert.ToInt16(x("POLLUTANT_ID"))).ToArray()

                ' The two single-element arrays each hold &H7FFF, the largest Short value.
                breakdown = New worker_table_export_years(
                    EXPORT_TYPE.ENERGY_BREAKDOWN,
                    Me.importer.Years.ToArray(),
                    selectedPollutants,
                    New Short() {&H7FFFS},
                    New Short() {&H7FFFS})
                breakdown.file_path = Me.exporterBreakdown.GetRealExportPath()
                breakdown.file_type_table = EXPORT_TABLE_TYPE.EXCEL_2010
                breakdown.Init()

            End If


            ' The project is saved as a .cop file only when the arguments ask to keep it.
            If Me.argsInputs.KeepCopFile Then PROJECT.save_as(Me.argsInputs.CopOutputFile)
        Else
            Console.WriteLine(" ")
            Console.WriteLine(" ")
            Console.WriteLine("Converting input file . . .")
            Console.WriteLine(" ")

            ' With nothing to calculate, Run goes straight to the project's completion step; the
            ' conversion itself is written in ProcessFinished.
            PROJECT.ProcessFinished()
        End If

    End Sub

    ''' <summary>
    ''' Writes the converted input, then for each requested output checks that the intermediate
    ''' export exists, builds the final file and disposes its exporter, and finally exits with code
    ''' 0.
    ''' </summary>
    Private Sub ProcessFinished(sender As Object, e As copert_event_args)

        Console.WriteLine(" ")
        Console.WriteLine(" ")
        Console.WriteLine("Finishing and closing . . .")

        If Not Me.exporterConvert Is Nothing Then
            Me.exporterConvert.SaveInput()
            Me.exporterConvert.Dispose()
        End If

        If Not Me.exporterFactors Is Nothing Then
            ' A missing intermediate file ends the process with code 1 before any later output is
            ' written.
            If Not My.Computer.FileSystem.FileExists(Me.exporterFactors.GetRealExportPath()) Then
                TerminateApp("Cannot find original COPERT export file.")
            End If
            ' Only the emissions output receives the user's own vehicles; the breakdown file is
            ' rebuilt without them.
            Me.exporterFactors.AddUserVehicles()
            Me.exporterFactors.ConstructExportFile()
            Me.exporterFactors.Dispose()
        End If

        If Not Me.exporterBreakdown Is Nothing Then
            If Not My.Computer.FileSystem.FileExists(Me.exporterBreakdown.GetRealExportPath()) Then
                TerminateApp("Cannot find original COPERT export file.")
            End If
            Me.exporterBreakdown.ConstructExportFile()
            Me.exporterBreakdown.Dispose()
        End If

        TerminateApp()
    End Sub

    ''' <summary>
    ''' Every exit of this class goes through here; an error text is framed and shown before the
    ''' process ends.
    ''' </summary>
    Private Sub TerminateApp(Optional erroMsg As String = "")
        If Not String.IsNullOrEmpty(erroMsg) Then

            Console.WriteLine()
            Console.WriteLine("!******************************************************************!")
            Console.WriteLine("!************************    ERROR    *****************************!")
            Console.WriteLine("!******************************************************************!")
            Console.WriteLine(erroMsg)
            Console.WriteLine("!******************************************************************!")
            Console.WriteLine()
            Console.WriteLine("Press any key to continue...")

            ' Reading a line keeps the error on screen until the user responds, so it can be read
            ' before the console closes.
            Dim userInput As String = Console.ReadLine()

        End If

        ' The exit code is 1 after an error message, otherwise 0.
        Environment.Exit(If(String.IsNullOrEmpty(erroMsg), 0, 1))
        Process.GetCurrentProcess().Kill()

    End Sub

    ''' <summary>
    ''' Logs the exception, asks a running background worker to cancel, then exits with the message,
    ''' exception type, declaring class and method; an exception object that is not an Exception
    ''' skips this and gets the generic message.
    ''' </summary>
    Private Sub UnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception = TryCast(e.ExceptionObject, Exception)

        If Not ex Is Nothing Then
            Dim site As Reflection.MethodBase = ex.TargetSite
            Dim methodName As String = site.Name
            Dim className As String = site.DeclaringType.FullName

            ERROR_LOGGER.LOG(ex, "General load error B")

            ' Cancellation is requested only when the worker is running and allows it, since
            ' CancelAsync throws when the worker does not support cancellation.
            If Not backworker Is Nothing AndAlso backworker.IsBusy AndAlso backworker.WorkerSupportsCancellation Then
                backworker.CancelAsync()
            End If

            TerminateApp(ex.Message & vbCrLf & ex.GetType().ToString() & vbCrLf & vbCrLf & className & vbCrLf & methodName)

        End If

        TerminateApp("General load error B")
    End Sub

    ''' <summary>
    ''' Handles exceptions raised on the UI thread the same way, calling CloseSpash first when the
    ''' application loader exists.
    ''' </summary>
    Private Sub ThreadException(sender As Object, e As Threading.ThreadExceptionEventArgs)
        Dim ex As Exception = e.Exception
        If Not My.Application.appLoader Is Nothing Then
            My.Application.appLoader.CloseSpash()
        End If
        If Not ex Is Nothing Then
            Dim site As Reflection.MethodBase = ex.TargetSite
            Dim methodName As String = site.Name
            Dim className As String = site.DeclaringType.FullName

            ERROR_LOGGER.LOG(ex, "General load error A")

            If Not backworker Is Nothing AndAlso backworker.IsBusy AndAlso backworker.WorkerSupportsCancellation Then
                backworker.CancelAsync()
            End If

            TerminateApp(ex.Message & vbCrLf & ex.GetType().ToString() & vbCrLf & vbCrLf & className & vbCrLf & methodName)
        End If

        TerminateApp("General load error B")
    End Sub

End Class
