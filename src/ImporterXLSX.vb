''' <summary>
''' Import COPERT data
''' </summary>
Public Class ImporterXLSX
	Inherits ImporterAbstract

	Public Sub New(importPath As String)
		MyBase.New(importPath)
	End Sub

	Public Overrides Sub Init()
		Dim cellFuncs As New XLSXFuncs()

		' Copy the import file to a temporary file
		Dim fileRand = FILE_FOLD.get_rand_filename(IO.Path.GetExtension(importPath))
		' The package opens only this copy, which the Finally block deletes whether or not loading
		' succeeds.
		IO.File.Copy(importPath, fileRand)

		' Load a workbook from a file
		Dim xlsFileRand = New IO.FileInfo(fileRand)
		Dim package As OfficeOpenXml.ExcelPackage = Nothing
		Dim workbook As OfficeOpenXml.ExcelWorkbook = Nothing

		Try
		package = New OfficeOpenXml.ExcelPackage(xlsFileRand)

		'Get the work book in the file
		workbook = package.Workbook

		' A sheet is kept only when row 1 has at least one year header, and each such column
		' becomes a YEAR whose text is kept as written. Rows from 2 on give one DATA per non-empty
		' cell that is not "#N/I!". KEY is the text of every column left of the first year column:
		' if the first year is in column 4, the key comes from columns 1 to 3.
		_copertData = New CopertData() With {
			.SHEETS = (From s In workbook.Worksheets
					   Where s.Dimension IsNot Nothing AndAlso Enumerable.Range(1, s.Dimension.End.Column).Any(Function(col) cellFuncs.GetCellYear(s.Cells(1, col)) > 0)
					   Select New CopertData_SHEET With {
						   .NAME = s.Name,
						   .YEARS = (From cellCol In Enumerable.Range(1, s.Dimension.End.Column)
									 Where cellFuncs.GetCellYear(s.Cells(1, cellCol)) > 0
									 Select New CopertData_YEAR With {
										 .YEAR = s.Cells(1, cellCol).GetValue(Of String),
										 .DATA = (From row As Integer In Enumerable.Range(2, s.Dimension.End.Row)
												  Where cellFuncs.IsCell(s.Cells(row, cellCol)) AndAlso Not cellFuncs.IsCellStr(s.Cells(row, cellCol), "#N/I!")
												  Select New CopertData_DATA With {
													  .KEY = (From cellColV In Enumerable.Range(1, Enumerable.Range(1, s.Dimension.End.Column).First(Function(col) cellFuncs.GetCellYear(s.Cells(1, col)) > 0) - 1)
															  Select s.Cells(row, cellColV).GetValue(Of String)
									   ).ToList,
									   .VAL = s.Cells(row, cellCol).GetValue(Of String)
								   }
						   ).ToList
					   }
			).ToList
		   }
		   ).ToList
		}

		Finally
		If workbook IsNot Nothing Then workbook.Dispose()
		If package IsNot Nothing Then package.Dispose()

		FILE_FOLD.file_delete(fileRand)
		End Try

		' ParseJson is reached only after _copertData is filled; an exception while loading
		' propagates out of the Finally and skips it.
		ParseJson()
	End Sub

	Public Overrides Function ConstructActualImportFile() As String
		' The spreadsheet is already the import file, so its path is returned unchanged.
		Return importPath
	End Function

End Class

''' <summary>
''' Import COPERT observed JSON
''' </summary>
Public Class ImporterJSON
	Inherits ImporterAbstract

	Public Sub New(importPath As String)
		MyBase.New(importPath)
	End Sub

	Public Overrides Sub Init()

		Dim cellFuncs As New XLSXFuncs

		' Copy the import file to a temporary file
		Dim fileRand = FILE_FOLD.get_rand_filename(IO.Path.GetExtension(importPath))
		IO.File.Copy(importPath, fileRand)

		Dim jsonContent As String = IO.File.ReadAllText(fileRand)

		' JSON field names must match the CopertData property names to be filled.
		_copertData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of CopertData)(jsonContent)

		FILE_FOLD.file_delete(fileRand)

		ParseJson()
	End Sub

	Public Overrides Function ConstructActualImportFile() As String
		Dim tableFind As TABLE

		Dim ds As DataSet = New DataSet

		' Each sheet becomes one DataTable: key columns, then one column per year, then a row per
		' key, and all the tables are exported to a new xlsx file.
		For Each s As CopertData_SHEET In CopertData.SHEETS
			'Find column with sheet
			Dim importColumn As COLUMN = allImportsColumns.FirstOrDefault(Function(x) clear_sheet_name(x.get_caption_full).ToUpper.Trim.Equals(s.NAME.ToUpper.Trim))
			' The match compares the cleaned column caption with the sheet name, upper-cased and
			' trimmed; a sheet with no match is left out of the output.
			If importColumn Is Nothing Then Continue For
			' The sheet's own year columns (a user sheet's may be e.g. 2020_OP).
			Dim sheetYears = s.YEARS.Select(Function(y) y.YEAR).ToList

			'Table
			Dim tableAssign As DataTable = importColumn.get_parent_table_from_column
			tableFind = New TABLE(tableAssign)
			tableFind.add_extened_properties()
			Dim tableId = importColumn.get_table_id

			'Datatable of import
			Dim t As New DataTable(s.NAME.ToUpper.Trim)

			Dim columnKey As COLUMN
			Dim colName As DataColumn

			'copy general properties
			t.ExtendedProperties.CopyPropertiesFrom(tableAssign.ExtendedProperties)
			For Each c As DataColumn In tableAssign.PrimaryKey
				columnKey = New COLUMN(c, False)
				' A vehicle-id key expands into its veh_cols, and into its tech_cols only when the
				' table shows technologies, all as string header columns.
				If columnKey.IS_VEH_ID Then
					For Each v As String In columnKey.veh_cols
						columnKey = New COLUMN(v, True)
						colName = t.Columns.Add(columnKey.ColumnName, GetType(String))
						colName.ExtendedProperties.Add("EXPORT_TYPE", EXPORT_COL_TYPE.HEADER)
						colName.Caption = columnKey.get_caption_one_row_unit("")
						colName = Nothing
					Next
					If tableFind.show_techs Then
						For Each v In columnKey.tech_cols
							columnKey = New COLUMN(v, True)
							colName = t.Columns.Add(columnKey.ColumnName, GetType(String))
							colName.ExtendedProperties.Add("EXPORT_TYPE", EXPORT_COL_TYPE.HEADER)
							colName.Caption = columnKey.get_caption_one_row_unit("")
							colName = Nothing
						Next
					End If

				Else
					t.Columns.Add(c.ColumnName, GetType(String))
					t.Columns(c.ColumnName).Caption = columnKey.get_caption_full
					t.Columns(c.ColumnName).ExtendedProperties.CopyPropertiesFrom(c.ExtendedProperties)
				End If
			Next
			' Every column added so far forms the key, in column order, which must follow the
			' order of the KEY lists because values are assigned by ordinal.
			t.PrimaryKey = t.Columns.Cast(Of DataColumn).ToArray

			sheetYears.ForEach(Sub(x)
							  Dim colYear As DataColumn = t.Columns.Add(x.ToString)
							  ' Year columns are numeric when there is no id table or it has a
							  ' VALUE column, otherwise text; the same test picks the missing
							  ' marker below.
							  colYear.DataType = If(tableId Is Nothing OrElse tableId.Columns.Contains("VALUE"), GetType(Double), GetType(String))
							  colYear.ExtendedProperties.Add("IS_PERC", importColumn.IS_PERC)
							  colYear.ExtendedProperties.Add("EXPORT_TYPE", EXPORT_COL_TYPE.DATA)
							  colYear = Nothing
						  End Sub)

			For Each dataYear In s.YEARS
				' Entries whose key length differs from the number of key columns are dropped.
				For Each dataData In dataYear.DATA.Where(Function(x) x.KEY.Count = t.PrimaryKey.Count)
					Dim row As DataRow = t.Rows.Cast(Of DataRow).FirstOrDefault

					'Row must have stored data, use primary key fields to query
					If t.PrimaryKey.Length > 0 Then row = t.Rows.Find(dataData.KEY.ToArray)

					'no data, set primary key fields
					If row Is Nothing Then
						row = t.NewRow
						' Key value i goes to column ordinal i, so KEY {"A","B"} fills column 0
						' with "A" and column 1 with "B".
						t.PrimaryKey.ToList.ForEach(Sub(x) row(x) = dataData.KEY.Skip(x.Ordinal).First)
						If tableId Is Nothing OrElse tableId.Columns.Contains("VALUE") Then
							' Every year starts with the missing marker, so a year lacking this
							' key keeps Double.MinValue or "#N/I!".
							sheetYears.ForEach(Sub(x) row(x.ToString) = Double.MinValue)
						Else
							sheetYears.ForEach(Sub(x) row(x.ToString) = "#N/I!")
						End If
						t.Rows.Add(row)
					End If

					If dataData.VAL IsNot Nothing Then
						If tableId Is Nothing OrElse tableId.Columns.Contains("VALUE") Then
							' A value that does not parse is stored like a missing one.
							row(dataYear.YEAR.ToString) = If(dataData.VALtoDouble, Double.MinValue)
						Else
							row(dataYear.YEAR.ToString) = If(dataData.VAL, "#N/I!")
						End If

					End If

				Next
			Next

			ds.Tables.Add(t)

		Next

		' Changes are committed before the DataSet is handed to the exporter.
		ds.AcceptChanges()

		Dim fileXLSX As String = FILE_FOLD.get_rand_filename("xlsx")

		Dim exp As exporter_xlsx = New exporter_xlsx(ds, fileXLSX)
		exp.to_data()

		ds.Dispose()

		' The caller receives the path of the generated xlsx instead of the JSON path.
		Return fileXLSX
	End Function

End Class
