''' <summary>
''' Brings a project saved at an older 5.x version up to the newest version by running upgrade steps
''' in a fixed ascending order. Each step runs only while the version returned by the previous step
''' is still below that step's target, so one call can chain from an old build through every later
''' step. RunStep disposes each upgrader even when its Upgrade throws, and an exception ends the
''' chain. Projects whose major version is not 5 are returned unchanged. If any step ran,
''' PROJECT.Changed is called before the final version is returned.
''' </summary>
Public Class UpgradeControl
    Private ReadOnly _versionCheck As VersionObj

    Public Sub New(ByVal versionCheck As VersionObj)
        _versionCheck = versionCheck
    End Sub

    Public Function Upgrade() As VersionObj
        Dim upgrader As UpgraderAbstract = Nothing
        Dim vo As VersionObj = _versionCheck
        If vo.Major = 5 Then
            If vo.Minor = 0 AndAlso vo.Build < 1039 Then
                upgrader = New Upgrader_5_0_1039
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 0 AndAlso vo.Build < 1067 Then
                upgrader = New Upgrader_5_0_1067
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 0 AndAlso vo.Build < 1145 Then
                upgrader = New Upgrader_5_0_1145
                vo = RunStep(upgrader)
            End If
            If vo.Minor < 1 Then
                upgrader = New Upgrader_5_1_01
                vo = RunStep(upgrader)
            End If
            If vo.Minor < 2 Then
                upgrader = New Upgrader_5_2_00
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 2 AndAlso vo.Build < 1 Then
                upgrader = New Upgrader_5_2_01
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 2 AndAlso vo.Build < 2 Then
                upgrader = New Upgrader_5_2_02
                vo = RunStep(upgrader)
            End If
            If vo.Minor < 3 Then
                upgrader = New Upgrader_5_3_00
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 3 AndAlso vo.Build < 1 Then
                upgrader = New Upgrader_5_3_01
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 3 AndAlso vo.Build < 9 Then
                upgrader = New Upgrader_5_3_09
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 3 AndAlso vo.Build < 10 Then
                upgrader = New Upgrader_5_3_10
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 3 AndAlso vo.Build < 11 Then
                upgrader = New Upgrader_5_3_11
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 3 AndAlso vo.Build < 13 Then
                upgrader = New Upgrader_5_3_13
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 3 AndAlso vo.Build < 14 Then
                upgrader = New Upgrader_5_3_14
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 3 AndAlso vo.Build < 16 Then
                upgrader = New Upgrader_5_3_16
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 3 AndAlso vo.Build < 26 Then
                upgrader = New Upgrader_5_3_26
                vo = RunStep(upgrader)
            End If
            If vo.Minor < 4 OrElse vo.Minor = 4 AndAlso vo.Build < 30 Then
                upgrader = New Upgrader_5_4_30
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 4 AndAlso vo.Build < 36 Then
                upgrader = New Upgrader_5_4_36
                vo = RunStep(upgrader)
            End If
            If vo.Minor = 4 AndAlso vo.Build < 52 Then
                upgrader = New Upgrader_5_4_52
                vo = RunStep(upgrader)
            End If
        End If
        If upgrader IsNot Nothing Then
            PROJECT.Changed()
        End If
        Return vo
    End Function

    Private Shared Function RunStep(ByVal upgrader As UpgraderAbstract) As VersionObj
        Try
            Return upgrader.Upgrade
        Finally
            upgrader.Dispose()
        End Try
    End Function
End Class
