' Stand-in for the UI library's Data namespace (DevExpress.Data), which no registry serves:
' the enums and event arguments the data grid stand-in (XtraGrid.vb) uses.

Namespace DevExpress.Data
    Public Enum CacheRowValuesMode
        [Default]
        [CacheAll]
    End Enum
    Public Enum ColumnSortOrder
        [None]
        [Ascending]
        [Descending]
    End Enum
    Public Class SelectionChangedEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Enum UnboundColumnType
        [Bound]
        [Integer]
        [Decimal]
        [String]
        [Boolean]
        [Object]
    End Enum
End Namespace
