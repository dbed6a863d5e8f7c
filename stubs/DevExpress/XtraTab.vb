' Stand-in for the UI library's tab control (DevExpress.XtraTab), which no registry serves:
' XtraTabControl is a TabControl and XtraTabPage a TabPage.

Namespace DevExpress.XtraTab
    Public Class XtraTabControl
        Inherits TabControl
        Implements ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
        End Sub
        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                SelectedTab = value
            End Set
        End Property
    End Class
    Public Class XtraTabPage
        Inherits TabPage
    End Class
End Namespace
