' Stand-in for the UI library's Data namespace (DevExpress.Data), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.Data
    Public Enum CacheRowValuesMode
        [CacheAll]
    End Enum
    Public Enum ColumnSortOrder
        [Ascending]
    End Enum
    Public Class SelectionChangedEventArgs
        Inherits Global.System.EventArgs
    End Class
    Public Enum UnboundColumnType
        [Bound]
        [Decimal]
        [Integer]
        [String]
    End Enum
End Namespace
