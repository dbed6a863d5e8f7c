' Writes emission totals into an Excel CRF workbook on a background worker. BackworkerDoWork
' copies the workbook at filePath to a temporary file and reads per-year emissions from the
' project database. It regroups them by vehicle category, clears the target year columns, then
' writes each curve's value into its sheet and row under the matching year header. The copy
' replaces the file at file_path only after a successful save, and BackworkerFinished reports any
' error.
Imports System.ComponentModel
Imports System.IO
Imports OfficeOpenXml
Public Class worker_export_CRF
    Inherits worker_table_export
    Private exportYears As Short()
    Private crfIds As Short()
    Private filePath As String
    ''' <summary>
    ''' When True, every cell from row 5 and column 3 onward on each visible sheet is cleared;
    ''' otherwise only the columns of the exported years are cleared.
    ''' </summary>
    Private clearAll As Boolean



    Public Sub New(exportYears As Short(), crfIds As Short(), filePath As String, clearAll As Boolean)
        MyBase.New("Exporting", True, PROGRES_TYPE.EXPORT_CRF, "")
        Me.exportYears = exportYears
        Me.crfIds = crfIds
        Me.filePath = filePath
        Me.clearAll = clearAll
    End Sub


    Protected Overrides Sub BackworkerDoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim file_ As FileInfo = Nothing


        Dim file_excel As ExcelPackage = Nothing
        Dim excel_book As ExcelWorkbook = Nothing

        Dim filename_copy As String

        ' Rejects an empty path, or a file name that is only the extension, such as ".xlsx" when
        ' ext is "xlsx".
        If file_path = "" Or Path.GetFileName(file_path).ToLower = "." + ext Then
            Throw New worker_warning_error("Please select a proper filename.")
        End If

        ' A destination held open by another process would make the final delete and move fail, so
        ' it is refused up front.
        If My.Computer.FileSystem.FileExists(file_path) Then
            If FILE_FOLD.file_is_inuse(file_path) = True Then
                Throw New worker_warning_error("File Is already used by another process.")
            End If
        End If


        If Not PROJECT.active_year Is Nothing Then
            Call SaveCurrentYear(e, True)
        Else

            ' With no active year nothing is saved, so progress advances by three steps per year
            ' table in place of that save.
            ProgVal += 3 * PROJECT.table_count_with_year 'reading data

        End If

        ' Edits go to a copy under a random name, and file_path is replaced only after the save
        ' succeeds. The random name is deleted first because File.Copy will not overwrite an
        ' existing file.
        filename_copy = FILE_FOLD.get_rand_filename(Path.GetExtension(file_path))

        File.Delete(filename_copy)
        File.Copy(filePath, filename_copy)
        ProgVal += 1
        'INITIALIZING EXPORTING

        file_ = New FileInfo(filename_copy)
        file_excel = New ExcelPackage(file_)
        ' Any failure from here disposes the package and removes the temporary copy before
        ' rethrowing, so the destination is left as it was.
        Try
        excel_book = file_excel.Workbook()

        ProgVal += 1

        'reading the table to export from


        Dim tableForExport As DataTable = DATA_BASE.get_datatable(
            "
            SELECT 
                YEAR,
                VEH_ID,
                FOSSILBIO_ID,
                FUEL_FOSSILBIO_ID,
                POLLUTANT_ID,
                0 AS CATEGORY_ID, 
                SUM(COALESCE([OP_EMISSIONS], 0) + COALESCE([PK_EMISSIONS], 0) + COALESCE([R_EMISSIONS], 0) + COALESCE([H_EMISSIONS], 0)) AS EMISSIONS
            FROM H_ENERGY_BREAKDOWN
            WHERE YEAR IN(" & String.Join(",", exportYears) & ")
            GROUP BY 
                YEAR,
                VEH_ID,
                FOSSILBIO_ID,
                FUEL_FOSSILBIO_ID,
                POLLUTANT_ID
        ", PROJECT.sqlce_con, "H_ENERGY_BREAKDOWN", Nothing, True)
        'Set table primary key
        tableForExport.PrimaryKey = (New String() {"YEAR", "VEH_ID", "FOSSILBIO_ID", "FUEL_FOSSILBIO_ID", "POLLUTANT_ID"}).Select(Function(c) tableForExport.Columns(c)).ToArray
        ' Each row now holds one year, vehicle, fossil/bio, fuel and pollutant combination with
        ' its four emission columns summed, nulls counted as 0, and CATEGORY_ID still the
        ' placeholder 0.
        ProgVal += 1
        'edit to fill the proper category_ID, not 0 (added temporarily)
        Dim vehicle As vehicle
        ' Replaces the placeholder with each vehicle's category so that rows can be summed by
        ' category instead of by vehicle; the same vehicle variable is reused for every row.
        tableForExport.Rows.Cast(Of DataRow).ToList.ForEach(
            Sub(r)
                vehicle = New vehicle(r("VEH_ID"))
                r("CATEGORY_ID") = CShort(vehicle.category_id)
            End Sub
        )

        'sum data
        tableForExport = DATA_TABLES.group_by(
            tableForExport,
            {"YEAR", "CATEGORY_ID", "FOSSILBIO_ID", "FUEL_FOSSILBIO_ID", "POLLUTANT_ID"},
            {"EMISSIONS"},
            AGGREGATES.SUM
            )
        'set primary keys
        tableForExport.PrimaryKey = (New String() {"YEAR", "CATEGORY_ID", "FOSSILBIO_ID", "FUEL_FOSSILBIO_ID", "POLLUTANT_ID"}).Select(Function(c) tableForExport.Columns(c)).ToArray

        ' Rows.Find below must pass its key values in this column order.
        ProgVal += 1
        'clear everything if need to
        Dim excelSheet As ExcelWorksheet
        Dim excelCol As Integer

        ' Only visible sheets are cleared. Rows 1 to 4 and columns 1 and 2 are kept, since row 4
        ' holds the year headers that the column lookups read.
        For Each excelSheet In excel_book.Worksheets.Where(Function(x) x.Hidden = False)

            If Not clearAll Then
                For Each exportYear As Short In exportYears
                    excelCol = GetYearCol(excelSheet, exportYear)
                    If excelCol > -1 Then
                        excelSheet.Cells(5, excelCol, excelSheet.Dimension.End.Row, excelCol).Value = DBNull.Value ' clear years for data
                    End If
                Next
            Else

                'clear all
                For Each cell In excelSheet.Cells(5, 3, excelSheet.Dimension.End.Row, excelSheet.Dimension.End.Column)
                    cell.Value = DBNull.Value
                Next
                excelSheet.Cells(5, 3, excelSheet.Dimension.End.Row, excelSheet.Dimension.End.Column - 1).Value = DBNull.Value ' clear years for data

            End If

        Next

        ProgVal += 1

        'for each required CRF
        For Each crfId As Short In crfIds

            'for each curve
            For Each curveData As DataRow In BASE.tB_CRF_EXPORT.Select("CRF_ID = " + crfId.ToString)

                'find worksheet
                excelSheet = excel_book.Worksheets.FirstOrDefault(Function(s) s.Name.Equals(curveData("SHEET_NAME").ToString))

                ' Curves whose sheet name does not match a worksheet exactly, case included, are
                ' skipped.
                If excelSheet Is Nothing Then
                    Continue For
                End If

                For Each exportYear As Short In exportYears
                    excelCol = GetColFromYear(excelSheet, exportYear)
                    If excelCol < 0 Then
                        Continue For
                    End If

                    ' The target cell is the curve's CELL_ROW in the column whose row-4 header
                    ' equals the year.
                    Dim cell_ As ExcelRange = excelSheet.Cells(CInt(curveData("CELL_ROW")), excelCol)

                    'IS SPECIAL CELL?
                    If crfId = 5 Then
                        'NCV has no data, only value set manually
                        cell_.Value = "NCV"
                        Continue For
                    ElseIf crfId = 6 Then
                        'T2 definition has fixed values
                        cell_.Value = "T2"
                        Continue For
                    ElseIf crfId = 7 Or crfId = 8 Then
                        'T2 and T3
                        cell_.Value = IIf(PROJECT.properties.TIER_TYPE = TIER_TYPE.TIER_2, "T2", "T3")
                        Continue For
                    End If

                    ' CRF ids 5 to 8 only receive the text markers above and never reach this
                    ' lookup. A year and curve with no emissions row leave the cell as it was
                    ' after clearing.
                    Dim EL As DataRow = tableForExport.Rows.Find({exportYear, curveData("CATEGORY_ID"), curveData("FOSSILBIO_ID"), curveData("FUEL_FOSSILBIO_ID"), curveData("POLLUTANT_ID")})

                    If EL Is Nothing Then
                        Continue For
                    End If

                    ' A cell that is empty, blank or non-numeric, a numeric string included,
                    ' restarts at 0; a numeric value is kept, so curves that share one cell in a
                    ' year add up.
                    If cell_.Value Is Nothing OrElse Not IsNumber(cell_.Value) OrElse String.IsNullOrEmpty(Trim(cell_.Value.ToString)) Then
                        cell_.Value = 0
                    End If

                    ' CRF id 1 takes emissions unchanged, while every other id is divided by 1000,
                    ' so 2500 adds 2.5.
                    cell_.Value += EL("EMISSIONS") / IIf(crfId = 1, 1, 1000)
                Next
            Next
        Next

        ProgVal += 1

        file_excel.Save()
        Catch
            file_excel.Dispose()
            File.Delete(filename_copy)
            Throw
        End Try
        file_excel.Dispose()
        file_excel = Nothing


        ProgVal += 1

        ' File.Move will not overwrite an existing file, so the destination is deleted first.
        If File.Exists(file_path) Then
            File.Delete(file_path)
        End If


        File.Move(filename_copy, file_path)

        ProgVal += 1

        e.Result = True

    End Sub

    Protected Overrides Sub BackworkerFinished(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Failures are logged and shown to the user; a cancelled run does nothing.
        If e.Error IsNot Nothing Then
            Call ERROR_LOGGER.LOG(e.Error, "Export CRF file")
            Call ErrorMessage("Error while exporting CRF file.", e.Error)

        ElseIf e.Cancelled Then

        End If
    End Sub

    ''' <summary>
    ''' Scans row 4 from column 3 to the last used column and returns the first column whose value
    ''' parses as a Short equal to year, or -1 when none does.
    ''' </summary>
    Private Function GetYearCol(ByVal excelSheet As ExcelWorksheet, ByVal year As Short) As Integer

        Dim cellYear As ExcelRange
        Dim tryYear As Short
        Dim colIndex As Integer = -1

        For colIndex = 3 To excelSheet.Dimension.End.Column

            cellYear = excelSheet.Cells(4, colIndex)

            If Not cellYear Is Nothing AndAlso Short.TryParse(cellYear.Value, tryYear) AndAlso year = tryYear Then
                Return colIndex
            End If


        Next

        Return -1

    End Function
    ''' <summary>
    ''' Same search as GetYearCol. Headers that do not parse are skipped.
    ''' </summary>
    Private Function GetColFromYear(ByVal excelSheet As ExcelWorksheet, ByVal year As Short) As Integer

        Dim cellYear As ExcelRange

        For colIndex = 3 To excelSheet.Dimension.End.Column

            cellYear = excelSheet.Cells(4, colIndex)

            Dim tryYear As Short
            If Not cellYear Is Nothing AndAlso Short.TryParse(cellYear.Value, tryYear) AndAlso year = tryYear Then
                Return colIndex
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' True for boxed numeric primitives such as Integer, Short or Double, and for Decimal;
    ''' Nothing, strings, Boolean, Char, IntPtr, UIntPtr and all other types give False.
    ''' </summary>
    Function IsNumber(ByVal obj As Object) As Boolean
        If Object.Equals(obj, Nothing) Then
            Return False
        End If

        Dim objType As Type = obj.[GetType]()

        objType = If(Nullable.GetUnderlyingType(objType), objType)

        If objType.IsPrimitive Then

            Return objType IsNot GetType(Boolean) AndAlso
               objType IsNot GetType([Char]) AndAlso
               objType IsNot GetType(IntPtr) AndAlso
               objType IsNot GetType(UIntPtr)
        End If

        Return objType Is GetType([Decimal])

    End Function


End Class
