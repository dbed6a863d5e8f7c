Option Strict On
Imports DevExpress.XtraEditors

''' <summary>
''' Warning-level rule. Disabled controls always pass, and the label text is prefixed to each
''' message.
''' </summary>
Friend NotInheritable Class rule_numeric
    Inherits DevExpress.XtraEditors.DXErrorProvider.ValidationRule
    ''' <summary>
    ''' Checks that an editor holds a number and raises DevExpress warnings whose text begins with
    ''' the stored label. A disabled control passes, then an empty value fails, then a value that
    ''' won't parse as a Double fails.
    ''' </summary>
    Private texta As String

    Public Sub New(ByVal text As String)
        texta = text
        ErrorType = DevExpress.XtraEditors.DXErrorProvider.ErrorType.Warning
    End Sub

    Public Overrides Function Validate(control As Control, value As Object) As Boolean
        Dim value_str = CStr(value)
        If Not control.Enabled Then
            Return True
        ElseIf value_str = "" Then
            ErrorText = texta + " cannot be emtpy."
            Return False
        ElseIf Double.TryParse(CStr(value), Nothing) = False Then
            ErrorText = texta + " must be value."
            Return False
        End If
        Return True
    End Function

End Class
