' Stand-in for the UI library's XtraPrinting namespace (DevExpress.XtraPrinting), which no registry serves:
' the options the pivot grid's exports take (XtraPivotGrid.Export.vb).

Namespace DevExpress.XtraPrinting
    ''' <summary>
    ''' Only Value is declared here, while the library's TextExportMode also has Text.
    ''' </summary>
    Public Enum TextExportMode
        [Value]
    End Enum
    Public Enum XlsExportMode
        [SingleFile]
    End Enum
    Public Enum XlsxExportMode
        [SingleFile]
    End Enum
    Public Class CsvExportOptions
        Public Property Separator As String = ","
        Public Property QuoteStringsWithSeparators As Boolean = True
        Public Property TextExportMode As TextExportMode
    End Class
    Public Class XlsExportOptions
        Public Property ExportHyperlinks As Boolean
        Public Property ExportMode As XlsExportMode
        Public Property SheetName As String = ""
        Public Property ShowGridLines As Boolean
        Public Property TextExportMode As TextExportMode
    End Class
    Public Class XlsxExportOptions
        Public Property ExportHyperlinks As Boolean
        Public Property ExportMode As XlsxExportMode
        Public Property SheetName As String = ""
        Public Property ShowGridLines As Boolean
        Public Property TextExportMode As TextExportMode
    End Class
End Namespace
