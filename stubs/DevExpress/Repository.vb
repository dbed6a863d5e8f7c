' Stand-in for the UI library's editor repository items (DevExpress.XtraEditors.Repository), which no registry serves.

Namespace DevExpress.XtraEditors.Repository
    Public Class RepositoryItem
        Inherits Global.System.ComponentModel.Component
    End Class
    Public Class RepositoryItemCheckEdit
        Inherits Global.DevExpress.XtraEditors.Repository.RepositoryItem
        Public Event EditValueChanged(sender As Object, e As System.EventArgs)
    End Class
    Public Class RepositoryItemGridLookUpEdit
        Inherits Global.DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Public Event EditValueChanged(sender As Object, e As System.EventArgs)
        Public Event QueryPopUp(sender As Object, e As System.ComponentModel.CancelEventArgs)
    End Class
    Public Class RepositoryItemProgressBar
        Inherits Global.DevExpress.XtraEditors.Repository.RepositoryItem
    End Class
    Public Class RepositoryItemTextEdit
        Inherits Global.DevExpress.XtraEditors.Repository.RepositoryItem
    End Class
End Namespace
