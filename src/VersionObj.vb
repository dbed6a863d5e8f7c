''' <summary>
''' Holds a version string in "major.minor.build" form. The constructor splits and validates the
''' string once, and the properties expose the three parts.
''' </summary>
Public Class VersionObj
    Private ReadOnly _vesrionString As String
    Private ReadOnly _majorVer As Integer
    Private ReadOnly _minorVer As Integer
    Private ReadOnly _buildVer As Integer

    Public Sub New(ByVal vesrionString As String)
        _vesrionString = vesrionString
        Dim tmp As String() = vesrionString.Split(System.Convert.ToChar("."))
        ' The string must have exactly three integer parts: "5.2.0" gives 5, 2, 0, while "5.2" or
        ' "5.x.0" throws.
        If tmp.Length <> 3 OrElse Not Integer.TryParse(tmp(0), _majorVer) OrElse Not Integer.TryParse(tmp(1), _minorVer) OrElse Not Integer.TryParse(tmp(2), _buildVer) Then
            Throw New Exception("Not a valid version format.")
        End If
    End Sub

    ReadOnly Property VerString As String
        Get
            ' The string is returned as passed rather than rebuilt, so "05.2.0" keeps its leading
            ' zero even though Major is 5.
            Return _vesrionString
        End Get
    End Property

    ReadOnly Property Major As Integer
        Get
            Return _majorVer
        End Get
    End Property

    ReadOnly Property Minor As Integer
        Get
            Return _minorVer
        End Get
    End Property

    ReadOnly Property Build As Integer
        Get
            Return _buildVer
        End Get
    End Property
End Class
