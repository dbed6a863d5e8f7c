''' <summary>
''' Upgrade step with no data changes: it stamps the project as 5.0.1067 and returns that version.
''' </summary>
Public Class Upgrader_5_0_1067
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        Dim returnVersionObj As New VersionObj("5.0.1067")
        SetEqualVersion(returnVersionObj.VerString)
        Return returnVersionObj
    End Function

End Class
