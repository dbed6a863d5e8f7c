' Writes one year's emission totals into an existing spreadsheet, on the sheet named for that
' year, as a background worker. BackworkerDoWork checks the path, saves the project and copies the
' target to a temporary file. It then builds a DataTable with create_nfr, hands it to HandleXLSX
' or HandleXLS by extension, and copies the edited file back over the target. create_nfr fills
' each row through fill_polCols and fill_totCols, which run SQL sums over the project database and
' pass them to populate_row. Cells still empty at the end become sentinel numbers from
' tB_NFR_KEYS, and the writers turn these back into the text codes NE, NA or NO.
Imports System.ComponentModel
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports OfficeOpenXml

''' <summary>
''' Each instance handles one export. filePath, year and lubricants are fixed at construction and
''' read by every later step. filePathTemp is set in BackworkerDoWork and read by the writers and by
''' BackworkerFinished.
''' </summary>
Public Class worker_export_NFR
    Inherits worker_base

    Private filePath As String
    Private filePathTemp As String
    Private year As Short
    ''' <summary>
    ''' When True, create_nfr adds sheet row 91, with EMISSION_ID 14 for vehicles outside segments
    ''' 33, 35 and 41.
    ''' </summary>
    Private lubricants As Boolean

    Public Sub New(ByVal file_path As String, ByVal year As Short, ByVal lubricants As Boolean)
        MyBase.New("Exporting", True, PROGRES_TYPE.EXPORT_NFR, "")

        Me.filePath = file_path
        Me.year = year
        Me.lubricants = lubricants

        ' These are two mirrored maps. Code to sentinel is used when create_nfr fills empty cells,
        ' and sentinel to code is used by both writers. The three values must stay distinct,
        ' because any cell equal to one of them is written as text. These maps replace the ones
        ' made by the field initializers.
        hash_keys_vals = New Hashtable
        hash_keys_vals.Add("NE", -666.665)
        hash_keys_vals.Add("NA", -666.666)
        hash_keys_vals.Add("NO", -666.667)

        hash_vals_keys = New Hashtable
        hash_vals_keys.Add(-666.665, "NE")
        hash_vals_keys.Add(-666.666, "NA")
        hash_vals_keys.Add(-666.667, "NO")

    End Sub

    Private hash_keys_vals As Hashtable = New Hashtable
    Private hash_vals_keys As Hashtable = New Hashtable

    ''' <summary>
    ''' The target file is deleted and replaced only after the writer has finished with the copy, so
    ''' an exception or cancellation before that point leaves the original file as it was.
    ''' </summary>
    Protected Overloads Overrides Sub BackworkerDoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        ProgVal += 1

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' Rejects an empty path, or one whose file name is only the extension.
        If filePath = "" Or IO.Path.GetFileName(filePath).ToLower = ".xls" Then
            Throw New worker_warning_error("Please select a proper NFR file path.")
        End If
        ' An existing target that another process holds open is refused before any work is done.
        If My.Computer.FileSystem.FileExists(filePath) Then
            If FILE_FOLD.file_is_inuse(filePath) Then
                Throw New worker_warning_error("File is already used by another process.")
            End If
        End If

        'NEED TO SAVE REST OF YEARS AS WELL, IN CASE TABLES H_EMISSIONS AND H_NMVOC
        'ARE EMPTY AND COULD NOT BE REFRESHED YET (NFR EXPORT SIMULATION)
        If Not PROJECT.active_year Is Nothing Then
            SaveCurrentYear(e, True)
        Else
            ' Without an active year nothing is saved, but progress still advances by three steps
            ' per table that has a year, in place of the save.
            ProgVal += (3 * PROJECT.table_count_with_year)
        End If

        ' The temporary name keeps the extension of filePath. The copy is edited rather than the
        ' target.
        filePathTemp = FILE_FOLD.get_rand_filename(IO.Path.GetExtension(filePath))
        FILE_FOLD.create_path_of_file(filePathTemp, False)
        IO.File.Copy(filePath, filePathTemp)
        ProgVal += 1

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' The sheet name uses the two-digit year: for year 2019 it is "NFR-19". Only a sheet with
        ' exactly this name is written; without one, the file is copied back unchanged.
        Dim nfr_sheet_name As String = "NFR-" & New Date(Me.year, 1, 31).ToString("yy")
        Dim dataTableNFR = create_nfr()

        ' Nothing here means create_nfr saw a cancellation request.
        If dataTableNFR Is Nothing Then
            e.Cancel = True
            Exit Sub
        End If

        ' The extension is lowercased, so ".XLSX" also goes to EPPlus. Every other extension goes
        ' to the NPOI path, which handles the binary format.
        If IO.Path.GetExtension(filePath).ToLower.Contains("xlsx") Then  'XLSX HANDLE
            HandleXLSX(nfr_sheet_name, dataTableNFR)

        Else   'XLS HANDLE

            HandleXLS(nfr_sheet_name, dataTableNFR)

        End If

        ' A failed delete is raised as an error, so BackworkerFinished logs it and removes the
        ' temporary copy, and the target stays in place.
        If FILE_FOLD.file_delete(filePath) = False Then _
            Throw New Exception("File is already used by another process.")

        FILE_FOLD.create_path_of_file(filePath, False)
        IO.File.Copy(filePathTemp, filePath)

        FILE_FOLD.file_delete(filePathTemp)

        ProgVal += 1

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        e.Result = True
    End Sub

    ''' <summary>
    ''' Writes every table cell whose column has a positive COL_NUM into the named sheet of the
    ''' temporary copy. EPPlus cell indexes are 1-based, so ROW and COL_NUM are used unchanged: ROW
    ''' 27 with COL_NUM 5 is cell E27. The found and the missing sheet branch both advance progress
    ''' by four.
    ''' </summary>
    Private Sub HandleXLSX(ByVal sheetName As String, ByVal dataTableNFR As DataTable)
        Dim fileInfo As New IO.FileInfo(filePathTemp)
        Dim excelPackage As New ExcelPackage(fileInfo)
        Try
        Dim excelWorkbook = excelPackage.Workbook
        Dim nfrWorksheet = excelWorkbook.Worksheets.FirstOrDefault(Function(x) x.Name = sheetName)
        If Not nfrWorksheet Is Nothing Then
            For Each dataRowNFR As DataRow In dataTableNFR.Rows
                For Each dataColumnNFR As DataColumn In dataRowNFR.Table.Columns.Cast(Of DataColumn).Where(Function(x) x.ExtendedProperties("COL_NUM") > 0)
                    ' Columns are Double and the map keys are Double, so a cell holding -666.666
                    ' matches and is written as the text "NA". Other values, zeros included, are
                    ' written as numbers.
                    If Not hash_vals_keys.ContainsKey(dataRowNFR(dataColumnNFR)) Then
                        nfrWorksheet.Cells(dataRowNFR("ROW"), dataColumnNFR.ExtendedProperties("COL_NUM")).Value = dataRowNFR(dataColumnNFR)
                    Else
                        nfrWorksheet.Cells(dataRowNFR("ROW"), dataColumnNFR.ExtendedProperties("COL_NUM")).Value = hash_vals_keys(dataRowNFR(dataColumnNFR))
                    End If
                Next
            Next

            ProgVal += 1

            ' Save writes back to filePathTemp, which BackworkerDoWork then copies over the
            ' target.
            excelPackage.Save()
            ProgVal += 1
            nfrWorksheet.Dispose()
            excelWorkbook.Dispose()
            excelPackage.Dispose()
            ProgVal += 1

            nfrWorksheet = Nothing
            excelWorkbook = Nothing
            excelPackage = Nothing
            fileInfo = Nothing

            ProgVal += 1

        Else
            ProgVal += 4
        End If
        Finally
            ' Releases the package also when writing throws or the sheet is missing; in the
            ' missing case the copy is never saved.
            If Not excelPackage Is Nothing Then excelPackage.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' This is the NPOI counterpart of HandleXLSX. It loads the whole copy into an HSSFWorkbook,
    ''' edits the named sheet in memory and writes the workbook back over the copy, advancing
    ''' progress by four on either branch.
    ''' </summary>
    Private Sub HandleXLS(ByVal sheetName As String, ByVal dataTableNFR As DataTable)
        Dim myfile As IO.FileStream
        Dim workbook As HSSFWorkbook

        If My.Computer.FileSystem.FileExists(filePathTemp) = False Then
            workbook = New HSSFWorkbook
        Else
            myfile = New IO.FileStream(filePathTemp, IO.FileMode.Open, IO.FileAccess.ReadWrite)
            Try
                workbook = New HSSFWorkbook(myfile)
            Finally
                ' The stream can be closed right after loading because the workbook holds the file
                ' contents in memory. The copy is opened again later for writing.
                myfile.Close()
            End Try
        End If

        'SHEET
        Dim my_sheet As HSSFSheet = workbook.GetSheet(sheetName)
        Dim row As HSSFRow
        Dim colNFR As HSSFCell

        If Not my_sheet Is Nothing Then
            ProgVal += 1

            For Each dataRowNFR As DataRow In dataTableNFR.Rows
                ' NPOI row and cell indexes are 0-based, ROW and COL_NUM 1-based as in HandleXLSX.
                row = my_sheet.GetRow(dataRowNFR("ROW") - 1)
                ' A row or cell that does not exist in the sheet is created, so any target
                ' position can be written.
                If row Is Nothing Then
                    row = my_sheet.CreateRow(dataRowNFR("ROW") - 1)
                End If

                For Each dataColumnNFR As DataColumn In dataRowNFR.Table.Columns.Cast(Of DataColumn).Where(Function(x) x.ExtendedProperties("COL_NUM") > 0)
                    colNFR = row.GetCell(dataColumnNFR.ExtendedProperties("COL_NUM") - 1)
                    If colNFR Is Nothing Then
                        colNFR = row.CreateCell(dataColumnNFR.ExtendedProperties("COL_NUM") - 1)
                    End If

                    ' The cell is reset to blank before its new type is set, so a previous value
                    ' of another type is dropped first.
                    colNFR.SetCellType(CellType.Blank)

                    ' Real values are stored as numeric cells, and sentinels as string cells
                    ' holding their code, the same as in HandleXLSX.
                    If Not hash_vals_keys.ContainsKey(dataRowNFR(dataColumnNFR)) Then
                        colNFR.SetCellType(CellType.Numeric)
                        colNFR.SetCellValue(dataRowNFR(dataColumnNFR))
                    Else
                        colNFR.SetCellType(CellType.String)
                        colNFR.SetCellValue(hash_vals_keys(dataRowNFR(dataColumnNFR)))
                    End If

                Next
            Next

            ProgVal += 1

            If My.Computer.FileSystem.FileExists(filePathTemp) = False Then
                ' FileMode.Create truncates the existing copy, so the whole workbook is rewritten.
                myfile = New IO.FileStream(filePathTemp, IO.FileMode.Create)
            Else
                myfile = New IO.FileStream(filePathTemp, IO.FileMode.Create)
            End If

            ProgVal += 1

            workbook.Write(myfile)
            workbook = Nothing
            ProgVal += 1

            myfile.Close()
            myfile.Dispose()
            myfile = Nothing
        Else
            ProgVal += 4
        End If
    End Sub

    ''' <summary>
    ''' Runs after BackworkerDoWork in every outcome and deletes the temporary copy, which also
    ''' covers runs that stopped before BackworkerDoWork removed it. Errors are logged and shown, a
    ''' cancelled run does nothing more, and a successful run stores the exported path.
    ''' </summary>
    Protected Overloads Overrides Sub BackworkerFinished(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        FILE_FOLD.file_delete(filePathTemp)

        If Not e.Error Is Nothing Then
            ERROR_LOGGER.LOG(e.Error, "Export table")
            ErrorMessage("Error while exporting.", e.Error)
        ElseIf e.Cancelled Then
        Else
            FUNCS.last_path = filePath
        End If
    End Sub

    ''' <summary>
    ''' Builds one DataRow per sheet row. Each column carries its target sheet column in the COL_NUM
    ''' extended property. ROW has COL_NUM -1, so every COL_NUM &gt; 0 filter skips it, and sheet
    ''' column 31 has no table column at all. The function returns Nothing as soon as cancellation
    ''' is seen.
    ''' </summary>
    Private Function create_nfr() As DataTable
        Dim t_NFR As DataTable = New DataTable("NFR")

        t_NFR.Columns.Add("ROW", GetType(System.Int32)).ExtendedProperties.Add("COL_NUM", -1)

        t_NFR.Columns.Add("NOX", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 5)
        t_NFR.Columns.Add("NMVOC", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 6)
        t_NFR.Columns.Add("SOX", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 7)
        t_NFR.Columns.Add("NH3", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 8)
        t_NFR.Columns.Add("PM25", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 9)
        t_NFR.Columns.Add("PM10", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 10)
        t_NFR.Columns.Add("TSP", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 11)
        t_NFR.Columns.Add("BC", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 12)
        t_NFR.Columns.Add("CO", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 13)
        t_NFR.Columns.Add("PB", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 14)
        t_NFR.Columns.Add("CD", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 15)
        t_NFR.Columns.Add("HG", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 16)
        t_NFR.Columns.Add("AS", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 17)
        t_NFR.Columns.Add("CR", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 18)
        t_NFR.Columns.Add("CU", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 19)
        t_NFR.Columns.Add("NI", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 20)
        t_NFR.Columns.Add("SE", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 21)
        t_NFR.Columns.Add("ZN", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 22)
        t_NFR.Columns.Add("PCDD", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 23)

        t_NFR.Columns.Add("BENZO_A", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 24)
        t_NFR.Columns.Add("BENZO_B", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 25)
        t_NFR.Columns.Add("BENZO_K", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 26)
        t_NFR.Columns.Add("BENZO_I", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 27)
        t_NFR.Columns.Add("BENZO_ALL", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 28)

        t_NFR.Columns.Add("HCB", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 29)
        t_NFR.Columns.Add("PCB", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 30)

        t_NFR.Columns.Add("LIQUID", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 32)
        t_NFR.Columns.Add("SOLID", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 33)
        t_NFR.Columns.Add("GASEOUS", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 34)
        t_NFR.Columns.Add("BIOMASS", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 35)
        t_NFR.Columns.Add("OTHER", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 36)

        t_NFR.Columns.Add("OTHER_OTHER", GetType(System.Double)).ExtendedProperties.Add("COL_NUM", 37)

        ' ROW is the primary key, so adding a second row with the same sheet row number throws.
        t_NFR.PrimaryKey = New DataColumn() {t_NFR.Columns("ROW")}
        t_NFR.AcceptChanges()

        Dim row_nfr = t_NFR.NewRow
        ' ROW must be set before the fill calls, because fill_polCols and fill_totCols branch on
        ' it. Sheet rows 27 to 30 filter vehicles by CATEGORY_ID and leave out EMISSION_ID 3 and
        ' 14 to 17.
        row_nfr("ROW") = 27
        Me.fill_polCols(row_nfr, "CATEGORY_ID IN(1)", "AND EMISSION_ID NOT IN(3,14,15,16,17)")
        Me.fill_totCols(row_nfr, "CATEGORY_ID IN(1)")
        t_NFR.Rows.Add(row_nfr)
        ProgVal += 1

        If VARS.backworker.CancellationPending Then Return Nothing

        row_nfr = t_NFR.NewRow
        row_nfr("ROW") = 28
        Me.fill_polCols(row_nfr, "CATEGORY_ID IN(2)", "AND EMISSION_ID NOT IN(3,14,15,16,17)")
        Me.fill_totCols(row_nfr, "CATEGORY_ID IN(2)")
        t_NFR.Rows.Add(row_nfr)
        ProgVal += 1

        If VARS.backworker.CancellationPending Then Return Nothing

        row_nfr = t_NFR.NewRow
        row_nfr("ROW") = 29
        Me.fill_polCols(row_nfr, "CATEGORY_ID IN(3,4)", "AND EMISSION_ID NOT IN(3,14,15,16,17)")
        Me.fill_totCols(row_nfr, "CATEGORY_ID IN(3,4)")
        t_NFR.Rows.Add(row_nfr)
        ProgVal += 1

        If VARS.backworker.CancellationPending Then Return Nothing

        row_nfr = t_NFR.NewRow
        row_nfr("ROW") = 30
        Me.fill_polCols(row_nfr, "CATEGORY_ID IN(5)", "AND EMISSION_ID NOT IN(3,14,15,16,17)")
        Me.fill_totCols(row_nfr, "CATEGORY_ID IN(5)")
        t_NFR.Rows.Add(row_nfr)
        ProgVal += 1

        If VARS.backworker.CancellationPending Then Return Nothing

        ' Sheet rows 31 to 33 have no vehicle filter and take only EMISSION_ID 3, 15 and 16, or 17
        ' respectively.
        row_nfr = t_NFR.NewRow
        row_nfr("ROW") = 31
        Me.fill_polCols(row_nfr, "", "AND EMISSION_ID IN(3)")
        Me.fill_totCols(row_nfr)
        t_NFR.Rows.Add(row_nfr)
        ProgVal += 1

        If VARS.backworker.CancellationPending Then Return Nothing

        row_nfr = t_NFR.NewRow
        row_nfr("ROW") = 32
        Me.fill_polCols(row_nfr, "", "AND EMISSION_ID IN(15,16)")
        Me.fill_totCols(row_nfr)
        t_NFR.Rows.Add(row_nfr)
        ProgVal += 1

        If VARS.backworker.CancellationPending Then Return Nothing

        row_nfr = t_NFR.NewRow
        row_nfr("ROW") = 33
        Me.fill_polCols(row_nfr, "", "AND EMISSION_ID IN(17)")
        Me.fill_totCols(row_nfr)
        t_NFR.Rows.Add(row_nfr)
        ProgVal += 1

        If VARS.backworker.CancellationPending Then Return Nothing

        ' Row 91 gets pollutant columns only. With no fill_totCols call, its fuel columns end up
        ' as 0 or as a sentinel in the pass below.
        If Me.lubricants = True Then
            row_nfr = t_NFR.NewRow
            row_nfr("ROW") = 91
            Me.fill_polCols(row_nfr, "SEGMENT_ID NOT IN(33,35,41)", "AND EMISSION_ID IN(14)")
            t_NFR.Rows.Add(row_nfr)
        End If

        Dim db_row As DataRow

        ' A finishing pass runs per row. First, BENZO_ALL becomes the sum of the non-empty columns
        ' 24 to 27, added to any value already there: 0.2 and 0.3 with the rest empty give 0.5,
        ' and with all four empty it stays empty. Only afterwards are empty cells filled, so
        ' sentinels never enter that sum.
        For Each row_nfr In t_NFR.Rows
            For Each col_nfr As DataColumn In row_nfr.Table.Columns.Cast(Of DataColumn).Where(Function(x) x.ExtendedProperties("COL_NUM") >= 24 AndAlso x.ExtendedProperties("COL_NUM") <= 27)
                If row_nfr(col_nfr) Is DBNull.Value Then Continue For
                If row_nfr("BENZO_ALL") Is DBNull.Value Then
                    row_nfr("BENZO_ALL") = row_nfr(col_nfr)
                Else
                    row_nfr("BENZO_ALL") += row_nfr(col_nfr)
                End If
            Next

            For Each col_nfr As DataColumn In row_nfr.Table.Columns.Cast(Of DataColumn).Where(Function(x) x.ExtendedProperties("COL_NUM") > 0)
                ' tB_NFR_KEYS must have a primary key of sheet row and sheet column, in this
                ' order. A still-empty cell with an entry gets the sentinel for its NFR_KEY text;
                ' one without an entry becomes 0.
                db_row = BASE.tB_NFR_KEYS.Rows.Find(New Object() {row_nfr("ROW"), col_nfr.ExtendedProperties("COL_NUM")})

                If Not db_row Is Nothing Then
                    If row_nfr(col_nfr) Is DBNull.Value Then
                        row_nfr(col_nfr) = hash_keys_vals(db_row("NFR_KEY"))
                    End If
                End If

                If row_nfr(col_nfr) Is DBNull.Value Then
                    row_nfr(col_nfr) = 0
                End If
            Next
        Next
        ProgVal += 1

        If VARS.backworker.CancellationPending Then Return Nothing

        t_NFR.AcceptChanges()
        Return t_NFR
    End Function

    ''' <summary>
    ''' Fills the pollutant columns of one row. The first query sums the four emission parts of
    ''' H_EMISSIONS per POLLUTANT_ID for the export year, with COALESCE counting a missing part as
    ''' 0. It is limited by the vehicles matching veh_filter and by other_filter, an SQL fragment
    ''' that must begin with AND. The second query adds H_NMVOC sums with NMVOC_ID above 50 as
    ''' further pollutant IDs.
    ''' </summary>
    Private Sub fill_polCols(ByRef data_row_nfr As DataRow, ByVal veh_filter As String, ByVal other_filter As String)
        Dim t_EMISSIONS As DataTable
        Dim sql_query As String

        Dim str_veh_filter As String = ""
        If String.IsNullOrEmpty(veh_filter) = False Then
            ' veh_filter is a DataTable.Select expression on tB_VEHICLES, turned into a list of
            ' VEH_ID values; an empty filter leaves all vehicles in.
            str_veh_filter = "AND VEH_ID IN(" & String.Join(",", BASE.tB_VEHICLES.Select(veh_filter).Select(Function(r) r.Field(Of Short)("VEH_ID")).ToArray) & ") "
        End If

        sql_query = "SELECT POLLUTANT_ID, SUM(COALESCE(OP_EMISSIONS,0) + COALESCE(PK_EMISSIONS,0) + COALESCE(R_EMISSIONS,0) + COALESCE(H_EMISSIONS,0)) AS [TL_EMISSIONS] "
        sql_query += "FROM (
   		            SELECT
			            YEAR,
			            EMISSION_ID,			
			            VEH_ID,
   			            POLLUTANT_ID,
			            OP_EMISSIONS,   			
			            PK_EMISSIONS,
			            R_EMISSIONS,
			            H_EMISSIONS
		            FROM H_EMISSIONS
	            ) H_EMISSIONS"
        sql_query += " WHERE YEAR = " & Me.year & " " & str_veh_filter & " " & other_filter & " GROUP BY POLLUTANT_ID"

        t_EMISSIONS = DATA_BASE.get_datatable(sql_query, PROJECT.sqlce_con, "EMISSIONS")
        ' POLLUTANT_ID is the key that Rows.Find uses in populate_row and in the additions below.
        t_EMISSIONS.PrimaryKey = New DataColumn() {t_EMISSIONS.Columns("POLLUTANT_ID")}

        ' IF SHEET "CATEGORY_ID IN (1) AND EMISSION_ID = 14"
        If data_row_nfr("ROW") = 27 Then
            Dim t_nmvoc As DataTable
            Dim row_nmvoc As DataRow
            Dim row_emissions As DataRow

            Dim active_filter As String = "AND EMISSION_ID = 14"
            Dim veh_filter_27 As String = "CATEGORY_ID IN(1) AND SEGMENT_ID = 41 "
            Dim str_veh_filter_27 As String = ""
            ' The segment filter is only applied when the caller passed a vehicle filter.
            If String.IsNullOrEmpty(veh_filter) = False Then
                str_veh_filter_27 = "AND VEH_ID IN(" & String.Join(",", BASE.tB_VEHICLES.Select(veh_filter_27).Select(Function(r) r.Field(Of Short)("VEH_ID")).ToArray) & ") "
            End If

            sql_query = "SELECT POLLUTANT_ID, SUM(COALESCE(OP_EMISSIONS,0) + COALESCE(PK_EMISSIONS,0) + COALESCE(R_EMISSIONS,0) + COALESCE(H_EMISSIONS,0)) AS [TL_EMISSIONS] "
            sql_query += "FROM H_EMISSIONS WHERE YEAR=" & Me.year & " " & str_veh_filter_27 & " " & active_filter & "GROUP BY POLLUTANT_ID"
            t_nmvoc = DATA_BASE.get_datatable(sql_query, PROJECT.sqlce_con, "EMISSIONS")
            t_nmvoc.PrimaryKey = New DataColumn() {t_nmvoc.Columns("POLLUTANT_ID")}

            For Each pollutant_id As Short In [Enum].GetValues(GetType(POLLUTANTS_LC))
                row_nmvoc = t_nmvoc.Rows.Find(New Object() {pollutant_id})
                row_emissions = t_EMISSIONS.Rows.Find(New Object() {pollutant_id})

                If Not row_nmvoc Is Nothing AndAlso Not row_emissions Is Nothing Then
                    row_emissions("TL_EMISSIONS") += row_nmvoc("TL_EMISSIONS")
                End If
            Next
        End If

        ' IF SHEET "CATEGORY_ID IN(5) AND SEGMENT_ID = 33 OR 35 AND EMISSION_ID = 14"
        If data_row_nfr("ROW") = 30 Then
            Dim t_nmvoc As DataTable
            Dim row_nmvoc As DataRow
            Dim row_emissions As DataRow
            Dim str_veh_filter_30 As String = ""
            Dim active_filter As String = "AND EMISSION_ID = 14"
            Dim veh_filter_30 As String = "CATEGORY_ID IN(5) AND (SEGMENT_ID = 33 OR SEGMENT_ID = 35) "

            If String.IsNullOrEmpty(veh_filter) = False Then
                str_veh_filter_30 = "AND VEH_ID IN(" & String.Join(",", BASE.tB_VEHICLES.Select(veh_filter_30).Select(Function(r) r.Field(Of Short)("VEH_ID")).ToArray) & ") "
            End If

            sql_query = "SELECT POLLUTANT_ID, SUM(COALESCE(OP_EMISSIONS,0) + COALESCE(PK_EMISSIONS,0) + COALESCE(R_EMISSIONS,0) + COALESCE(H_EMISSIONS,0)) AS [TL_EMISSIONS] "
            sql_query += "FROM H_EMISSIONS WHERE YEAR=" & Me.year & " " & str_veh_filter_30 & " " & active_filter & "GROUP BY POLLUTANT_ID"
            t_nmvoc = DATA_BASE.get_datatable(sql_query, PROJECT.sqlce_con, "EMISSIONS")
            t_nmvoc.PrimaryKey = New DataColumn() {t_nmvoc.Columns("POLLUTANT_ID")}

            For Each pollutant_id As Short In [Enum].GetValues(GetType(POLLUTANTS_LC))
                row_nmvoc = t_nmvoc.Rows.Find(New Object() {pollutant_id})
                row_emissions = t_EMISSIONS.Rows.Find(New Object() {pollutant_id})

                If Not row_nmvoc Is Nothing AndAlso Not row_emissions Is Nothing Then
                    row_emissions("TL_EMISSIONS") += row_nmvoc("TL_EMISSIONS")
                End If
            Next
        End If

        ' This first fill runs only after the row-specific additions, so they are included.
        ' populate_row adds into existing values, so the H_NMVOC result below is summed into the
        ' same cells.
        Me.populate_row(t_EMISSIONS, data_row_nfr, "TL_EMISSIONS")

        ' NMVOC_ID is renamed POLLUTANT_ID so populate_row can look it up like the first result.
        sql_query = "SELECT NMVOC_ID AS [POLLUTANT_ID], SUM(convert(numeric(18,10),TL_NMVOC)) AS [TL_EMISSIONS] "
        sql_query += "FROM H_NMVOC WHERE NMVOC_ID > 50 AND YEAR=" & Me.year & " " & str_veh_filter & " " & other_filter & "GROUP BY NMVOC_ID"
        t_EMISSIONS = DATA_BASE.get_datatable(sql_query, PROJECT.sqlce_con, "EMISSIONS")
        t_EMISSIONS.PrimaryKey = New DataColumn() {t_EMISSIONS.Columns("POLLUTANT_ID")}

        Me.populate_row(t_EMISSIONS, data_row_nfr, "TL_EMISSIONS")
    End Sub

    ''' <summary>
    ''' Sums TL_EMISSIONS from H_NON_EXHAUST_EMISSIONS per pollutant, with the same vehicle and SQL
    ''' filters as fill_polCols, and adds the sums to the row through populate_row.
    ''' </summary>
    Private Sub fill_nfr_row_non_exhaust_pols_OBS(ByRef data_row_nfr As DataRow, ByVal veh_filter As String, ByVal other_filter As String)
        Dim t_EMISSIONS As DataTable
        Dim sql_query As String

        Dim str_veh_filter As String = ""
        If String.IsNullOrEmpty(veh_filter) = False Then
            str_veh_filter = "AND VEH_ID IN(" & String.Join(",", BASE.tB_VEHICLES.Select(veh_filter).Select(Function(r) r.Field(Of Short)("VEH_ID")).ToArray) & ") "
        End If

        sql_query = "SELECT POLLUTANT_ID, SUM(TL_EMISSIONS) AS [TL_EMISSIONS] "
        sql_query += "FROM H_NON_EXHAUST_EMISSIONS WHERE YEAR=" & Me.year & " " & str_veh_filter & " " & other_filter & "GROUP BY POLLUTANT_ID"
        t_EMISSIONS = DATA_BASE.get_datatable(sql_query, PROJECT.sqlce_con, "EMISSIONS")
        t_EMISSIONS.PrimaryKey = New DataColumn() {t_EMISSIONS.Columns("POLLUTANT_ID")}

        Me.populate_row(t_EMISSIONS, data_row_nfr, "TL_EMISSIONS")
    End Sub

    ''' <summary>
    ''' Fills the fuel columns of one row, choosing the query by the sheet row in ROW. Sheet rows 32
    ''' and 33 get a mileage total, and sheet row 31 gets EMISSION_ID 3 split by FOSSILBIO_ID. Every
    ''' other row gets energy sums for EMISSION_ID other than 3. Each query yields constant
    ''' POLLUTANT_ID values that tB_NFR_COLS maps to sheet columns; ID 0 reaches a column only if
    ''' tB_NFR_COLS lists it.
    ''' </summary>
    Private Sub fill_totCols(ByRef data_row_nfr As DataRow, Optional ByVal veh_filter As String = "")
        Dim column_total As String = "TL_EMISSIONS"
        Dim sql_query As String, str_veh_filter As String
        Dim t_EMISSIONS As DataTable
        Dim bifunc As BifuelFuncs = New BifuelFuncs()
        Dim y As Integer = Convert.ToInt32(data_row_nfr("ROW"))

        str_veh_filter = ""
        If String.IsNullOrEmpty(veh_filter) = False Then
            ' Unlike in fill_polCols, VEH_ID is qualified with T1, because the mileage query joins
            ' several tables on that column.
            str_veh_filter = "AND T1.VEH_ID IN(" & String.Join(",", BASE.tB_VEHICLES.Select(veh_filter).Select(Function(r) r.Field(Of Short)("VEH_ID")).ToArray) & ") "
        End If

        If y = 32 Or y = 33 Then
            ' Population times mileage divided by 1,000,000, all reported under ID 1037: 2,000
            ' vehicles at 15,000 give 30. Mileage comes from H_FUEL_BALANCE when E_INPUT_YEARS has
            ' FUEL_BALANCE = 1 for the year, and from E_INPUT_VEHICLES otherwise. Only vehicles in
            ' the BifuelFuncs lists for NO and PRIMARY are counted.
            sql_query = "SELECT 1037 AS POLLUTANT_ID, SUM(T1.POPULATION * (CASE WHEN T3.FUEL_BALANCE = 1 THEN T2.MILEAGE_FB ELSE T1.MILEAGE END) / 1000000) AS " & column_total & " "
            sql_query += "FROM E_INPUT_VEHICLES T1 "
            sql_query += "LEFT JOIN H_FUEL_BALANCE T2 ON T2.YEAR = T1.YEAR AND T2.VEH_ID = T1.VEH_ID "
            sql_query += "LEFT JOIN E_INPUT_YEARS T3 ON T3.YEAR = T1.YEAR "
            sql_query += "WHERE T1.YEAR = " + CStr(Me.year) + " " + str_veh_filter + " "
            sql_query += "AND (T1.VEH_ID IN(" & bifunc.get_ids_string(BIFUEL_TYPE.NO) & ") OR T1.VEH_ID IN(" & bifunc.get_ids_string(BIFUEL_TYPE.PRIMARY) & ")) "

            t_EMISSIONS = DATA_BASE.get_datatable(sql_query, PROJECT.sqlce_con, "EMISSIONS")
            ' group_by merges rows with the same POLLUTANT_ID, so setting that column as primary
            ' key cannot fail on duplicates.
            t_EMISSIONS = DATA_TABLES.group_by(t_EMISSIONS, {"POLLUTANT_ID"}, {column_total}, AGGREGATES.SUM)
            t_EMISSIONS.PrimaryKey = New DataColumn() {t_EMISSIONS.Columns("POLLUTANT_ID")}

            Me.populate_row(t_EMISSIONS, data_row_nfr, column_total)
        ElseIf Not y = 31 Then
            ' Rows are grouped by fuel, but several fuels share one output ID: fuels 2, 3 and 4
            ' all become 1032. The group_by below merges them, so sums of 4.0 and 1.5 give one
            ' 1032 row of 5.5. Fuels outside the CASE become ID 0.
            sql_query = "SELECT CASE FUEL_FOSSILBIO_ID  
                 WHEN " & CStr(2) & "     THEN " & CStr(1032) & " 
                 WHEN " & CStr(3) & "     THEN " & CStr(1032) & " 
                 WHEN " & CStr(4) & "        THEN " & CStr(1032) & "
                 
                 WHEN " & CStr(6) & "        THEN " & CStr(1034) & " 

                 WHEN " & CStr(12) & " THEN " & CStr(1035) & "
                 WHEN " & CStr(11) & "  THEN " & CStr(1035) & " 
                 WHEN " & CStr(13) & "       THEN " & CStr(1035) & " 
                 WHEN " & CStr(14) & "       THEN " & CStr(1035) & " 

                 WHEN " & CStr(10) & "   THEN " & CStr(1036) & " 
                 ELSE 0 END AS POLLUTANT_ID, SUM(convert(numeric(18,10), COALESCE([OP_EMISSIONS], 0) + COALESCE([PK_EMISSIONS], 0) + COALESCE([R_EMISSIONS], 0) + COALESCE([H_EMISSIONS], 0))) AS [" & column_total & "] "
            sql_query += "FROM H_ENERGY_BREAKDOWN T1 "
            sql_query += "WHERE POLLUTANT_ID = 5 AND YEAR = " & Me.year & " " + str_veh_filter + " AND EMISSION_ID <> 3 "
            sql_query += "GROUP BY FUEL_FOSSILBIO_ID"

            t_EMISSIONS = DATA_BASE.get_datatable(sql_query, PROJECT.sqlce_con, "EMISSIONS")
            t_EMISSIONS = DATA_TABLES.group_by(t_EMISSIONS, {"POLLUTANT_ID"}, {column_total}, AGGREGATES.SUM)
            t_EMISSIONS.PrimaryKey = New DataColumn() {t_EMISSIONS.Columns("POLLUTANT_ID")}

            Me.populate_row(t_EMISSIONS, data_row_nfr, column_total)
        ElseIf y = 31 Then
            ' Sheet row 31 runs two queries over EMISSION_ID 3: FOSSILBIO_ID 1 with fuels 2 to 4,
            ' then FOSSILBIO_ID 2 with fuels 11 to 14. populate_row adds both results into the
            ' row.
            sql_query = "SELECT CASE FUEL_FOSSILBIO_ID  
                 WHEN " & CStr(2) & "     THEN " & CStr(1032) & " 
                 WHEN " & CStr(3) & "     THEN " & CStr(1032) & " 
                 WHEN " & CStr(4) & "        THEN " & CStr(1032) & "
                 
                 ELSE 0 END AS POLLUTANT_ID, SUM(convert(numeric(18,10), COALESCE([OP_EMISSIONS], 0) + COALESCE([PK_EMISSIONS], 0) + COALESCE([R_EMISSIONS], 0) + COALESCE([H_EMISSIONS], 0))) AS [" & column_total & "] "
            sql_query += "FROM H_ENERGY_BREAKDOWN T1 "
            sql_query += "WHERE POLLUTANT_ID = 5 AND YEAR = " & Me.year & " " + str_veh_filter + " AND EMISSION_ID = 3 AND FOSSILBIO_ID = 1 "
            sql_query += "GROUP BY FUEL_FOSSILBIO_ID"

            t_EMISSIONS = DATA_BASE.get_datatable(sql_query, PROJECT.sqlce_con, "EMISSIONS")
            t_EMISSIONS = DATA_TABLES.group_by(t_EMISSIONS, {"POLLUTANT_ID"}, {column_total}, AGGREGATES.SUM)
            t_EMISSIONS.PrimaryKey = New DataColumn() {t_EMISSIONS.Columns("POLLUTANT_ID")}

            Me.populate_row(t_EMISSIONS, data_row_nfr, column_total)

            sql_query = "SELECT CASE FUEL_FOSSILBIO_ID  
                WHEN " & CStr(12) & " THEN " & CStr(1035) & "
                WHEN " & CStr(11) & "  THEN " & CStr(1035) & "  
                WHEN " & CStr(13) & "       THEN " & CStr(1035) & " 
                WHEN " & CStr(14) & "       THEN " & CStr(1035) & " 
                 
                ELSE 0 END AS POLLUTANT_ID, SUM(convert(numeric(18,10), COALESCE([OP_EMISSIONS], 0) + COALESCE([PK_EMISSIONS], 0) + COALESCE([R_EMISSIONS], 0) + COALESCE([H_EMISSIONS], 0))) AS [" & column_total & "] "
            sql_query += "FROM H_ENERGY_BREAKDOWN T1 "
            sql_query += "WHERE POLLUTANT_ID = 5 AND YEAR = " & Me.year & " " + str_veh_filter + " AND EMISSION_ID = 3 AND FOSSILBIO_ID = 2 "
            sql_query += "GROUP BY FUEL_FOSSILBIO_ID"

            t_EMISSIONS = DATA_BASE.get_datatable(sql_query, PROJECT.sqlce_con, "EMISSIONS")
            t_EMISSIONS = DATA_TABLES.group_by(t_EMISSIONS, {"POLLUTANT_ID"}, {column_total}, AGGREGATES.SUM)
            t_EMISSIONS.PrimaryKey = New DataColumn() {t_EMISSIONS.Columns("POLLUTANT_ID")}

            Me.populate_row(t_EMISSIONS, data_row_nfr, column_total)
        End If
    End Sub

    ''' <summary>
    ''' For each sheet column of the row, every tB_NFR_COLS entry with that COL_NUM names a
    ''' POLLUTANT_ID and a MULTIPLIER. The matching value times the multiplier is added to the cell:
    ''' pollutants with multipliers 1 and 0.5 and sums 10 and 4 give 12. A cell stays empty when no
    ''' entry finds a value. t_EMISSIONS must be keyed on POLLUTANT_ID.
    ''' </summary>
    Private Sub populate_row(ByRef t_EMISSIONS As DataTable, ByRef data_row_nfr As DataRow, ByVal column As String)
        Dim row_emissions As DataRow

        For Each col_nfr As DataColumn In data_row_nfr.Table.Columns.Cast(Of DataColumn).Where(Function(x) x.ExtendedProperties("COL_NUM") > 0)
            For Each row_nfr In BASE.tB_NFR_COLS.Select("COL_NUM = " & col_nfr.ExtendedProperties("COL_NUM"))
                row_emissions = t_EMISSIONS.Rows.Find(New Object() {row_nfr("POLLUTANT_ID")})
                If row_emissions Is Nothing Then Continue For

                If row_emissions(column) Is DBNull.Value Then Continue For

                If data_row_nfr(col_nfr) Is DBNull.Value Then
                    data_row_nfr(col_nfr) = row_emissions(column) * row_nfr("MULTIPLIER")
                Else
                    data_row_nfr(col_nfr) += row_emissions(column) * row_nfr("MULTIPLIER")
                End If
            Next
        Next
    End Sub
End Class
