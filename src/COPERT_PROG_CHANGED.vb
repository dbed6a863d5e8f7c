''' <summary>
''' Event argument that carries one integer progress value to handlers.
''' </summary>
Public NotInheritable Class copert_prog_changed : Inherits EventArgs
    Public prog_value As Integer

    Sub New(ByVal prog_value As Integer)
        Me.prog_value = prog_value
    End Sub
End Class
