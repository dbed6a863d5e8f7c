''' <summary>
''' Event data carrying a single text message, set once through the constructor.
''' </summary>
Public NotInheritable Class copert_event_args
    Inherits EventArgs
#Region "public Variables"
    Public event_message As String
#End Region
#Region "Public Functions"
    Sub New(ByVal event_message As String)
        Me.event_message = event_message
    End Sub
#End Region
End Class
