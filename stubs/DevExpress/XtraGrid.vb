' Stand-in for the UI library's XtraGrid namespace (DevExpress.XtraGrid), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.XtraGrid
    Public Class GridControl
        Inherits Global.System.Windows.Forms.Control
        Public Event ProcessGridKey(sender As Object, e As System.Windows.Forms.KeyEventArgs)
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Columns
    Public Enum FixedStyle
        [Left]
        [None]
        [Right]
    End Enum
    Public Class GridColumn
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Helpers
    Public Interface IViewController
    End Interface
End Namespace

Namespace DevExpress.XtraGrid.Views.BandedGrid
    Public Class BandHeaderCustomDrawEventArgs
        Inherits Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
    End Class
    Public Class BandedGridColumn
        Inherits Global.DevExpress.XtraGrid.Columns.GridColumn
    End Class
    Public Class BandedGridView
        Inherits Global.DevExpress.XtraGrid.Views.Grid.GridView
        Public Event CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Public Event CellValueChanging(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        Public Event ColumnWidthChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.ColumnEventArgs)
        Public Event CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)
        Public Event CustomDrawBandHeader(sender As Object, e As DevExpress.XtraGrid.Views.BandedGrid.BandHeaderCustomDrawEventArgs)
        Public Event CustomDrawColumnHeader(sender As Object, e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs)
        Public Event CustomDrawEmptyForeground(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs)
        Public Event CustomDrawFooter(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowObjectCustomDrawEventArgs)
        Public Event CustomDrawGroupPanel(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs)
        Public Event CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs)
        Public Event DoubleClick(sender As Object, e As System.EventArgs)
        Public Event InvalidRowException(sender As Object, e As DevExpress.XtraGrid.Views.Base.InvalidRowExceptionEventArgs)
        Public Event InvalidValueException(sender As Object, e As DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs)
        Public Event MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Public Event MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Public Event MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Public Event RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
        Public Event SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
        Public Event ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Public Event ValidateRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs)
        Public Event ValidatingEditor(sender As Object, e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs)
    End Class
    Public Class GridBand
        Inherits Global.System.ComponentModel.Component
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
    Public Class BandedGridHitInfo
        Inherits Global.DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
    End Class
    Public Enum BandedGridHitTest
        [Band]
        [BandButton]
        [Column]
        [ColumnButton]
        [EmptyRow]
        [RowCell]
    End Enum
End Namespace

Namespace DevExpress.XtraGrid.Views.Base
    Public Class BaseView
        Inherits Global.System.ComponentModel.Component
    End Class
    Public Class CellValueChangedEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class ColumnEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class ColumnView
        Inherits Global.DevExpress.XtraGrid.Views.Base.BaseView
    End Class
    Public Class CustomColumnDataEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class CustomColumnDisplayTextEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class CustomDrawEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class FocusedRowChangedEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class GridCell
    End Class
    Public Class InvalidRowExceptionEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Class RowCellCustomDrawEventArgs
        Inherits Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
    End Class
    Public Class RowObjectCustomDrawEventArgs
        Inherits Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
    End Class
    Public Enum ScrollVisibility
        [Always]
        [Auto]
        [Never]
    End Enum
    Public Enum ShowFilterPanelMode
        [Never]
    End Enum
    Public Class ValidateRowEventArgs
        Inherits Global.System.EventArgs
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid
    Public Class ColumnHeaderCustomDrawEventArgs
        Inherits Global.DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs
    End Class
    Public Enum GridMultiSelectMode
        [CellSelect]
    End Enum
    Public Class GridView
        Inherits Global.DevExpress.XtraGrid.Views.Base.ColumnView
    End Class
    Public Class RowCellStyleEventArgs
        Inherits Global.System.EventArgs
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.Drawing
    Public Class GridViewDrawArgs
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
    Public Class GridCellInfo
    End Class
    Public Class GridHitInfo
    End Class
    Public Enum GridHitTest
        [Column]
        [ColumnEdge]
    End Enum
    Public Class GridRowInfo
    End Class
    Public Class GridViewInfo
    End Class
End Namespace
