' Stand-in for the UI library's XtraPivotGrid namespace (DevExpress.XtraPivotGrid), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.XtraPivotGrid
    Public Enum AllowHideFieldsType
        [WhenCustomizationFormVisible]
    End Enum
    Public Class CustomFieldDataEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Enum PivotArea
        [ColumnArea]
        [DataArea]
        [FilterArea]
        [RowArea]
    End Enum
    Public Class PivotAreaChangingEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotCellDisplayTextEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotCellEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotCellValueEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotCustomDrawCellEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotCustomDrawFieldValueEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotDrillDownDataRow
    End Class
    Public Class PivotDrillDownDataSource
    End Class
    Public Class PivotFieldDisplayTextEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotFieldEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotFieldFilterChangingEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotGridCells
    End Class
    Public Class PivotGridControl
        Inherits Global.System.Windows.Forms.Control
        Public Event AsyncOperationCompleted()
        Public Event AsyncOperationStarting()
        Public Event CustomCellDisplayText(sender As Object, e As DevExpress.XtraPivotGrid.PivotCellDisplayTextEventArgs)
        Public Event CustomCellValue(sender As Object, e As DevExpress.XtraPivotGrid.PivotCellValueEventArgs)
        Public Event CustomDrawCell(sender As Object, e As DevExpress.XtraPivotGrid.PivotCustomDrawCellEventArgs)
        Public Event CustomDrawFieldValue(sender As Object, e As DevExpress.XtraPivotGrid.PivotCustomDrawFieldValueEventArgs)
        Public Event CustomFieldSort(sender As Object, e As DevExpress.XtraPivotGrid.PivotGridCustomFieldSortEventArgs)
        Public Event CustomUnboundFieldData(sender As Object, e As DevExpress.XtraPivotGrid.CustomFieldDataEventArgs)
        Public Event FieldAreaChanged(sender As Object, e As DevExpress.XtraPivotGrid.PivotFieldEventArgs)
        Public Event FieldAreaChanging(sender As Object, e As DevExpress.XtraPivotGrid.PivotAreaChangingEventArgs)
        Public Event FieldFilterChanged(sender As Object, e As DevExpress.XtraPivotGrid.PivotFieldEventArgs)
        Public Event FieldFilterChanging(sender As Object, e As DevExpress.XtraPivotGrid.PivotFieldFilterChangingEventArgs)
        Public Event FieldValueDisplayText(sender As Object, e As DevExpress.XtraPivotGrid.PivotFieldDisplayTextEventArgs)
        Public Event PopupMenuShowing(sender As Object, e As DevExpress.XtraPivotGrid.PopupMenuShowingEventArgs)
    End Class
    Public Class PivotGridCustomFieldSortEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class PivotGridField
        Inherits Global.System.ComponentModel.Component
    End Class
    Public Enum PivotGridHeaderHitTest
        [Filter]
    End Enum
    Public Class PivotGridHeadersAreaHitInfo
    End Class
    Public Class PivotGridHitInfo
    End Class
    Public Enum PivotGridHitTest
        [Cell]
        [HeadersArea]
    End Enum
    Public Enum PivotGridValueType
        [Total]
        [Value]
    End Enum
    Public Enum PivotSortMode
        [Custom]
    End Enum
    Public Class PopupMenuShowingEventArgs
        Inherits Global.System.EventArgs
    End Class
End Namespace

Namespace DevExpress.XtraPivotGrid.Customization
    Public Enum CustomizationFormAllowedLayouts
        [TopPanelOnly]
    End Enum
    Public Enum CustomizationFormStyle
        [Excel2007]
    End Enum
End Namespace
