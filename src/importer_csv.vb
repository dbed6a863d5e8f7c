''' <summary>
''' CSV has no sheets, so select_sheet ignores the name and exists is always True.
''' </summary>
Public Class importer_csv
    Inherits importer_base
    Private csv_file As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
    Private row_array() As String
    Private rows_read As Integer
    Public Sub New(ByVal path As String, ByVal sheet_name As String)
        MyBase.New(path, sheet_name)
    End Sub
    Public Overrides Sub init()
        csv_file = New Microsoft.VisualBasic.FileIO.TextFieldParser(Me.path)
        csv_file.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
        csv_file.Delimiters = New String() {","}
        csv_file.HasFieldsEnclosedInQuotes = True
    End Sub
    Public Overrides Sub select_sheet(ByVal sheet_name As String)
        Exit Sub
    End Sub
    Public Overrides ReadOnly Property exists As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property count_rows As Integer
        Get
            ' Counts physical lines in a separate pass over the file. A quoted field holding
            ' line breaks therefore makes this larger than the number of records ReadFields
            ' returns.
            Return Linq.Enumerable.Count(System.IO.File.ReadLines(Me.path))
        End Get
    End Property
    ''' <summary>
    ''' index counts records from 1. The parser reads forward only, so rows the caller skipped
    ''' are read past and rows must be requested in order. Returns Nothing at end of file.
    ''' </summary>
    Public Overrides Function row(ByVal index As Integer) As Object
        Do
            row_array = csv_file.ReadFields
            rows_read += 1
        Loop While rows_read < index AndAlso row_array IsNot Nothing
        If row_array IsNot Nothing AndAlso row_array.Length > 0 Then
            Return row_array
        Else
            Return Nothing
        End If
    End Function
    Public Overrides Function cell_obj(ByVal col As Integer) As Object
        ' Empty fields become DBNull, the same as blank cells in the Excel importers.
        Dim number As Double
        If String.IsNullOrEmpty(row_array(col)) Then
            Return DBNull.Value
        ElseIf Double.TryParse(row_array(col), number) Then
            ' A number comes as a number, as the Excel importers give it.
            Return number
        Else
            Return row_array(col)
        End If
    End Function
    Public Overrides Function cell_str(ByVal col As Integer) As String
        Return row_array(col)
    End Function
    Public Overrides Sub clear()
        If csv_file IsNot Nothing Then
            csv_file.Dispose()
        End If
        csv_file = Nothing
    End Sub
End Class
