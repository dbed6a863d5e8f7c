' Stand-in for the UI library's XtraTab namespace (DevExpress.XtraTab), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.XtraTab
    Public Class XtraTabControl
        Inherits Global.System.Windows.Forms.Control
    End Class
    Public Class XtraTabPage
        Inherits Global.System.Windows.Forms.Control
    End Class
End Namespace
