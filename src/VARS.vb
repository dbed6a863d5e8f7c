' Holds application-wide constants and shared mutable state: names, message text, data file names,
' startup and database paths, version strings, and fields that other classes set and read, such as
' the locked file stream and a background worker. The path and version fields are computed once,
' on first use of the class, from the executable's location and product version.
Imports System.IO

Friend NotInheritable Class VARS
    Friend Const APP_NAME = "COPERT"
#Region "FILE"
    ''' <summary>
    ''' Shared by FILE_FOLD.file_lock and file_unlock; it is non-Nothing while a file is held open
    ''' exclusively.
    ''' </summary>
    Friend Shared file_stream As FileStream
#End Region

#Region "MESSAGES"
    Friend Const MSGBOX_DEMO = "This feature is not available in DEMO VERSION. Please register first."
#End Region

#Region "PASSWORDS"
    Friend Const password_zip$ = ""
    Friend Const password_db$ = "<DB_PASSWORD>"
#End Region

    Friend Const saf_name_app$ = "copapp.saf"
    Friend Const saf_name_user$ = "copuser.saf"
    Friend Const saf_name_user_undo$ = "copuser_trm.dft"
#Region "DIRECTORIES"
    Friend Shared WOKING_PATH$ = ""
    Friend Shared STARTUP_PATH$ = Application.StartupPath
    Friend Shared STARTUP_PATH_RELEASE$ = Application.StartupPath.Replace("\Debug", "\Release")
    ''' <summary>
    ''' Both variants are made by replacing the build folder name in the startup path, and the
    ''' database paths below are built from the Debug form.
    ''' </summary>
    Friend Shared STARTUP_PATH_DEBUG$ = Application.StartupPath.Replace("\Release", "\Debug")

    Friend Shared ReadOnly Property IN_DEBUG_MODE As Boolean
        Get
            Dim ret_val As Boolean = Diagnostics.Debugger.IsAttached
            ' True only when a debugger is attached and the startup path lies in one of two fixed
            ' build folders.
            If Not STARTUP_PATH.Contains("F:\COPERT\COPERT_5\COPERT\COPERT\bin\x64\Debug") And Not STARTUP_PATH.Contains("F:\COPERT\COPERT_5\COPERT\COPERT\bin\Debug") Then ret_val = False
            Return ret_val
        End Get
    End Property

    Friend Shared ReadOnly Property dbAppPath() As String
        Get
            If Environment.Is64BitProcess Then
                ' The 64-bit process climbs five levels instead of four to reach the same
                ' DATABASES folder.
                Return STARTUP_PATH_DEBUG &
                "\..\..\..\..\..\DATABASES\copert_db.sdf"
            Else
                Return STARTUP_PATH_DEBUG &
                "\..\..\..\..\DATABASES\copert_db.sdf"
            End If
        End Get
    End Property
    Friend Shared ReadOnly Property dbUserPath() As String
        Get
            If Environment.Is64BitProcess Then
                Return STARTUP_PATH_DEBUG &
                "\..\..\..\..\..\DATABASES\copert_user.sdf"
            Else
                Return STARTUP_PATH_DEBUG &
                "\..\..\..\..\DATABASES\copert_user.sdf"
            End If
        End Get
    End Property

#End Region

    Friend Shared backworker As System.ComponentModel.BackgroundWorker

#Region "VERSIONS"
    Friend Shared VRS As New Version(Application.ProductVersion)
    ''' <summary>
    ''' Keeps major, minor and build and drops the revision; the display form keeps only major and
    ''' minor.
    ''' </summary>
    Friend Shared COPERT_VERSION_STRING$ = VRS.Major & "." & VRS.Minor & "." & VRS.Build
    Friend Shared COPERT_VERSION_STRING_SHOW$ = VRS.Major & "." & VRS.Minor
#End Region


    Friend Shared MSGBOX_TITLE$ = "COPERT"
    Friend Shared file_extension$ = "cop"
    Friend Shared file_description$ = "COPERT Project File"
    Friend Shared IsConsoleApp As Boolean
    Friend Shared HasConsoleAccess As Boolean

    Friend Shared hash_times As Hashtable
    Friend Const ext = "html"
    Friend Shared MAX_YEAR_COUNT As Byte = 41
    Friend Shared ReadOnly ROUND_DEC As Byte = 3
End Class
