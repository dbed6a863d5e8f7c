' Stand-in for the UI library's XtraRichEdit namespace (DevExpress.XtraRichEdit), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.XtraRichEdit
    Public Class RichEditControl
        Inherits Global.System.Windows.Forms.Control
    End Class
    Public Enum RichEditRulerVisibility
        [Hidden]
    End Enum
    Public Enum RichEditViewType
        [Simple]
    End Enum
End Namespace
