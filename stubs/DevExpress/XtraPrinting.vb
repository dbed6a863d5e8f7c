' Stand-in for the UI library's XtraPrinting namespace (DevExpress.XtraPrinting), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.XtraPrinting
    Public Class CsvExportOptions
    End Class
    Public Enum TextExportMode
        [Value]
    End Enum
    Public Enum XlsExportMode
        [SingleFile]
    End Enum
    Public Class XlsExportOptions
    End Class
    Public Enum XlsxExportMode
        [SingleFile]
    End Enum
    Public Class XlsxExportOptions
    End Class
End Namespace
