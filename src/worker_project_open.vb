''' <summary>
''' Opens a project archive on a background worker: it checks the chosen file, removes the old
''' working database files, extracts the archive into the working folder, then opens, upgrades and
''' loads the database into the shared PROJECT object. BackworkerDoWork polls for cancellation
''' between steps. BackworkerFinished either clears PROJECT after an error or a cancel, or locks the
''' file and records it as the save path. The autorun flags are read only at finish, so they must be
''' set before the worker completes.
''' </summary>
Public Class worker_project_open
    Inherits worker_base
#Region "Variables"
    Private file_path As String
    Private zip_progress As Integer
    Private autorun As Boolean
    Private autorunfuel As Boolean
    Private resetEvent As System.Threading.AutoResetEvent
#End Region
#Region "Constructors"
    Sub New(ByVal file_path_in As String)
        MyBase.New("Opening file", True, PROGRES_TYPE.PROJECT_OPEN, file_path_in)
        file_path = file_path_in
        resetEvent = Nothing
        autorun = False
    End Sub
#End Region
#Region "Backworker"
    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ProgVal += 1
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If
        ' Each check throws worker_warning_error, which BackworkerFinished logs and shows; the
        ' empty path is tested first so FileExists never receives it.
        If file_path = "" Then Throw New worker_warning_error("Cannot find selected file.")
        If Not My.Computer.FileSystem.FileExists(file_path) Then Throw New worker_warning_error("Cannot find selected file.")
        If Not is_copert_filename(file_path) Then Throw New worker_warning_error("Please select a proper COPERT filename.")
        If file_is_inuse(file_path) Then Throw New worker_warning_error("File is already in use by another program.")

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        If Not My.Computer.FileSystem.DirectoryExists(WOKING_PATH) Then My.Computer.FileSystem.CreateDirectory(WOKING_PATH)
        ' Stale copies of the working database and its .tmp file are removed so nothing from an
        ' earlier project mixes with the extracted one; a failed delete aborts the open.
        If Not file_delete(WOKING_PATH & "\copuser.saf") Then Throw New System.Exception("Error while deleting temp databases." & vbCrLf & "Please try again.")
        If Not file_delete(WOKING_PATH & "\copuser.saf" & ".tmp") Then Throw New System.Exception("Error while deleting temp database." & vbCrLf & "Please try again.")
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(file_path)
            For Each entry As Ionic.Zip.ZipEntry In zip.Entries
                ' Every entry is checked before anything is extracted, so one entry whose path
                ' resolves outside the working folder rejects the whole archive.
                If Not entry_in_folder(WOKING_PATH, entry.FileName) Then Throw New worker_warning_error("Please select a proper COPERT filename.")
            Next
            zip.ZipErrorAction = Ionic.Zip.ZipErrorAction.InvokeErrorEvent
            AddHandler zip.ExtractProgress, AddressOf progress_progress
            zip.ExtractAll(WOKING_PATH, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
        End Using

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        open_connection(PROJECT.sqlce_con, WOKING_PATH + "\copuser.saf", "<database-password>")
        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        PROJECT.tD_PROJECT = get_datatable("SELECT D_PROJECT.* FROM D_PROJECT", PROJECT.sqlce_con, "D_PROJECT", Nothing, True)
        PROJECT.properties = New project_properties

        ' The upgrade works on the opened database, so D_PROJECT and the properties are read again
        ' and the version check sees the upgraded values.
        PROJECT.scenario_funcs.UpgradeToLatest(PROJECT.properties.CopertVersion)

        PROJECT.tD_PROJECT = get_datatable("SELECT D_PROJECT.* FROM D_PROJECT", PROJECT.sqlce_con, "D_PROJECT", Nothing, True)
        PROJECT.properties = New project_properties

        If PROJECT.scenario_funcs.IsOlderVersion(PROJECT.properties.CopertVersion) Then
            Throw New worker_warning_error("Cannot open project from earlier version.")
        End If
        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If
        ' Properties are rebuilt once more after load_tables has refreshed the project tables.
        PROJECT.load_tables()
        PROJECT.properties = New project_properties

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        ' Constraints stay dropped while the project is open; the returned table lets the save
        ' worker restore them with add_contraints before compacting.
        PROJECT.constraint_table = drop_contraints(PROJECT.sqlce_con)

        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        e.Result = True
    End Sub
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If Not (e.Error Is Nothing) Then
            ERROR_LOGGER.LOG(e.Error, "Open project")
            PROJECT.clear()
            ' A wrong-password zip error is shown to the user as a project from an earlier
            ' version, not as the raw exception.
            If TypeOf e.Error Is Ionic.Zip.BadPasswordException Then
                ErrorMessage("Error while opening project.", New worker_warning_error("Cannot open project from earlier version."))
            Else
                ErrorMessage("Error while opening project.", e.Error)
            End If
        ElseIf e.Cancelled Then
            PROJECT.clear()
        Else
            ' Only a fully opened project locks the file and enters it as save path, last path and
            ' recent-files item.
            file_lock(file_path)
            PROJECT.save_path = file_path
            last_path = file_path
            SETTINGS.add_mru_item(file_path)
        End If
        If autorun Then PROJECT.calc_all_years_autorun(file_path, autorunfuel)
    End Sub
    Private Sub progress_progress(sender As Object, e As Ionic.Zip.ExtractProgressEventArgs)
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If
        Dim _ok As Boolean = True
        ' Resetting at each new entry keeps the finished entry's units in ProgVal and starts the
        ' next entry from zero.
        If e.EventType = Ionic.Zip.ZipProgressEventType.Extracting_BeforeExtractEntry Then zip_progress = 0
        If e.BytesTransferred > 0 Then
            ProgVal -= zip_progress
            ' The entry's previous value is subtracted before the new one is added, so ProgVal
            ' holds only the latest figure; bytes are scaled by the compression ratio and divided
            ' by 10000. Example: 100000 of 200000 uncompressed bytes with CompressedSize 100000
            ' gives ceiling(0.5*100000/10000) = 5.
            zip_progress = Math.Ceiling(e.BytesTransferred / e.CurrentEntry.UncompressedSize * e.CurrentEntry.CompressedSize / 10000)
            ProgVal += zip_progress
        End If
    End Sub
#End Region

    Private Shared Function entry_in_folder(ByVal base_path As String, ByVal entry_name As String) As Boolean
        ' The root always ends in one separator, so a sibling folder such as C:\work2 cannot pass
        ' a prefix test against C:\work.
        Dim root As String = System.IO.Path.GetFullPath(base_path).TrimEnd("\"c, "/"c) & System.IO.Path.DirectorySeparatorChar
        Dim name As String = entry_name.Replace("\", "/").TrimStart("/"c)
        ' GetFullPath resolves .. segments; with root C:\work\, the entry ../x.saf becomes
        ' C:\x.saf and fails the case-insensitive prefix test.
        Dim target As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(root, name))
        Return target.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub setAutorun(ByVal autorun As Boolean)
        Me.autorun = autorun
    End Sub

    Public Sub setAutorunFuelBalance(ByVal autorunfuel As Boolean)
        Me.autorunfuel = autorunfuel
    End Sub

    Public Sub wait(ByVal resetEvent As System.Threading.AutoResetEvent)
        Me.resetEvent = resetEvent
    End Sub
End Class
