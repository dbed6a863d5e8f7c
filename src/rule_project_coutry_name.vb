' Validation rule for a DevExpress error provider that reports failures as warnings. Validate
' takes the displayed Text of a LookUpEdit or the value of a TextEdit. It rejects empty text, any
' of the characters <>:"/\|?*[] and lengths over 30, setting ErrorText prefixed with the name
' given to the constructor. Disabled controls always pass.
Imports DevExpress.XtraEditors.DXErrorProvider
Friend NotInheritable Class rule_project_coutry_name
    Inherits ValidationRule

    Private texta As String

    Public Sub New(ByVal text As String)

        texta = text
        Me.ErrorType = DevExpress.XtraEditors.DXErrorProvider.ErrorType.Warning

    End Sub

    ' Method inherited from an abstract class and should be overriden.   
    Public Overrides Function Validate(ByVal control As System.Windows.Forms.Control, ByVal value As Object) As Boolean

        Dim text As String = ""
        If Not control.Enabled Then Return True

        ' LookUpEdit is tested first because it derives from TextEdit. Any other control type
        ' leaves the text empty and fails the empty check.
        If TypeOf control Is DevExpress.XtraEditors.LookUpEdit Then
            text = DirectCast(control, DevExpress.XtraEditors.LookUpEdit).Text
        ElseIf TypeOf control Is DevExpress.XtraEditors.TextEdit Then
            text = CStr(value)
        End If

        If text = "" Then
            ' Set the error description text.
            Me.ErrorText = texta & " cannot be empty."

            Return False
        End If

        ' Any single occurrence of one of these eleven characters fails the check.
        If text.Contains("<") Or text.Contains(">") Or text.Contains(":") Or text.Contains("""") Or text.Contains("/") Or text.Contains("\") _
        Or text.Contains("|") Or text.Contains("?") Or text.Contains("*") Or text.Contains("[") Or text.Contains("]") Then
            ' Set the error description text.
            Me.ErrorText = texta & " cannot contain one of the symbols: <>:" & Chr(34) & "/\" & "|?*[]."
            Return False
        End If

        ' Exactly 30 characters passes; 31 fails.
        If text.Length > 30 Then
            ' Set the error description text.
            Me.ErrorText = texta & " cannot contains more than 30 characters."
            Return False
        End If

        Return True

    End Function
End Class
