' Reads legacy binary Excel workbooks through NPOI for the importer interface. init loads the
' workbook and selects the constructor's sheet. row positions the reader on a sheet row, so it
' must come before cell_obj or cell_str read that row's columns. Row and column indexes are
' zero-based.
Imports NPOI.HSSF.UserModel
Imports System.IO
Imports NPOI.POIFS.FileSystem
Imports NPOI.SS.UserModel

Public Class importer_xls
    Inherits importer_base

    Private file As System.IO.FileStream
    Private excel_book As HSSFWorkbook
    Private excel_sheet As HSSFSheet
    Private excel_cell As HSSFCell
    Private excel_row As HSSFRow

    Sub New(ByVal path As String, ByVal sheet_name As String)
        MyBase.New(path, sheet_name)
        Me.sheet_name_val = sheet_name
    End Sub
    Public Overrides Sub init()
        ' FileShare.ReadWrite lets the file be read while another program holds it open for
        ' writing.
        file = New System.IO.FileStream(Me.path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Try
            excel_book = New HSSFWorkbook(Me.file)
        Finally
            file.Close()
        End Try
        Call select_sheet(Me.sheet_name_val)
    End Sub
    Public Overrides Sub select_sheet(ByVal sheet_name As String)
        ' An empty name picks the first sheet. An unknown name leaves excel_sheet Nothing, so
        ' exists is False and sheet_name keeps the requested name.
        If sheet_name = "" Then
            excel_sheet = excel_book.GetSheetAt(0)
        Else
            excel_sheet = excel_book.GetSheet(sheet_name)
        End If
        If excel_sheet IsNot Nothing Then Me.sheet_name_val = excel_sheet.SheetName
    End Sub
    Public Overrides ReadOnly Property exists As Boolean
        Get
            Return excel_sheet IsNot Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property count_rows As Integer
        Get
            ' LastRowNum is the zero-based index of the last row, not a count: a sheet whose rows
            ' are 0 to 9 gives 9.
            Return excel_sheet.LastRowNum
        End Get
    End Property
    Public Overrides Function row(ByVal index As Integer) As Object
        excel_row = excel_sheet.GetRow(index)
        Return excel_row
    End Function
    Public Overrides Function cell_obj(ByVal col As Integer) As Object
        excel_cell = CType(excel_row.GetCell(col), HSSFCell)
        ' Blank, error and unknown cells read as DBNull. Boolean and text values are read as such,
        ' and every other type is read through NumericCellValue.
        If excel_cell Is Nothing OrElse excel_cell.CellType = CellType.Blank OrElse excel_cell.CellType = CellType.Error OrElse excel_cell.CellType = CellType.Unknown Then
            Return DBNull.Value
        ElseIf excel_cell.CellType = CellType.Boolean OrElse (excel_cell.CellType = CellType.Formula AndAlso excel_cell.CachedFormulaResultType = CellType.Boolean) Then
            Return excel_cell.BooleanCellValue
        ElseIf excel_cell.CellType = CellType.String OrElse (excel_cell.CellType = CellType.Formula AndAlso excel_cell.CachedFormulaResultType = CellType.String) Then
            Return excel_cell.StringCellValue
        Else
            Return excel_cell.NumericCellValue
        End If
    End Function
    Public Overrides Function cell_str(ByVal col As Integer) As String
        excel_cell = CType(excel_row.GetCell(col), HSSFCell)
        ' Same classification as cell_obj, but unusable cells give an empty string. Numbers use
        ' ToString under the current culture, so 2.5 may read as 2,5.
        If excel_cell Is Nothing OrElse excel_cell.CellType = CellType.Blank OrElse excel_cell.CellType = CellType.Error OrElse excel_cell.CellType = CellType.Unknown Then
            Return ""
        ElseIf excel_cell.CellType = CellType.Boolean OrElse (excel_cell.CellType = CellType.Formula AndAlso excel_cell.CachedFormulaResultType = CellType.Boolean) Then
            Return excel_cell.BooleanCellValue.ToString
        ElseIf excel_cell.CellType = CellType.String OrElse (excel_cell.CellType = CellType.Formula AndAlso excel_cell.CachedFormulaResultType = CellType.String) Then
            Return excel_cell.StringCellValue
        Else
            Return excel_cell.NumericCellValue.ToString
        End If
    End Function

    Public Overrides Sub clear()
        ' Only references are dropped, since the stream was closed in init.
        excel_cell = Nothing
        excel_row = Nothing
        excel_sheet = Nothing
        excel_book = Nothing
        file = Nothing
    End Sub
End Class
