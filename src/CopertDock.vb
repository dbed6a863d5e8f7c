Namespace CopertDock
    ''' <summary>
    ''' The main window's dock manager.
    ''' </summary>
    Friend Class dock_manager
        Inherits DevExpress.XtraBars.Docking.DockManager

        Public Sub New(container As System.ComponentModel.IContainer)
            MyBase.New(container)
        End Sub
    End Class

    ''' <summary>
    ''' The main window's docked status panel.
    ''' </summary>
    Friend Class dock_panel
        Inherits DevExpress.XtraBars.Docking.DockPanel
    End Class
End Namespace
