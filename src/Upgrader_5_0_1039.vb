''' <summary>
''' Upgrade step that never converts anything: it always throws a warning error and refuses the
''' project.
''' </summary>
Public Class Upgrader_5_0_1039
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        Throw New worker_warning_error("Cannot open project from demo version.")
    End Function

End Class
