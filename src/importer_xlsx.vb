' Reads Office Open XML workbooks through EPPlus for the importer interface. init opens the
' package from the path and selects the constructor's sheet. row positions on a one-based sheet
' row, and cell_obj and cell_str read its columns, which callers pass zero-based. clear disposes
' what init opened.
Imports OfficeOpenXml
Imports System.IO

Public Class importer_xlsx
    Inherits importer_base

    Private file_info As FileInfo = Nothing
    Private excel_package As ExcelPackage = Nothing
    Private excel_book As ExcelWorkbook = Nothing
    Private excel_sheet As ExcelWorksheet = Nothing
    Private excel_row As ExcelRow = Nothing
    Private excel_cell As ExcelRange = Nothing
    Public Sub New(ByVal path As String, ByVal sheet_name As String)
        MyBase.New(path, sheet_name)
        Me.sheet_name_val = sheet_name
    End Sub
    Public Overrides Sub init()
        file_info = New FileInfo(Me.path)
        excel_package = New ExcelPackage(file_info)
        excel_book = excel_package.Workbook
        Call select_sheet(Me.sheet_name_val)
    End Sub
    Public Overrides Sub select_sheet(ByVal sheet_name As String)
        ' An empty name takes position 1 of Worksheets. An unknown name leaves excel_sheet
        ' Nothing, so exists is False and sheet_name keeps the requested name.
        If sheet_name = "" Then
            excel_sheet = excel_book.Worksheets(1)
        Else
            excel_sheet = excel_book.Worksheets(sheet_name)
        End If
        If excel_sheet IsNot Nothing Then Me.sheet_name_val = excel_sheet.Name
    End Sub
    Public Overrides ReadOnly Property exists As Boolean
        Get
            Return excel_sheet IsNot Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property count_rows As Integer
        Get
            ' Dimension is Nothing on a sheet with no cells, giving 0. Otherwise End.Row is the
            ' one-based number of the last used row, so rows 1 to 10 give 10.
            If excel_sheet.Dimension Is Nothing Then Return 0
            Return excel_sheet.Dimension.[End].Row
        End Get
    End Property
    Public Overrides Function row(ByVal index As Integer) As Object
        ' index is an EPPlus row number counted from 1, unlike the zero-based index of the legacy
        ' reader.
        excel_row = excel_sheet.Row(index)
        Return excel_row
    End Function
    Public Overrides Function cell_obj(ByVal col As Integer) As Object
        ' Columns arrive zero-based, as in the CSV and legacy readers, while EPPlus counts from 1,
        ' so col 0 reads column 1 (A).
        excel_cell = excel_sheet.Cells(excel_row.Row, col + 1)
        If excel_cell Is Nothing OrElse excel_cell.Value Is Nothing Then
            Return DBNull.Value
        Else
            Return excel_cell.Value
        End If
    End Function
    Public Overrides Function cell_str(ByVal col As Integer) As String
        excel_cell = excel_sheet.Cells(excel_row.Row, col + 1)
        If excel_cell Is Nothing OrElse excel_cell.Value Is Nothing Then
            Return ""
        Else
            Return excel_cell.Value.ToString()
        End If
    End Function
    Public Overrides Sub clear()
        ' Each object is disposed child first and its reference cleared, so a second clear
        ' disposes nothing again.
        If excel_cell IsNot Nothing Then
            excel_cell.Dispose()
        End If
        excel_cell = Nothing
        excel_row = Nothing
        If excel_sheet IsNot Nothing Then
            excel_sheet.Dispose()
        End If
        excel_sheet = Nothing
        If excel_book IsNot Nothing Then
            excel_book.Dispose()
        End If
        excel_book = Nothing
        If excel_package IsNot Nothing Then
            excel_package.Dispose()
        End If
        excel_package = Nothing
        file_info = Nothing
    End Sub
End Class
