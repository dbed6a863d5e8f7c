''' <summary>
''' Records 5.4.36 as the database version through SetEqualVersion and returns it, without changing
''' any table.
''' </summary>
Public Class Upgrader_5_4_36
    Inherits UpgraderAbstract

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function Upgrade() As VersionObj
        'Return value
        Dim ver As New VersionObj("5.4.36")

        'Set Version       
        SetEqualVersion(ver.VerString)

        Return ver
    End Function
End Class
