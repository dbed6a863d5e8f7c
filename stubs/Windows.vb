' Stand-ins for Windows-only pieces that no registry serves: ADOX (the Access catalog), the
' Windows API Code Pack (taskbar progress: not supported here) and the Windows Installer object.
Namespace ADOX
    ''' <summary>Plain stand-in: Access databases (Jet) do not exist here.</summary>
    Public Class Catalog
        Public Function Create(connectionString As String) As Object
            Throw New PlatformNotSupportedException("Access databases (Jet) are not available on this system.")
        End Function
    End Class
End Namespace

Namespace Microsoft.WindowsAPICodePack.Taskbar
    Public Enum TaskbarProgressBarState
        NoProgress = 0
        Indeterminate = 1
        Normal = 2
    End Enum

    ''' <summary>The taskbar progress of Windows 7 and later: not supported here.</summary>
    Public Class TaskbarManager
        Public Shared ReadOnly Property IsPlatformSupported As Boolean = False
        Public Shared ReadOnly Property Instance As New TaskbarManager()
        Public Sub SetProgressValue(currentValue As Integer, maximumValue As Integer)
        End Sub
        Public Sub SetProgressState(state As TaskbarProgressBarState)
        End Sub
    End Class
End Namespace

Namespace WindowsInstaller
    Public Interface Record
        Default ReadOnly Property StringData(field As Integer) As String
    End Interface
    Public Interface View
        Sub Execute(Optional params As Record = Nothing)
        Function Fetch() As Record
        Sub Close()
    End Interface
    Public Interface Database
        Function OpenView(sql As String) As View
    End Interface
    Public Interface Installer
        Function OpenDatabase(path As String, openMode As Object) As Database
    End Interface
End Namespace
