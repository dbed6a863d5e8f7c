''' <summary>
''' Exception that keeps the message along with the table type, sheet name, row and column given to
''' its constructor, in public fields a handler can read to locate the failing cell.
''' </summary>
Public Class import_exception
    Inherits Exception
    Public col As Integer
    Public row As Integer
    Public file_type_table As EXPORT_TABLE_TYPE
    Public sheet_name As String
    Public Sub New(ByVal message As String, ByVal file_type_table As EXPORT_TABLE_TYPE, ByVal sheet_name As String, ByVal row As Integer, ByVal col As Integer)
        MyBase.New(message)
        Me.file_type_table = file_type_table
        Me.sheet_name = sheet_name
        Me.row = row
        Me.col = col
    End Sub


End Class
