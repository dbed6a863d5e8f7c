' Writes export data into .xlsx workbooks through EPPlus, either as plain sheets built from a
' DataTable or DataSet or as a native pivot table that mirrors the DevExpress pivot control's
' field layout and filters. Every EPPlus path opens an ExcelPackage on file_path_used, makes
' sheets through create_sheet so names stay legal and unique, registers named styles with
' add_styles when format is on, fills the sheets, stamps workbook properties with add_book_info
' and saves. add_sheet_to_book reads the style fields that add_styles sets, so add_styles has to
' run first on the same workbook. For the pivot table, get_filtered_values turns each field's
' excluded values into names, and filter_field rewrites the pivot cache and pivot table XML so
' those items show as hidden. to_pivot skips EPPlus and lets the DevExpress control write the file
' itself.
Imports System.IO
Imports System.Xml
Imports System.Globalization
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPrinting
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Style.XmlAccess
Imports OfficeOpenXml.Drawing

''' <summary>
''' Fills in exporter_base's export routines for the xlsx format and keeps the workbook's named
''' styles between add_styles and the sheet-filling code.
''' </summary>
Public Class exporter_xlsx : Inherits exporter_base


    ''' <summary>
    ''' These stay Nothing until add_styles runs; add_sheet_to_book reads their Name only when
    ''' format is true, which is also the only case in which add_styles is called.
    ''' </summary>
    Private style_header As ExcelNamedStyleXml
    Private style_hyper_link As ExcelNamedStyleXml
    Private style_data_even As ExcelNamedStyleXml
    Private style_data_odd As ExcelNamedStyleXml

    ''' <summary>
    ''' Both constructors only forward to the base; the table or set given here is what the to_
    ''' routines later read.
    ''' </summary>
    Public Sub New(ByRef data_table As DataTable, file_path_used As String)
        MyBase.New(data_table, file_path_used)
    End Sub

    Public Sub New(ByRef data_set As DataSet, file_path_used As String)
        MyBase.New(data_set, file_path_used)
    End Sub

    ''' <summary>
    ''' Puts the pivot sheet first and the source data on a second sheet, then adds each control
    ''' field to the matching pivot area in the control's order. Dispose runs in Finally, so the
    ''' file handle is released even when a step throws, though nothing is saved in that case.
    ''' </summary>
    Public Overrides Sub to_pivot_table()

        Dim package As New ExcelPackage(New FileInfo(file_path_used))
        Try
            With package.Workbook
                Dim pivot_sheet As ExcelWorksheet = create_sheet(package.Workbook, "PivotTable")
                Dim data_sheet As ExcelWorksheet = create_sheet(package.Workbook, "Data")

                ' Passing True writes the column names as the header row; the pivot uses them as
                ' field names, and filter_field later searches this row for the field being
                ' filtered.
                data_sheet.Cells("A1").LoadFromDataTable(data_table, True, OfficeOpenXml.Table.TableStyles.Medium2)

                ' The range covers the header plus every data row: 10 rows and 4 columns give
                ' A1:D11.
                Dim range As ExcelRangeBase = data_sheet.Cells(1, 1, data_table.Rows.Count + 1, data_table.Columns.Count)

                ' Anchoring at B4 leaves room above and to the left of the table for the page
                ' filter fields and the info shape.
                Dim pivot_table As OfficeOpenXml.Table.PivotTable.ExcelPivotTable = pivot_sheet.PivotTables.Add(pivot_sheet.Cells("B4"), range, "Pivot_table")

                ' Of the two assignments to MultipleFieldFilters, the later one, False, is the
                ' value in effect.
                pivot_table.MultipleFieldFilters = True
                pivot_table.DataOnRows = False
                pivot_table.FieldPrintTitles = False
                pivot_table.RowGrandTotals = False
                pivot_table.ColumGrandTotals = True
                pivot_table.ApplyBorderFormats = False
                pivot_table.MultipleFieldFilters = False

                pivot_table.RowHeaderCaption = "Filter Rows"
                pivot_table.GrandTotalCaption = "Grand Total"

                Dim field As OfficeOpenXml.Table.PivotTable.ExcelPivotTableField
                Dim pivot_field As PivotGridField
                ' Fields are looked up by the control field's Caption, so each caption has to
                ' equal a column name written in the data sheet's header row.
                For Each pivot_field In pivot_control.GetFieldsByArea(PivotArea.FilterArea)
                    field = pivot_table.PageFields.Add(pivot_table.Fields(pivot_field.Caption))


                    ' The data sheet is passed because the pivot table's own worksheet holds no
                    ' source values; a False result simply leaves the field unfiltered.
                    filter_field(pivot_table, field.Name, get_filtered_values(pivot_field), data_sheet)
                Next


                For Each pivot_field In pivot_control.GetFieldsByArea(PivotArea.RowArea)
                    field = pivot_table.RowFields.Add(pivot_table.Fields(pivot_field.Caption))
                    filter_field(pivot_table, field.Name, get_filtered_values(pivot_field), data_sheet)
                Next

                For Each pivot_field In pivot_control.GetFieldsByArea(PivotArea.ColumnArea)
                    field = pivot_table.ColumnFields.Add(pivot_table.Fields(pivot_field.Caption))
                    filter_field(pivot_table, field.Name, get_filtered_values(pivot_field), data_sheet)
                Next

                ' Data fields always use Sum, whatever summary the control shows, and take their
                ' number format from the control field's cell format string.
                For Each pivot_field In pivot_control.GetFieldsByArea(PivotArea.DataArea)
                    Dim data_field As OfficeOpenXml.Table.PivotTable.ExcelPivotTableDataField
                    data_field = pivot_table.DataFields.Add(pivot_table.Fields(pivot_field.Caption))
                    data_field.Format = pivot_field.CellFormat.FormatString
                    data_field.Function = OfficeOpenXml.Table.PivotTable.DataFieldFunctions.Sum
                Next

                ' The shape is placed above the pivot table area, which starts at B4.
                add_info_shape(pivot_sheet, 1, 5)

            End With

            add_book_info(package)


            package.Save()

        Finally
            package?.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Writes the single data table to one sheet, with a shape to the right of its columns.
    ''' </summary>
    Protected Overrides Sub to_data_table()

        Dim package As New ExcelPackage(New FileInfo(file_path_used))
        Try
        With package.Workbook


            ' Styles must exist before add_sheet_to_book, which assigns them by name.
            If format Then
                add_styles(package.Workbook)
            End If

            add_sheet_to_book(package.Workbook, data_table)

            ' Worksheets.Count addresses the last sheet, the one just added; the shape's column is
            ' two past the table's column count, so it sits clear of the data.
            add_info_shape(package.Workbook.Worksheets(package.Workbook.Worksheets.Count), 1, data_table.Columns.Count + 2)

            add_book_info(package)


            package.Save()
        End With
        Finally
            package.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Writes every table of the data set to its own sheet, with the table named SHEETS placed
    ''' first.
    ''' </summary>
    Protected Overrides Sub to_data_set()

        Dim package_data_set As ExcelPackage = New ExcelPackage(New FileInfo(file_path_used))
        Try
        With package_data_set.Workbook

            Dim temp_table As DataTable
            If format Then
                add_styles(package_data_set.Workbook)
            End If

            ' The first pass puts the SHEETS table in the first tab; the name match is exact and
            ' case-sensitive, so a table called Sheets falls to the second pass.
            For Each temp_table In data_set.Tables
                If temp_table.TableName.Equals("SHEETS") Then
                    add_sheet_to_book(package_data_set.Workbook, temp_table)
                End If
            Next
            ' The second pass adds the other tables in the order the data set holds them.
            For Each temp_table In data_set.Tables
                If Not temp_table.TableName.Equals("SHEETS") Then
                    add_sheet_to_book(package_data_set.Workbook, temp_table)
                End If
            Next
            add_book_info(package_data_set)


            package_data_set.Save()

        End With
        Finally
            package_data_set.Dispose()
        End Try
        package_data_set = Nothing

    End Sub


    ''' <summary>
    ''' Registers the four named styles used by add_sheet_to_book; Even and Odd differ only in fill
    ''' colour, which gives the banded rows.
    ''' </summary>
    Private Sub add_styles(ByRef excel_book As ExcelWorkbook)

        Dim export_colors As New export_colors

        ' Hyperlink cells keep their data font but are shown underlined and blue.
        style_hyper_link = excel_book.Styles.CreateNamedStyle("HyperLink")
        style_hyper_link.Style.Font.UnderLine = True
        style_hyper_link.Style.Font.Color.SetColor(Color.Blue)

        style_header = excel_book.Styles.CreateNamedStyle("Header")
        With style_header.Style
            .Font.Bold = True
            .Fill.PatternType = ExcelFillStyle.Solid
            .Fill.BackgroundColor.SetColor(export_colors.header_fill)
            .Font.Color.SetColor(export_colors.header_font)
            .HorizontalAlignment = ExcelHorizontalAlignment.Center

            .Border.Top.Style = ExcelBorderStyle.Thin
            .Border.Bottom.Style = ExcelBorderStyle.Thin
            .Border.Left.Style = ExcelBorderStyle.Thin
            .Border.Right.Style = ExcelBorderStyle.Thin

            .Border.Top.Color.SetColor(export_colors.header_border)
            .Border.Bottom.Color.SetColor(export_colors.header_border)
            .Border.Left.Color.SetColor(export_colors.header_border)
            .Border.Right.Color.SetColor(export_colors.header_border)
        End With

        style_data_even = excel_book.Styles.CreateNamedStyle("Even")
        With style_data_even.Style
            .Fill.PatternType = ExcelFillStyle.Solid
            .Fill.BackgroundColor.SetColor(export_colors.data_even_fill)
            .Font.Color.SetColor(export_colors.data_font)

            .Border.Top.Style = ExcelBorderStyle.Thin
            .Border.Bottom.Style = ExcelBorderStyle.Thin
            .Border.Left.Style = ExcelBorderStyle.Thin
            .Border.Right.Style = ExcelBorderStyle.Thin

            .Border.Top.Color.SetColor(export_colors.data_border)
            .Border.Bottom.Color.SetColor(export_colors.data_border)
            .Border.Left.Color.SetColor(export_colors.data_border)
            .Border.Right.Color.SetColor(export_colors.data_border)
        End With

        style_data_odd = excel_book.Styles.CreateNamedStyle("Odd")
        With style_data_odd.Style
            .Fill.PatternType = ExcelFillStyle.Solid
            .Fill.BackgroundColor.SetColor(export_colors.data_odd_fill)
            .Font.Color.SetColor(export_colors.data_font)

            .Border.Top.Style = ExcelBorderStyle.Thin
            .Border.Bottom.Style = ExcelBorderStyle.Thin
            .Border.Left.Style = ExcelBorderStyle.Thin
            .Border.Right.Style = ExcelBorderStyle.Thin

            .Border.Top.Color.SetColor(export_colors.data_border)
            .Border.Bottom.Color.SetColor(export_colors.data_border)
            .Border.Left.Color.SetColor(export_colors.data_border)
            .Border.Right.Color.SetColor(export_colors.data_border)
        End With

    End Sub

    ''' <summary>
    ''' The DevExpress control writes the whole file itself, with the sheet named after the data
    ''' table, cell values rather than display text, and hyperlinks off.
    ''' </summary>
    Public Overrides Sub to_pivot()

        Dim export_options As New XlsxExportOptions
        export_options.ExportHyperlinks = False
        export_options.ExportMode = XlsxExportMode.SingleFile
        export_options.SheetName = data_table.TableName
        export_options.ShowGridLines = True
        export_options.TextExportMode = TextExportMode.Value
        pivot_control.ExportToXlsx(file_path_used, export_options)

    End Sub

    ''' <summary>
    ''' Writes one table to a new sheet: captions in row 1, data from row 2, where col_index holds
    ''' the worksheet row number. Banding, number formats and hyperlink styling are applied only
    ''' when format is on.
    ''' </summary>
    Private Sub add_sheet_to_book(ByRef excel_book As ExcelWorkbook, ByRef data_table As DataTable)

        Dim export_colors As New export_colors
        Dim excel_sheet As ExcelWorksheet = create_sheet(excel_book, data_table.TableName)
        Dim data_field As DataColumn, data_row As DataRow

        For Each data_field In data_table.Columns
            excel_sheet.Cells(1, data_field.Ordinal + 1).Value = data_field.Caption
        Next

        Dim column_format As String, sum_format As String
        Dim col_index As Integer
        Dim current_column As COLUMN


        ' The column count check avoids building a header range that ends before it starts when
        ' the table has no columns.
        If format AndAlso data_table.Columns.Count > 0 Then
            excel_sheet.Cells(1, 1, 1, data_table.Columns.Count).StyleName = style_header.Name
        End If

        ' An empty table gets only its header row; the autofit loop after this block still runs.
        If data_table.Rows.Count > 0 AndAlso data_table.Columns.Count > 0 Then
            col_index = 2
            For Each data_row In data_table.Rows
                For Each data_field In data_table.Columns
                    current_column = New COLUMN(data_field, False)
                    ' Cells holding Double.MinValue are written as the text #N/I! instead of the
                    ' number; DBNull never equals it, so nulls fall through to the branches below.
                    If data_row(data_field).Equals(Double.MinValue) Then
                        excel_sheet.Cells(col_index, data_field.Ordinal + 1).Value = "#N/I!"
                    Else

                        If current_column.IS_BOOL Then

                            ' Boolean columns are written as 1 or 0, with null counted as 0, so
                            ' they can be summed; the integer format set later fits these values.
                            If data_row(data_field) Is DBNull.Value Then
                                excel_sheet.Cells(col_index, data_field.Ordinal + 1).Value = 0
                            Else
                                excel_sheet.Cells(col_index, data_field.Ordinal + 1).Value = IIf(CBool(data_row(data_field)), 1, 0)
                            End If

                        Else
                            excel_sheet.Cells(col_index, data_field.Ordinal + 1).Value = data_row(data_field)
                        End If
                        If data_field.ExtendedProperties.ContainsKey("HYPERLINKS") Then
                            ' Each cell in a hyperlink column links to A1 of the sheet named by
                            ' its own value, for example a value of Fuel links to 'Fuel'!$A$1.
                            excel_sheet.Cells(col_index, data_field.Ordinal + 1).Hyperlink = New ExcelHyperLink("'" & data_row(data_field) & "'!$A$1", data_row(data_field).ToString)
                        End If
                    End If


                Next
                ' Advances to the next worksheet row once every column of this data row is
                ' written.
                col_index += 1
            Next

            If format Then

                ' Every data row first gets Even, then odd worksheet rows are switched to Odd: row
                ' 2 stays Even, row 3 becomes Odd, and so on.
                excel_sheet.Cells(2, 1, data_table.Rows.Count + 1, data_table.Columns.Count).StyleName = style_data_even.Name
                col_index = 2
                For Each data_row In data_table.Rows
                    If col_index Mod 2 > 0 Then
                        Using row_range = excel_sheet.Cells(col_index, 1, col_index, data_table.Columns.Count)
                            row_range.StyleName = style_data_odd.Name
                        End Using
                    End If
                    col_index += 1
                Next

                ' Picks a number format per column from its .NET type: integer types and Boolean
                ' get "0", Single, Double and Decimal get prc_format or dec_format depending on
                ' IS_PERC, and every other type gets "@" as text.
                Dim first_index_sum_column As Integer = -1
                sum_format = ""
                For Each data_field In data_table.Columns

                    current_column = New COLUMN(data_field, False)

                    Select Case Type.GetTypeCode(data_field.DataType)
                        Case TypeCode.Boolean, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                            column_format = "0"
                        Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                            If current_column.IS_PERC Then
                                column_format = prc_format
                            Else
                                column_format = dec_format
                            End If
                        Case Else
                            column_format = "@"

                    End Select

                    If data_field.ExtendedProperties.ContainsKey("HYPERLINKS") Then
                        ' Hyperlink columns get the hyperlink style instead of a number format;
                        ' since it replaces the banding style already set, these columns lose the
                        ' row fills.
                        excel_sheet.Cells(2, data_field.Ordinal + 1, data_table.Rows.Count + 1, data_field.Ordinal + 1).StyleName = style_hyper_link.Name
                    ElseIf data_field.ExtendedProperties("EXPORT_TYPE") = EXPORT_COL_TYPE.DATA Then
                        ' Plain data columns each get the format chosen for their own type.
                        excel_sheet.Cells(2, data_field.Ordinal + 1, data_table.Rows.Count + 1, data_field.Ordinal + 1).Style.Numberformat.Format = column_format
                    ElseIf first_index_sum_column < 0 AndAlso data_field.ExtendedProperties("EXPORT_TYPE") = EXPORT_COL_TYPE.DATA_YEAR Then
                        'We save the first year column in order to get the sum_format
                        first_index_sum_column = data_field.Ordinal + 1
                        ' Only the first DATA_YEAR column is recorded; later year columns are
                        ' skipped here because they are covered by the block format below.
                        sum_format = column_format
                    End If
                Next
                ' The format of the first year column is applied from that column to the last
                ' column of the sheet, whatever the types of the columns to its right: if the
                ' first year column is 4 of 9, columns 4 to 9 all get sum_format.
                If first_index_sum_column > 0 Then
                    'The remaining columns take the format of the first year column, so we set the format for this area
                    excel_sheet.Cells(2, first_index_sum_column, data_table.Rows.Count + 1, data_table.Columns.Count).Style.Numberformat.Format = sum_format

                End If
            End If
        End If
        ' Only hyperlink columns are autofitted, and this runs whether or not format is on.
        For Each data_field In data_table.Columns
            If data_field.ExtendedProperties.ContainsKey("HYPERLINKS") Then
                excel_sheet.Column(data_field.Ordinal + 1).AutoFit()
            End If
        Next
    End Sub


    ''' <summary>
    ''' Makes a legal, unused sheet name from the requested one and adds the sheet. Characters that
    ''' sheet names reject are dropped, the result is cut to 30 characters, and an empty result
    ''' becomes EXPORT. A taken name gets " (2)", " (3)" and so on until a free one is found.
    ''' </summary>
    Protected Function create_sheet(ByRef excel_book As ExcelWorkbook, sheet_name_temp As String) As ExcelWorksheet

        Dim sheet_name As String = ""
        Dim sheet_counter As Integer = 1
        Dim excel_sheet As ExcelWorksheet

        Dim invalid_chars() As String = {"/", "\", "?", "*", "]", "[", ":", "'"}
        ' Filter Special chars

        For char_index As Integer = 0 To sheet_name_temp.Length - 1
            ' Each character is kept only if it is not in the rejected list, so "a/b:c" becomes
            ' "abc".
            If Not invalid_chars.Contains(sheet_name_temp(char_index)) Then
                sheet_name &= sheet_name_temp(char_index)
            End If
        Next
        If sheet_name <> "" Then
            sheet_name = sheet_name.Substring(0, IIf(sheet_name.Length > 30, 30, sheet_name.Length))
        Else
            sheet_name = "EXPORT"
        End If
        sheet_counter = 1
        ' The loop relies on a lookup by name giving Nothing when no sheet has that name.
        excel_sheet = excel_book.Worksheets(sheet_name)
        While excel_sheet IsNot Nothing
            sheet_counter += 1
            Dim suffix As String = " (" & sheet_counter & ")"
            ' The base name is shortened so name plus suffix fits in 31 characters: a 30-character
            ' name with " (2)" keeps its first 27 characters.
            Dim new_name As String = sheet_name.Substring(0, Math.Min(sheet_name.Length, 31 - suffix.Length)) & suffix
            excel_sheet = excel_book.Worksheets(new_name)
            If excel_sheet Is Nothing Then
                sheet_name = new_name
            End If
        End While
        excel_sheet = excel_book.Worksheets.Add(sheet_name)

        ' Every sheet made here opens at 85% zoom in normal view.
        excel_sheet.View.ZoomScale = 85
        excel_sheet.View.PageLayoutView = False

        Return excel_sheet

    End Function

    ''' <summary>
    ''' Adds a fixed-size 300 by 161 rectangle, named after the sheet, at the given row and column
    ''' with zero offsets, filled and outlined in the export colours, and holding the text from
    ''' print_label(True).
    ''' </summary>
    Protected Sub add_info_shape(ByRef excel_sheet As ExcelWorksheet, row As Integer, col As Integer)

        Dim export_colors As New export_colors
        Dim shape As ExcelShape = excel_sheet.Drawings.AddShape(excel_sheet.Name, eShapeStyle.Rect)

        shape.SetPosition(row, 0, col, 0)
        shape.SetSize(300, 161)
        shape.Fill.Style = eFillStyle.SolidFill
        shape.Fill.Color = export_colors.box_fill
        shape.Border.Fill.Style = eFillStyle.SolidFill
        shape.Border.LineStyle = eLineStyle.Solid
        shape.Border.Width = 1
        shape.Border.Fill.Color = export_colors.box_border
        shape.Border.LineCap = eLineCap.Round
        shape.TextAnchoring = eTextAnchoringType.Center
        shape.TextVertical = eTextVerticalType.Horizontal
        shape.TextAlignment = eTextAlignment.Left
        shape.TextAnchoringControl = False
        shape.Font.Size = 11
        shape.Font.Italic = False
        shape.Font.Color = export_colors.box_font
        shape.Font.Bold = True
        ' The font is rebuilt from file_fond at the size set just above, 11.
        shape.Font.SetFromFont(New Font(file_fond, shape.Font.Size))

        shape.Text = print_label(True)

    End Sub

    ''' <summary>
    ''' Sets the workbook's title, subject, author, comments and company from fixed text, with the
    ''' version string taken from VARS.
    ''' </summary>
    Protected Sub add_book_info(ByRef package As ExcelPackage, Optional is_dione As Boolean = False)
        package.Workbook.Properties.Title = "COPERT " & VARS.COPERT_VERSION_STRING_SHOW & " automated export"
        package.Workbook.Properties.Subject = "COPERT " & VARS.COPERT_VERSION_STRING_SHOW & " automated export"
        package.Workbook.Properties.Author = "PELREBEX S.A."
        package.Workbook.Properties.Comments = "This file is an automated export by COPERT software"
        package.Workbook.Properties.Company = "PELREBEX S.A."
    End Sub

    ''' <summary>
    ''' Rebuilds the cache field's shared items from the distinct source values in the named column,
    ''' then rewrites that pivot field's items so each value listed in filters is hidden. Returns
    ''' False and changes nothing when filters is empty, the cache has no cacheFields, or the field
    ''' or its header cell is not found; it returns True once the items are rewritten.
    ''' </summary>
    Private Function filter_field(pivotTable As OfficeOpenXml.Table.PivotTable.ExcelPivotTable, pageFieldName As String, filters As IEnumerable(Of Object), Optional dataWorksheet As OfficeOpenXml.ExcelWorksheet = Nothing) As Boolean

        ' With nothing to hide, the field is left exactly as EPPlus wrote it.
        If Enumerable.Count(filters) = 0 Then Return False

        '## Init
        '# Worksheet
        Dim wsData As ExcelWorksheet = If(dataWorksheet, pivotTable.WorkSheet)
        '# PivotCacheDefinition
        Dim cacheDefinitionXml As XmlDocument = pivotTable.CacheDefinition.CacheDefinitionXml
        Dim cacheFieldsXmlElement As XmlElement = cacheDefinitionXml.FirstChild.Item("cacheFields")
        If cacheFieldsXmlElement Is Nothing Then Return False
        '# PivotTable
        Dim fieldIndex As Integer = 0

        '## Build the uniqueItemsList (SharedItems)
        Dim selectedFieldIndex As Integer = -1
        Dim uniqueItemsList As List(Of Object) = Nothing



        ' Cache fields follow the source columns in order, so fieldIndex here is the same position
        ' used later to find the matching pivotField.
        For Each cacheFieldXmlElement As XmlElement In cacheFieldsXmlElement

            Dim nameXmlAttribute As XmlAttribute = cacheFieldXmlElement.Attributes("name")

            ' Names are matched ignoring case, both here and when searching the header row below.
            If nameXmlAttribute IsNot Nothing AndAlso nameXmlAttribute.Value.Equals(pageFieldName, StringComparison.OrdinalIgnoreCase) Then
                selectedFieldIndex = fieldIndex

                Dim wsSourceDataAddress = New ExcelAddress(pivotTable.CacheDefinition.SourceRange.Address)
                ' This is the header row of the pivot's source range on the data sheet.
                Dim fieldRowRange As ExcelRange = wsData.Cells(wsSourceDataAddress.Start.Row, wsSourceDataAddress.Start.Column, wsSourceDataAddress.Start.Row, wsSourceDataAddress.End.Column)
                Dim firstFieldHeaderRangeValue = fieldRowRange.FirstOrDefault(Function(cell) cell.Value.ToString().Equals(pageFieldName, StringComparison.OrdinalIgnoreCase))

                If firstFieldHeaderRangeValue Is Nothing Then Return False

                ' Takes the cells below the header in this column, one per data row: for A1:D11
                ' that is 10 cells. A one-cell result comes back as a single value, so it is
                ' wrapped into a 1x1 array.
                Dim range_value = firstFieldHeaderRangeValue.Offset(1, 0, (wsSourceDataAddress.End.Row - wsSourceDataAddress.Start.Row), 1).Value
                Dim range = TryCast(range_value, Object(,))
                If range Is Nothing Then range = New Object(,) {{range_value}}
                ' Distinct keeps first-seen order, and this order sets the index each item is
                ' given in the x attribute later; empty cells stay as Nothing and become one blank
                ' item.
                uniqueItemsList = range.Cast(Of Object).Distinct().ToList()
                ' Blanks pass this check: when the only non-string value is Nothing,
                ' FirstOrDefault returns Nothing, so strings mixed with blanks are allowed.
                If uniqueItemsList.FirstOrDefault(Function(v) TypeOf (v) Is String) IsNot Nothing AndAlso uniqueItemsList.FirstOrDefault(Function(v) Not TypeOf (v) Is String) IsNot Nothing Then
                    Throw New NotImplementedException("Filter function does not (yet) support mixed parameter types")
                End If

                Dim uniqueItemsXmlElement As XmlElement = TryCast(cacheFieldXmlElement.GetElementsByTagName("sharedItems").Item(0), XmlElement)
                If uniqueItemsXmlElement Is Nothing Then Continue For
                ' Attributes are cleared so only those written below describe the rebuilt list.
                uniqueItemsXmlElement.RemoveAllAttributes()
                ' Mixed types were rejected above, so a list with no strings holds only
                ' numbers and blanks. Numbers are written as <n> items, blanks as <m>, and all others as <s>.
                Dim is_numeric As Boolean = uniqueItemsList.FirstOrDefault(Function(v) TypeOf (v) Is String) Is Nothing
                If is_numeric Then
                    Dim xAttribute As XmlAttribute = cacheDefinitionXml.CreateAttribute("containsSemiMixedTypes")
                    ' Here containsSemiMixedTypes is 1 only when a blank is present among the
                    ' numbers.
                    xAttribute.Value = If(uniqueItemsList.Contains(Nothing), "1", "0")
                    uniqueItemsXmlElement.Attributes.Append(xAttribute)
                    xAttribute = cacheDefinitionXml.CreateAttribute("containsString")
                    xAttribute.Value = "0"
                    uniqueItemsXmlElement.Attributes.Append(xAttribute)
                    xAttribute = cacheDefinitionXml.CreateAttribute("containsNumber")
                    xAttribute.Value = "1"
                    uniqueItemsXmlElement.Attributes.Append(xAttribute)
                    xAttribute = cacheDefinitionXml.CreateAttribute("containsInteger")
                    ' Marked as integer only when every item is an Integer or Long; a blank or a
                    ' Double makes it 0, so {1, 2, blank} gives 0.
                    xAttribute.Value = If(uniqueItemsList.Any(Function(v) Not TypeOf (v) Is Integer AndAlso Not TypeOf (v) Is Long), "0", "1")
                    uniqueItemsXmlElement.Attributes.Append(xAttribute)
                End If
                Dim countXAttribute As XmlAttribute = cacheDefinitionXml.CreateAttribute("count")
                ' The count includes the blank item when there is one, so {1, 2, blank} gives 3.
                countXAttribute.Value = uniqueItemsList.Count.ToString(CultureInfo.InvariantCulture)
                uniqueItemsXmlElement.Attributes.Append(countXAttribute)
                If uniqueItemsList.Contains(Nothing) Then
                    Dim blankXAttribute As XmlAttribute = cacheDefinitionXml.CreateAttribute("containsBlank")
                    blankXAttribute.Value = "1"
                    uniqueItemsXmlElement.Attributes.Append(blankXAttribute)
                End If
                For Each uniqueItem In uniqueItemsList
                    ' Blanks become m elements with no value, numbers n and text s.
                    Dim uniqueItemXmlElement As XmlElement = cacheDefinitionXml.CreateElement(If(uniqueItem Is Nothing, "m", If(is_numeric, "n", "s")), uniqueItemsXmlElement.NamespaceURI)
                    If uniqueItem IsNot Nothing Then
                        Dim vXAttribute = cacheDefinitionXml.CreateAttribute("v")
                        ' Invariant culture keeps the decimal point fixed, so 1.5 is written as
                        ' "1.5" on any system locale.
                        vXAttribute.Value = Convert.ToString(uniqueItem, CultureInfo.InvariantCulture)
                        uniqueItemXmlElement.Attributes.Append(vXAttribute)
                    End If
                    uniqueItemsXmlElement.AppendChild(uniqueItemXmlElement)
                Next

                Exit For
            End If

            fieldIndex += 1
        Next


        If selectedFieldIndex = -1 OrElse uniqueItemsList Is Nothing Then
            Return False
        End If


        '## Filter PivotTableXML
        Dim pivotTableXml As XmlDocument = pivotTable.PivotTableXml
        Dim pivotFieldsXmlElement As XmlElement = pivotTableXml.FirstChild.Item("pivotFields")
        If pivotFieldsXmlElement Is Nothing Then Return False

        ' Matching uses Object.Equals, so a filter string matches only a string item with the same
        ' text and case, never a number.
        Dim selectedPropertyFilters As List(Of Object) = filters.ToList()

        fieldIndex = 0
        For Each pivotFieldXmlElement As XmlElement In pivotFieldsXmlElement
            '# When field is matching with selectedFieldIndex
            If fieldIndex = selectedFieldIndex Then
                '## Allow multiple selection for field
                Dim multipleItemSelectionAllowedXAttribute As XmlAttribute = pivotTableXml.CreateAttribute("multipleItemSelectionAllowed")
                ' Multiple selection lets several items be hidden at once on this field.
                multipleItemSelectionAllowedXAttribute.Value = "1"
                pivotFieldXmlElement.Attributes.Append(multipleItemSelectionAllowedXAttribute)

                Dim pivotFieldItemsXmlElement As XmlElement = TryCast(pivotFieldXmlElement.GetElementsByTagName("items").Item(0), XmlElement)
                If pivotFieldItemsXmlElement Is Nothing Then Return False
                ' RemoveAll drops the old children and attributes of items, so the list is rebuilt
                ' from scratch.
                pivotFieldItemsXmlElement.RemoveAll()

                Dim countXAttribute = pivotTableXml.CreateAttribute("count")
                ' The count is one more than the shared items for the closing default item: 3
                ' values give 4.
                countXAttribute.Value = (uniqueItemsList.Count + 1).ToString(CultureInfo.InvariantCulture)
                pivotFieldItemsXmlElement.Attributes.Append(countXAttribute)
                ' Appending an element that is already a child moves it to the end of the field's
                ' children.
                pivotFieldXmlElement.AppendChild(pivotFieldItemsXmlElement)

                '## Append items to the filter
                For i As Integer = 0 To uniqueItemsList.Count - 1
                    Dim pivotFieldItemXmlElement As XmlElement = pivotTableXml.CreateElement("item", pivotFieldItemsXmlElement.NamespaceURI)
                    Dim xAttribute = pivotTableXml.CreateAttribute("x")
                    ' x points at the shared item with the same index, which is why the loop
                    ' follows uniqueItemsList order.
                    xAttribute.Value = i.ToString(CultureInfo.InvariantCulture)
                    pivotFieldItemXmlElement.Attributes.Append(xAttribute)

                    ' h set to 1 marks the item hidden, so excluded values drop out of the pivot's
                    ' view.
                    If selectedPropertyFilters.Contains(uniqueItemsList(i)) Then
                        xAttribute = pivotTableXml.CreateAttribute("h")
                        xAttribute.Value = "1"
                        pivotFieldItemXmlElement.Attributes.Append(xAttribute)
                    End If
                    pivotFieldItemsXmlElement.AppendChild(pivotFieldItemXmlElement)
                Next

                ' The list ends with the default item, which is counted in the count above.
                Dim def = pivotTableXml.CreateElement("item", pivotFieldItemsXmlElement.NamespaceURI)
                Dim tAttribute = pivotTableXml.CreateAttribute("t")
                tAttribute.Value = "default"
                def.Attributes.Append(tAttribute)

                pivotFieldItemsXmlElement.AppendChild(def)
                Exit For
            End If

            fieldIndex += 1
        Next

        Return True

    End Function

    ''' <summary>
    ''' Turns the control field's excluded values into names: each value is taken as an id, looked
    ''' up by primary key in the table given by COLUMN's get_table_id, and replaced by its NAME, or
    ''' by "-" when no row matches. The loop variable converts each value to Int16, so values have
    ''' to be numeric and fit that range.
    ''' </summary>
    Private Function get_filtered_values(ByRef pivot_field As PivotGridField) As IEnumerable(Of Object)

        ' No excluded values give an empty result, which makes filter_field leave the field
        ' unfiltered.
        Dim return_array() As Object = {}

        Dim excluded_values() As Object = pivot_field.FilterValues.ValuesExcluded

        Dim current_column_id As Int16
        Dim current_column_value As String
        Dim current_column As COLUMN
        Dim current_row As DataRow

        For Each current_column_id In excluded_values

            current_column = New COLUMN(pivot_field.FieldName, False)
            current_row = current_column.get_table_id.Rows.Find(New Object() {current_column_id})
            If current_row IsNot Nothing Then
                current_column_value = current_row.Item("NAME").ToString
            Else
                ' Every unmatched id becomes "-", so several of them all hide a "-" item if the
                ' data holds one.
                current_column_value = "-"
            End If

            FUNCS.array_insert(return_array, current_column_value)

        Next
        Return return_array
    End Function

End Class
