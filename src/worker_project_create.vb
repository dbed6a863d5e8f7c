' Creates a new project on a background worker by extracting the bundled copuser.saf archive into
' the working folder and opening it as a SQL CE database. It first checks that no project is open,
' that the run mode is defined and that the working copy can be replaced. It then loads the
' tables, adding the tier 2 tables when asked, keeps the result of dropping constraints and builds
' new project properties. Cancellation is polled between steps, and BackworkerFinished clears the
' shared PROJECT state on error or cancel, or raises Changed on success.
Imports System.ComponentModel
Imports Ionic
Imports Ionic.Zip
Imports System.Data.SqlServerCe


Public Class worker_project_create
    Inherits worker_base

    ''' <summary>
    ''' -1 marks a project created by name, which skips the country lookup.
    ''' </summary>
    Private country_id As Short
    Private country_name As String
    Private run_mode As RUN_MODE
    Private tier_type As TIER_TYPE
    Private entity_label As String
    ''' <summary>
    ''' Creating by id leaves the country name empty.
    ''' </summary>
    Public Sub New(ByVal country_id As Short, ByVal run_mode As RUN_MODE, ByVal tier_type As TIER_TYPE, ByVal entity_label As String)
        MyBase.New("Creating project", True, PROGRES_TYPE.PROJECT_CREATE, "")
        Me.country_id = country_id
        Me.country_name = String.Empty
        Me.run_mode = run_mode
        Me.tier_type = tier_type
        Me.entity_label = entity_label
    End Sub

    ''' <summary>
    ''' Creating by name sets country_id to -1.
    ''' </summary>
    Public Sub New(ByVal country_name As String, ByVal run_mode As RUN_MODE, ByVal tier_type As TIER_TYPE, ByVal entity_label As String)
        MyBase.New("Creating project", True, PROGRES_TYPE.PROJECT_CREATE, "")
        Me.country_id = -1
        Me.country_name = country_name
        Me.run_mode = run_mode
        Me.tier_type = tier_type
        Me.entity_label = entity_label
    End Sub

    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        If PROJECT.is_opened Then Throw New worker_warning_error("A project is already opened.")

        ' Enum.GetValues lists only defined members, so an integer cast to RUN_MODE that matches
        ' none of them is rejected here.
        If Array.IndexOf([Enum].GetValues(GetType(RUN_MODE)), run_mode) < 0 Then
            Throw New worker_warning_error("Please select a valid run mode.")
        End If

        If Not My.Computer.FileSystem.DirectoryExists(VARS.WOKING_PATH) Then My.Computer.FileSystem.CreateDirectory(VARS.WOKING_PATH)
        ' A False from file_delete is read as the file being locked. Both the database file and
        ' its .tmp companion must be removable before extraction overwrites them.
        If Not FILE_FOLD.file_delete(VARS.WOKING_PATH & "\copuser.saf") Then Throw New worker_warning_error("User file is already in use by another user.")
        If Not FILE_FOLD.file_delete(VARS.WOKING_PATH & "\copuser.saf.tmp") Then Throw New worker_warning_error("User file is already in use by another user.")

        If country_id > -1 Then
            If BASE.tA_COUNTRY.Rows.Find(country_id) Is Nothing Then Throw New worker_warning_error("Country code does not exist.")
        End If

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' The archive under the startup folder is never opened as a database. It is extracted over
        ' the working copy, and extraction errors go to the archive's ZipError event.
        Using zip As ZipFile = ZipFile.Read(VARS.STARTUP_PATH & "\copuser.saf")
            zip.ZipErrorAction = ZipErrorAction.InvokeErrorEvent
            zip.ExtractAll(VARS.WOKING_PATH, ExtractExistingFileAction.OverwriteSilently)
        End Using

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' The connection points at the extracted working copy, so every later step edits that
        ' copy.
        DATA_BASE.open_connection(PROJECT.sqlce_con, VARS.WOKING_PATH & "\copuser.saf", "<DATABASE_PASSWORD>")

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        PROJECT.load_tables()

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' Tier 2 tables are loaded only after the base tables, and only for TIER_2.
        If tier_type = TIER_TYPE.TIER_2 Then
            PROJECT.scenario_funcs.load_tier_2_tables()
        End If

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' The value returned by drop_contraints is kept on PROJECT for later use.
        PROJECT.constraint_table = DATA_BASE.drop_contraints(PROJECT.sqlce_con)

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' Exactly one of CountryId (-1) or Name (empty) is meaningful, depending on which
        ' constructor was used.
        PROJECT.properties = New project_properties
        PROJECT.properties.CountryId = country_id
        PROJECT.properties.Name = country_name
        PROJECT.properties.RUN_MODE = run_mode
        PROJECT.properties.TIER_TYPE = tier_type
        PROJECT.properties.EntityLabel = entity_label

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        e.Result = True 'Success

    End Sub

    ''' <summary>
    ''' Any error, including the validation warnings, and any cancellation clear the partly built
    ''' PROJECT.
    ''' </summary>
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            ERROR_LOGGER.LOG(e.Error, "Create project")
            PROJECT.clear()
            ErrorMessage("Error while creating project.", e.Error)
        ElseIf e.Cancelled Then
            PROJECT.clear()
        Else
            PROJECT.Changed()
        End If
    End Sub

End Class
