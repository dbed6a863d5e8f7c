' Exports data to .xls workbooks through NPOI, or the pivot grid through DevExpress XLS export.
' to_data_table and to_data_set both load the workbook at file_path_used, or start a new one, then
' optionally build shared cell styles with add_styles. They then add one sheet per DataTable via
' add_sheet_to_book and create_sheet, set document properties and rewrite the whole file. Styles
' live in fields, so add_styles must run on the same workbook before add_sheet_to_book reads them.
' Data rows alternate between two fills, and columns flagged HYPERLINKS become links to other
' sheets.
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPrinting
Imports NPOI.HSSF.Record
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util
Imports NPOI.HPSF
Imports NPOI.POIFS
Imports NPOI.SS
Imports NPOI.SS.UserModel
Imports System.IO

Public Class exporter_xls
    Inherits exporter_base

#Region "STYLES"
    ''' <summary>
    ''' These values index the second dimension of style_data. The order must match the order in
    ''' which add_styles registers formats: int, dec, str, prc.
    ''' </summary>
    Private Enum XLS_FORMAT As Integer
        INT
        DEC
        STR
        PRC
    End Enum

    Private style_header, style_hyper_link As HSSFCellStyle
    ''' <summary>
    ''' Row 0 holds the styles for one fill and row 1 for the other, so consecutive data rows
    ''' alternate; columns are indexed by XLS_FORMAT.
    ''' </summary>
    Private style_data As HSSFCellStyle(,)
#End Region


    Public Sub New(ByRef data_table As DataTable, ByVal file_path_used As String)
        MyBase.New(data_table, file_path_used)

        ' Starts as an empty 2 by 0 array; add_styles resizes it to one column per registered
        ' number format.
        style_data = New HSSFCellStyle(1, -1) {}
    End Sub


    Public Sub New(ByRef data_set As DataSet, ByVal file_path_used As String)
        MyBase.New(data_set, file_path_used)

        style_data = New HSSFCellStyle(1, -1) {}
    End Sub


    Public Overrides Sub to_pivot_table()

    End Sub

    ''' <summary>
    ''' Adds the table as a new sheet to whatever workbook already exists at the path. A name clash
    ''' gets a numbered sheet name from create_sheet, so existing sheets are kept.
    ''' </summary>
    Protected Overrides Sub to_data_table()
        Dim excel_read_stream, excel_write_stream As System.IO.FileStream
        Dim excel_book As HSSFWorkbook

        If Not My.Computer.FileSystem.FileExists(file_path_used) Then
            excel_book = New HSSFWorkbook
        Else
            ' The whole workbook is read into memory here, so the read stream can be closed before
            ' the same path is reopened for writing.
            excel_read_stream = New FileStream(file_path_used, FileMode.Open, FileAccess.ReadWrite)
            Try
                excel_book = New HSSFWorkbook(excel_read_stream)
            Finally
                excel_read_stream.Close()
            End Try
        End If

        If format Then
            add_styles(excel_book)
        End If

        add_sheet_to_book(excel_book, data_table)

        ' Both branches open with FileMode.Create, which truncates the file. The earlier sheets
        ' survive only because they were loaded into excel_book above.
        If Not My.Computer.FileSystem.FileExists(file_path_used) Then
            excel_write_stream = New FileStream(file_path_used, FileMode.Create)
        Else
            excel_write_stream = New FileStream(file_path_used, FileMode.Create)
        End If

        ' The last sheet in the book is the one just added for data_table.
        Dim excel_sheet As HSSFSheet = excel_book.GetSheetAt(excel_book.NumberOfSheets - 1)

        ' The info box starts at row 1, two columns past the last data column. For example, 5
        ' columns (indexes 0 to 4) put the box at column 7.
        add_info_shape(excel_sheet, 1, data_table.Columns.Count + 2)
        add_book_info(excel_book)

        excel_book.Write(excel_write_stream)

        excel_book = Nothing

        excel_write_stream.Close()
        excel_write_stream.Dispose()
        excel_write_stream = Nothing
    End Sub

    ''' <summary>
    ''' Same load, style, add and rewrite sequence as to_data_table, but for every table in the
    ''' DataSet and without the info box.
    ''' </summary>
    Protected Overrides Sub to_data_set()
        Dim excel_read_stream, excel_write_stream As System.IO.FileStream
        Dim excel_book As HSSFWorkbook

        If Not My.Computer.FileSystem.FileExists(file_path_used) Then
            excel_book = New HSSFWorkbook
        Else
            excel_read_stream = New FileStream(file_path_used, FileMode.Open, FileAccess.ReadWrite)
            Try
                excel_book = New HSSFWorkbook(excel_read_stream)
            Finally
                excel_read_stream.Close()
            End Try
        End If

        If format Then
            add_styles(excel_book)
        End If

        'Add summary table
        For Each dt As DataTable In data_set.Tables
            If dt.TableName.Equals("SHEETS") Then
                add_sheet_to_book(excel_book, dt)
            End If
        Next

        'Add other tables
        For Each dt As DataTable In data_set.Tables
            If Not dt.TableName.Equals("SHEETS") Then
                add_sheet_to_book(excel_book, dt)
            End If
        Next

        If Not My.Computer.FileSystem.FileExists(file_path_used) Then
            excel_write_stream = New FileStream(file_path_used, FileMode.Create)
        Else
            excel_write_stream = New FileStream(file_path_used, FileMode.Create)
        End If

        add_book_info(excel_book)

        excel_book.Write(excel_write_stream)

        excel_book = Nothing

        excel_write_stream.Close()
        excel_write_stream.Dispose()
        excel_write_stream = Nothing
    End Sub


    ''' <summary>
    ''' The sheet is named after data_table.TableName, so this needs an exporter built from a
    ''' DataTable.
    ''' </summary>
    Public Overrides Sub to_pivot()
        Dim xlOpt As New XlsExportOptions
        xlOpt.ExportHyperlinks = False
        xlOpt.ExportMode = XlsExportMode.SingleFile
        xlOpt.SheetName = data_table.TableName
        xlOpt.ShowGridLines = True
        xlOpt.TextExportMode = TextExportMode.Value
        pivot_control.ExportToXls(file_path_used, xlOpt)
    End Sub

    'Styles for the xls file
    Private Sub add_styles(ByRef excel_book As HSSFWorkbook)

        'Normal formatting
        Dim header_font As HSSFFont
        Dim data_font As HSSFFont

        'Link formatting
        Dim link_font As HSSFFont


        Dim th As HSSFCellStyle = Nothing

        ' export_colors supplies the RGB values that the palette change at the end of this sub
        ' writes into the colour indexes used below.
        Dim ex_col As New export_colors

#Region "HYPERLINK STYLES"
        link_font = excel_book.CreateFont
        With link_font
            ' Blue is not redefined below, so link text keeps the palette's default blue.
            .Color = HSSFColor.Blue.Index
            .FontName = file_fond
            .IsItalic = False
            .Underline = FontUnderlineType.[Single]
            .FontHeightInPoints = 11
        End With

        style_hyper_link = excel_book.CreateCellStyle
        style_hyper_link.SetFont(link_font)
#End Region


#Region "DATA TABLE STYLES"
        ' Gold, Turquoise, Lime, Pink, Orange, LightCornflowerBlue and LightGreen serve only as
        ' palette slots. Their RGB values are replaced at the end of this sub, so the names do not
        ' describe the final colours.
        header_font = excel_book.CreateFont

        With header_font
            .Boldweight = FontBoldWeight.Bold
            .Color = HSSFColor.Gold.Index
            .FontName = file_fond
            .IsItalic = False
            .FontHeightInPoints = 11
        End With

        style_header = excel_book.CreateCellStyle
        With style_header
            .BorderBottom = BorderStyle.THIN
            .BottomBorderColor = HSSFColor.Lime.Index

            .BorderLeft = BorderStyle.THIN
            .LeftBorderColor = HSSFColor.Lime.Index

            .BorderRight = BorderStyle.THIN
            .RightBorderColor = HSSFColor.Lime.Index

            .BorderTop = BorderStyle.THIN
            .TopBorderColor = HSSFColor.Lime.Index

            .FillForegroundColor = HSSFColor.Turquoise.Index
            .FillPattern = FillPattern.SolidForeground

            .Alignment = HorizontalAlignment.CENTER
            .SetFont(header_font)

        End With


        data_font = excel_book.CreateFont
        With data_font
            .Color = HSSFColor.Pink.Index
            .FontName = file_fond
            .IsItalic = False
            .FontHeightInPoints = 11
        End With


        ' Formats are registered in the same order as XLS_FORMAT, because add_sheet_to_book
        ' indexes style_data by that enum.
        Dim data_formats As Int16() = {}
        FUNCS.array_insert(data_formats, excel_book.CreateDataFormat().GetFormat(int_format))
        FUNCS.array_insert(data_formats, excel_book.CreateDataFormat().GetFormat(dec_format))
        FUNCS.array_insert(data_formats, excel_book.CreateDataFormat().GetFormat(str_format))
        FUNCS.array_insert(data_formats, excel_book.CreateDataFormat().GetFormat(prc_format))

        ' Resizes to two fill rows by one column per registered format, replacing any styles from
        ' an earlier call.
        ReDim style_data(1, data_formats.Length - 1)

        ' xx 0 uses the even-row fill slot and xx 1 the odd-row slot. Every format gets both, so
        ' any cell can take either fill.
        For xx As Integer = 0 To 1
            Dim count As Integer = 0
            For Each data_format As Int16 In data_formats

                th = excel_book.CreateCellStyle()
                With th
                    .BorderBottom = BorderStyle.THIN
                    .BottomBorderColor = HSSFColor.Orange.Index

                    .BorderLeft = BorderStyle.THIN
                    .LeftBorderColor = HSSFColor.Orange.Index

                    .BorderRight = BorderStyle.THIN
                    .RightBorderColor = HSSFColor.Orange.Index

                    .BorderTop = BorderStyle.THIN
                    .TopBorderColor = HSSFColor.Orange.Index

                    If xx = 0 Then
                        .FillForegroundColor = HSSFColor.LightCornflowerBlue.Index
                    Else
                        .FillForegroundColor = HSSFColor.LightGreen.Index
                    End If

                    .FillPattern = FillPattern.SolidForeground

                    .DataFormat = data_format
                    .SetFont(data_font)

                End With

                style_data(xx, count) = th
                count += 1
            Next
        Next
#End Region

        '////////////////////PALETTE CHANGE ////////////////////////////
        Dim ff As HSSFPalette = excel_book.GetCustomPalette

        ff.SetColorAtIndex(HSSFColor.Gold.Index, ex_col.header_font.R, ex_col.header_font.G, ex_col.header_font.B) 'Header font
        ff.SetColorAtIndex(HSSFColor.Turquoise.Index, ex_col.header_fill.R, ex_col.header_fill.G, ex_col.header_fill.B) 'Header fill
        ff.SetColorAtIndex(HSSFColor.Lime.Index, ex_col.header_border.R, ex_col.header_border.G, ex_col.header_border.B) 'Header border

        ff.SetColorAtIndex(HSSFColor.LightCornflowerBlue.Index, ex_col.data_even_fill.R, ex_col.data_even_fill.G, ex_col.data_even_fill.B) 'Data even fill
        ff.SetColorAtIndex(HSSFColor.LightGreen.Index, ex_col.data_odd_fill.R, ex_col.data_odd_fill.G, ex_col.data_odd_fill.B) 'Data odd  fill

        ff.SetColorAtIndex(HSSFColor.Pink.Index, ex_col.data_font.R, ex_col.data_font.G, ex_col.data_font.B) 'Data font
        ff.SetColorAtIndex(HSSFColor.Orange.Index, ex_col.data_border.R, ex_col.data_border.G, ex_col.data_border.B) 'Data border

    End Sub

    'Data
    Private Sub add_sheet_to_book(ByRef excel_book As HSSFWorkbook, ByRef data_table As DataTable)

        ' create_sheet cleans and de-duplicates the name, so the sheet name can differ from
        ' TableName.
        Dim excel_sheet As HSSFSheet = create_sheet(excel_book, data_table.TableName)

        ' Row 0 holds the column captions; data starts at row 1.
        Dim excel_row As HSSFRow = excel_sheet.CreateRow(0)
        Dim excel_cell As HSSFCell

        'Write header
        For Each data_column As DataColumn In data_table.Columns
            excel_cell = excel_row.CreateCell(data_column.Ordinal)
            excel_cell.SetCellValue(data_column.Caption)
            If format Then excel_cell.CellStyle = style_header
        Next

        Dim rowIndex As Integer = 1
        Dim curr_col As COLUMN
        Dim coltype As TypeCode

        ' st_cond picks the style row: 0 for the first data row, then 1, 0, 1 and so on, so
        ' neighbouring rows differ in fill.
        Dim st_cond As Int16 = 0

        For Each data_row As DataRow In data_table.Rows
            excel_row = excel_sheet.CreateRow(rowIndex)

            'Write data
            For Each data_column As DataColumn In data_table.Columns
                ' curr_col is read only for IS_PERC, which switches floating-point values to the
                ' percent format.
                curr_col = New COLUMN(data_column, False)
                ' coltype picks the number format. It is forced to String whenever the cell is
                ' created as text, so a Double.MinValue sentinel or a non-numeric column falls to
                ' the text style.
                coltype = Type.GetTypeCode(data_column.DataType)
                'Important Set value with proper type < otherwise it will be string

                If DATA_TABLES.col_type(data_column) = COL_TYTPES.NUMERIC AndAlso (Not data_row(data_column).Equals(Double.MinValue)) Then
                    excel_cell = excel_row.CreateCell(data_column.Ordinal, NPOI.SS.UserModel.CellType.Numeric)
                Else
                    coltype = TypeCode.String
                    excel_cell = excel_row.CreateCell(data_column.Ordinal, NPOI.SS.UserModel.CellType.String)
                End If

                ' DBNull becomes an empty text cell with the text style, and the value and
                ' hyperlink handling is skipped.
                If data_row(data_column) Is DBNull.Value Then
                    excel_cell.SetCellValue("")
                    If format Then excel_cell.CellStyle = style_data(st_cond, XLS_FORMAT.STR)
                    Continue For
                Else
                    ' The Double.MinValue sentinel is shown as the text #N/I!, as in the CSV
                    ' export.
                    If data_row(data_column).Equals(Double.MinValue) Then
                        excel_cell.SetCellValue("#N/I!")
                    Else
                        ' The value is passed as Object, so VB late binding picks the SetCellValue
                        ' overload from its runtime type. A Double is stored as a number and a
                        ' String as text.
                        excel_cell.SetCellValue(data_row(data_column))

                        If data_column.ExtendedProperties.ContainsKey("HYPERLINKS") Then
                            ' The link jumps to A1 of the sheet named by the cell value: "Cars"
                            ' gives HYPERLINK("#'Cars'!$A$1", "Cars"). Values must match sheet names
                            ' as create_sheet produced them.
                            Dim link_name As String = CStr(data_row(data_column)).Replace(Chr(34), Chr(34) & Chr(34))
                            excel_cell.SetCellFormula("HYPERLINK(" & Chr(34) & "#'" & link_name & "'!$A$1" & Chr(34) & ", " & Chr(34) & link_name & Chr(34) & ")")
                            excel_cell.CellStyle = style_hyper_link
                        Else

                            If format Then
                                Select Case coltype
                                    ' Integer types get format 0. Floating types get #,##0.0, or
                                    ' #,##0.0% for percentage columns, so 0.125 shows as 12.5%.
                                    Case TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                                        excel_cell.CellStyle = style_data(st_cond, XLS_FORMAT.INT)
                                    Case TypeCode.Decimal, TypeCode.Double, TypeCode.Single
                                        If Not curr_col.IS_PERC Then
                                            excel_cell.CellStyle = style_data(st_cond, XLS_FORMAT.DEC)
                                        Else
                                            excel_cell.CellStyle = style_data(st_cond, XLS_FORMAT.PRC)
                                        End If
                                    Case Else
                                        excel_cell.CellStyle = style_data(st_cond, XLS_FORMAT.STR)
                                End Select
                            End If

                        End If
                    End If
                End If
            Next
            rowIndex += 1

            ' Toggling after every row, including rows whose cells were all DBNull, keeps the
            ' stripes regular.
            If st_cond = 0 Then
                st_cond = 1
            Else
                st_cond = 0
            End If
        Next

        For Each dc As DataColumn In data_table.Columns
            If dc.ExtendedProperties.ContainsKey("HYPERLINKS") Then
                ' Width is in 1/256 of a character, so 10000 is about 39 characters, room for
                ' linked sheet names.
                excel_sheet.SetColumnWidth(dc.Ordinal, 10000)
            End If
        Next

    End Sub

    'Creates sheet with a valid and unique name
    Private Function create_sheet(ByRef excel_book As HSSFWorkbook, ByVal sheet_name_temp As String) As HSSFSheet

        ' These characters are dropped, not replaced, so "A/B" becomes "AB". Removing the
        ' apostrophe also keeps names usable inside the quoted '...' reference of the HYPERLINK
        ' formula.
        Dim invalid_chars As String() = {"/" _
                                            , "\" _
                                            , "?" _
                                            , "*" _
                                            , "]" _
                                            , "[" _
                                            , ":" _
                                            , "'"}

        Dim sheet_name As String = ""
        Dim cntr As Integer = 1

        For cntr = 0 To sheet_name_temp.Length - 1
            If Not invalid_chars.Contains(CStr(sheet_name_temp(cntr))) Then sheet_name += sheet_name_temp(cntr)
        Next

        If sheet_name <> "" Then
            ' Names are cut to their first 30 characters; a name left empty after cleaning becomes
            ' EXPORT.
            sheet_name = sheet_name.Substring(0, IIf(sheet_name.Length > 30, 30, sheet_name.Length))
        Else
            sheet_name = "EXPORT"
        End If

        cntr = 1

        ' On a clash, suffixes (2), (3) and so on are tried, trimming the base so the total stays
        ' within 31 characters. For a 30-character name, " (2)" has 4 characters and keeps the
        ' first 27.
        Dim excel_sheet As HSSFSheet = excel_book.GetSheet(sheet_name)
        Do While Not excel_sheet Is Nothing
            cntr += 1
            sheet_name_temp = " (" + CStr(cntr) + ")"
            sheet_name_temp = sheet_name.Substring(0, Math.Min(sheet_name.Length, 31 - sheet_name_temp.Length)) + sheet_name_temp
            excel_sheet = excel_book.GetSheet(sheet_name_temp)
            If excel_sheet Is Nothing Then
                sheet_name = sheet_name_temp
            End If
        Loop

        If Not excel_sheet Is Nothing Then
            excel_book.RemoveSheetAt(excel_book.GetSheetIndex(excel_sheet))
        End If

        excel_sheet = excel_book.CreateSheet(sheet_name)
        ' Zoom is given as the fraction 85/100, that is 85%.
        excel_sheet.SetZoom(85, 100)

        Return excel_sheet
    End Function


    'Add text and graph info
    Private Sub add_info_shape(ByRef excel_sheet As HSSFSheet, ByVal row As Integer, ByVal col As Integer)
        Dim ex_col As New export_colors
        Dim patriarch As HSSFPatriarch = excel_sheet.CreateDrawingPatriarch()
        ' The box spans 5 columns and 9 rows from (col, row) with zero offsets. MoveDontResize
        ' lets it move with cells without changing size.
        Dim anchor As HSSFClientAnchor = New HSSFClientAnchor(0, 0, 0, 0, col, row, col + 5, row + 9)
        anchor.AnchorType = AnchorType.MoveDontResize

        ' print_label separates parts with carriage returns. Each line, including the first via
        ' the leading spaces, gets a two-space indent.
        Dim rts As HSSFRichTextString = New HSSFRichTextString("  " + print_label().Replace(vbCr, vbCr + "  "))

        Dim txt As HSSFTextbox = patriarch.CreateTextbox(anchor)
        txt.String = rts

        txt.SetFillColor(ex_col.box_fill.R, ex_col.box_fill.G, ex_col.box_fill.B)
        txt.LineStyle = LineStyle.Solid
        txt.SetLineStyleColor(ex_col.box_border.R, ex_col.box_border.G, ex_col.box_border.B)

        txt.VerticalAlignment = VerticalTextAlignment.Center
        txt.HorizontalAlignment = CType(0, HorizontalTextAlignment)

        'Set the various settings of the font
        Dim font As NPOI.SS.UserModel.IFont = excel_sheet.Workbook.CreateFont()
        font.FontHeightInPoints = 11
        font.IsItalic = False
        ' Orchid is another palette slot, redefined below to the box font colour for the whole
        ' workbook.
        font.Color = HSSFColor.Orchid.Index
        font.IsBold = True
        font.FontName = file_fond

        'Set the fonts of runs in the instantiated HSSFRichTextString
        rts.ApplyFont(font)

        Dim palett As HSSFPalette = CType(excel_sheet.Workbook, HSSFWorkbook).GetCustomPalette

        palett.SetColorAtIndex(HSSFColor.Orchid.Index, ex_col.box_font.R, ex_col.box_font.G, ex_col.box_font.B) 'Box font

    End Sub

    'Add book information
    Private Sub add_book_info(ByRef excel_book As HSSFWorkbook)
        ' These replace any document and summary properties read from an existing file with fixed
        ' author, title and comment values.
        Dim dsi As NPOI.HPSF.DocumentSummaryInformation = NPOI.HPSF.PropertySetFactory.CreateDocumentSummaryInformation()
        dsi.Company = "PELREBEX S.A."
        excel_book.DocumentSummaryInformation = dsi

        Dim si As NPOI.HPSF.SummaryInformation = NPOI.HPSF.PropertySetFactory.CreateSummaryInformation()
        si.ApplicationName = "COPERT " & VARS.COPERT_VERSION_STRING_SHOW
        si.Title = "COPERT " & VARS.COPERT_VERSION_STRING_SHOW & " automated export"
        si.Subject = "COPERT " & VARS.COPERT_VERSION_STRING_SHOW & " automated export"
        si.Author = "PELREBEX S.A."
        si.Comments = "This file is an automated export by COPERT software"
        excel_book.SummaryInformation = si
    End Sub

End Class
