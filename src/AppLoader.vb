Imports DevExpress.XtraEditors

Friend NotInheritable Class AppLoader
    Private ReadOnly splashHandler As SplashHandler
    Private ReadOnly spashThread As Threading.Thread

    Friend Sub SplashThreadFunc()
        splashHandler.Load()
    End Sub

    Public Sub New()
        Try
            VARS.WOKING_PATH = GetWorkingDir()

            PROGRESS.Reset()
            PROGRESS.Status = "Loading base tables"
            ' splashHandler is still Nothing here, so TableLoadedBase only counts tables and
            ' does not touch the splash screen.
            AddHandler DATA_BASE.event_table_load, AddressOf TableLoadedBase
            BASE.tableCount = 0
            ' The WHERE 1 = 0 filter loads no rows, so this pass only raises one load event
            ' per base table, which is needed to size the progress bar before the real load.
            BASE.load_tables(" WHERE 1 = 0 ")
            RemoveHandler DATA_BASE.event_table_load, AddressOf TableLoadedBase
            PROGRESS.Max = BASE.tableCount + 5
            If VARS.IN_DEBUG_MODE Then PROGRESS.Max += 2L

            splashHandler = New SplashHandler()
            If Not VARS.IsConsoleApp Then
                spashThread = New Threading.Thread(AddressOf SplashThreadFunc)
                ' The splash runs WinForms UI on its own thread, which needs a single-threaded
                ' apartment.
                spashThread.SetApartmentState(Threading.ApartmentState.STA)
                spashThread.Start()
            End If

            splashHandler.SetText("Initializing")
            If Not My.Computer.FileSystem.DirectoryExists(VARS.WOKING_PATH) Then My.Computer.FileSystem.CreateDirectory(VARS.WOKING_PATH)

            splashHandler.SetText("Validating license")

            FILE_FOLD.folder_delete_ext(VARS.WOKING_PATH & "\", "*.tmp")
            FILE_FOLD.folder_delete_ext(VARS.WOKING_PATH & "\", "*.cop")
            FILE_FOLD.folder_delete_ext(VARS.WOKING_PATH & "\", "*.xlsx")
            FILE_FOLD.folder_delete_ext(VARS.WOKING_PATH & "\", "*.xls")
            FILE_FOLD.folder_delete_ext(VARS.WOKING_PATH & "\", "*.csv")

            If VARS.IN_DEBUG_MODE Then
                FILE_FOLD.folder_delete_ext(VARS.STARTUP_PATH_DEBUG & "\", "*.tmp")
                FILE_FOLD.folder_delete_ext(VARS.STARTUP_PATH_RELEASE & "\", "*.tmp")

                'Move app database
                splashHandler.SetText("Debug mode" & vbCrLf & "Compressing baseline database")
                FILE_FOLD.file_delete(VARS.STARTUP_PATH_DEBUG & "\copapp.saf")
                FILE_FOLD.file_delete(VARS.STARTUP_PATH_RELEASE & "\copapp.saf")
                Using zf = New Ionic.Zip.ZipFile(VARS.STARTUP_PATH_DEBUG & "\copapp.saf")
                    zf.CompressionLevel = Ionic.Zlib.CompressionLevel.None
                    zf.UseZip64WhenSaving = Ionic.Zip.Zip64Option.AsNecessary
                    zf.ZipErrorAction = Ionic.Zip.ZipErrorAction.InvokeErrorEvent
                    ' -1 turns off parallel deflate.
                    zf.ParallelDeflateThreshold = -1L

                    Dim ent = zf.AddFile(VARS.dbAppPath, "/")
                    ' The entry name is fixed so that the "name = copapp.saf" selection on
                    ' start-up matches whatever dbAppPath is called.
                    ent.FileName = "copapp.saf"

                    zf.Save(VARS.STARTUP_PATH_DEBUG & "\copapp.saf")

                    System.IO.Directory.CreateDirectory(VARS.STARTUP_PATH_RELEASE & "\")
                    ' File.Copy does not overwrite, which is why the release copy is deleted
                    ' first.
                    System.IO.File.Copy(VARS.STARTUP_PATH_DEBUG & "\copapp.saf", VARS.STARTUP_PATH_RELEASE & "\copapp.saf")
                End Using

                'Move alternative database
                splashHandler.SetText("Debug mode" & vbCrLf & "Compressing user database")
                FILE_FOLD.file_delete(VARS.STARTUP_PATH_DEBUG & "\copuser.saf")
                FILE_FOLD.file_delete(VARS.STARTUP_PATH_RELEASE & "\copuser.saf")
                Using zf = New Ionic.Zip.ZipFile(VARS.STARTUP_PATH_DEBUG & "\copuser.saf")
                    zf.CompressionLevel = Ionic.Zlib.CompressionLevel.None
                    ' With Never, saving throws if the user database needs Zip64 extensions.
                    zf.UseZip64WhenSaving = Ionic.Zip.Zip64Option.Never
                    zf.ZipErrorAction = Ionic.Zip.ZipErrorAction.InvokeErrorEvent
                    zf.ParallelDeflateThreshold = -1L

                    Dim ent = zf.AddFile(VARS.dbUserPath, "/")
                    ent.FileName = "copuser.saf"

                    zf.Save(VARS.STARTUP_PATH_DEBUG & "\copuser.saf")

                    System.IO.Directory.CreateDirectory(VARS.STARTUP_PATH_RELEASE & "\")
                    System.IO.File.Copy(VARS.STARTUP_PATH_DEBUG & "\copuser.saf", VARS.STARTUP_PATH_RELEASE & "\copuser.saf")
                End Using
            End If

            splashHandler.SetText("Loading baseline database")
            ' A delete that fails is taken to mean another instance holds the file open.
            If Not FILE_FOLD.file_delete(VARS.WOKING_PATH & "\copapp.saf") Then Throw New Exception("Application is already in use by another user.")
            If Not FILE_FOLD.file_delete(VARS.WOKING_PATH & "\copapp.saf.tmp") Then Throw New Exception("Application is already in use from another user.")

            Using zip = Ionic.Zip.ZipFile.Read(VARS.STARTUP_PATH & "\copapp.saf")
                zip.ZipErrorAction = Ionic.Zip.ZipErrorAction.InvokeErrorEvent
                zip.ExtractSelectedEntries("name = copapp.saf", "\", VARS.WOKING_PATH & "\", Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
            End Using
            ' Extraction that matches no entry does not raise, so the file's presence is
            ' checked directly.
            If Not My.Computer.FileSystem.FileExists(VARS.WOKING_PATH & "\copapp.saf") Then Throw New Exception("Missing sibapp file.")

            DATA_BASE.open_connection(BASE.sqlce_con, VARS.WOKING_PATH & "\copapp.saf", "DB_PASSWORD_PLACEHOLDER")

            splashHandler.SetText("Creating default tables")
            BASE.load_name_tables()

            ' splashHandler is now set, so TableLoadedBase shows the table name on the splash
            ' screen and no longer increments BASE.tableCount.
            AddHandler DATA_BASE.event_table_load, AddressOf TableLoadedBase
            BASE.tableCount = 0
            BASE.load_tables("")
            RemoveHandler DATA_BASE.event_table_load, AddressOf TableLoadedBase

            AddHandler DATA_BASE.event_table_load, AddressOf TableLoadedProject
            PROJECT.tableCount = 0
            PROJECT.load_tables()
            RemoveHandler DATA_BASE.event_table_load, AddressOf TableLoadedProject

            splashHandler.SetText("Loading main form")
            PREFERENCES.read_from_xml()
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "General load error")
            ' The splash is closed first so the error box is not left behind it.
            CloseSpash()
            XtraMessageBox.Show("General Error" & vbCrLf & ex.Message, VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            FUNCS.end_app()
        End Try
    End Sub

    Private Sub TableLoadedBaseProgress(sender As Object, e As copert_event_args)
        BASE.tableCount += 1
    End Sub

    Private Sub TableLoadedBase(sender As Object, e As copert_event_args)
        If splashHandler Is Nothing Then
            BASE.tableCount += 1
        Else
            ' Drops the first two characters and turns underscores into spaces, so
            ' "T_FUEL_PARAMS" shows as "FUEL PARAMETERS"; a message shorter than two
            ' characters throws here.
            Dim status As String = e.event_message.Replace("_", " ").Substring(2)
            status = status.Replace("PARAMS", "PARAMETERS")
            splashHandler.SetText("INITIALISING " & status)
        End If
    End Sub

    Private Sub TableLoadedProject(sender As Object, e As copert_event_args)
        PROJECT.tableCount += 1
    End Sub

    Friend Sub CloseSpash()
        ' Nothing when the failure happened before the splash was created.
        If splashHandler Is Nothing Then Exit Sub
        splashHandler.CloseSpash()
    End Sub

    Private Function GetWorkingDir() As String
        Dim lCurrentUTCTime As Long

        'create user folder if it does not exist
        Dim user_folder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\COPERT\"
        FILE_FOLD.create_path_of_file(user_folder & "errlog.txt", True)

        'delete old user folders
        For Each d In System.IO.Directory.GetDirectories(user_folder)
            ' Only folders named by a millisecond Unix timestamp take part; other folders
            ' stay. An out-of-range number throws and ends start-up through the catch below.
            If Long.TryParse(System.IO.Path.GetFileName(d), lCurrentUTCTime) Then
                Dim folderTime = DateTimeOffset.FromUnixTimeMilliseconds(lCurrentUTCTime).DateTime
                Dim td = DateTime.Now - folderTime.ToLocalTime
                ' Session folders older than seven days are removed.
                If td.TotalDays > 7 Then
                    FILE_FOLD.folder_delete(d, False)
                End If
            End If
        Next

        For Each f In System.IO.Directory.GetFiles(user_folder)
            ' Every loose file in the user folder except settings.xml and errlog.txt is
            ' deleted.
            If Not System.IO.Path.GetFileName(f).Equals("settings.xml") And Not System.IO.Path.GetFileName(f).Equals("errlog.txt") Then FILE_FOLD.file_delete(f)
        Next

        'create new working folder
        Dim t = TimeZoneInfo.ConvertTimeToUtc(DateTime.Now) - New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
        lCurrentUTCTime = Convert.ToInt64(t.TotalMilliseconds)
        ' The folder itself is only created later, in the constructor.
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\COPERT\" & (lCurrentUTCTime).ToString
    End Function

End Class
