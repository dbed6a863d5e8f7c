' Rebuilds the application's SQL Server Compact database from one Excel workbook per table and
' copies the result over the application's database file. Clicking import starts a
' BackgroundWorker. The worker empties and compacts the database and loads the vehicle tables
' first, because the filtering and cloning of the other tables look vehicles up in the in-memory
' vehicle table. It then loads every other table, adds dual-fuel vehicle copies, splits
' hot-emission parameters by technology, compacts again and copies the file. Progress and the
' final result go back to the form through the worker's events.
Imports System.ComponentModel
Imports System.IO
Imports COPERT.HOT.POLLUTANTS
Imports DevExpress.Data.ExpressionEditor
Imports DevExpress.DataProcessing
Imports OfficeOpenXml
Imports Ionic.Zip
Imports OfficeOpenXml.ExcelWorksheet
Imports OfficeOpenXml.ExcelRangeBase
Imports System.Data
Imports System.Data.SqlServerCe

Class FrmImport

    ''' <summary>
    ''' Snapshot of INFORMATION_SCHEMA.TABLES taken when the form loads; it decides which tables are
    ''' imported and the size of the progress bar.
    ''' </summary>
    Private _datatableTableSchema As DataTable
    ''' <summary>
    ''' Snapshot of INFORMATION_SCHEMA.COLUMNS, used to test whether a table has a VEH_ID column.
    ''' </summary>
    Private datatableColumnSchema As DataTable

    Const ImportPath As String = "F:\COPERT\COPERT_5\IMPORT\"

    Private Sub frm_import_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Both schema snapshots are read once here, so tables added to the database later are not
        ' imported until the form is opened again.
        _datatableTableSchema = DATA_BASE.get_datatable("SELECT * FROM INFORMATION_SCHEMA.TABLES", BASE.sqlce_con, "", Nothing, False)
        datatableColumnSchema = DATA_BASE.get_datatable("SELECT * FROM INFORMATION_SCHEMA.COLUMNS", BASE.sqlce_con, "", Nothing, False)

    End Sub


    Private Sub btn_import_Click(sender As Object, e As EventArgs) Handles btn_import.Click

        DATA_BASE.open_connection(BASE.sqlce_con, VARS.WOKING_PATH & "\copapp.saf", "<DB_PASSWORD>")

        ' Each table reports two progress steps in import_xlsx, so the maximum is twice the table
        ' count plus one; for example, 40 tables give 81.
        PROGRESS.Max = CInt(_datatableTableSchema.Select("", "TABLE_NAME DESC").Length * 2 + 1)

        VARS.backworker = New BackgroundWorker
        VARS.backworker.WorkerSupportsCancellation = True
        VARS.backworker.WorkerReportsProgress = True

        AddHandler VARS.backworker.DoWork, AddressOf backworker_DoWork
        AddHandler VARS.backworker.ProgressChanged, AddressOf backworker_ProgressChanged
        AddHandler VARS.backworker.RunWorkerCompleted, AddressOf backworker_Completed

        VARS.backworker.RunWorkerAsync()

    End Sub

    Private Sub backworker_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim tableName As String

        Try
            ' Returning False makes the whole import stop with an error, which the completed
            ' handler then shows to the user.
            If Not DATA_BASE.compact(BASE.sqlce_con, EMPTY_DB.YES) Then
                Throw New Exception("Error compacting database")
            End If

            ' used in previous version
            DATA_BASE.exec_sql("DROP TABLE [H_FUEL_BALANCE]", BASE.sqlce_con)

            ' These two tables are loaded first because the row filter and the cloning in
            ' import_xlsx for later tables look up VEH_ID in the vehicle table.
            For Each dr As DataRow In _datatableTableSchema.Select("TABLE_NAME IN('B_VEHICLES', 'C_INPUT_VEHICLES_TECHS')", "TABLE_NAME ASC")

                tableName = dr("TABLE_NAME").ToString
                import_xlsx(tableName, ImportPath & tableName & ".xlsx", BASE.sqlce_con)

            Next

            ' H_FUEL_BALANCE is left out here because it was dropped above.
            For Each dr As DataRow In _datatableTableSchema.Select("TABLE_NAME NOT IN('B_VEHICLES', 'C_INPUT_VEHICLES_TECHS', 'H_FUEL_BALANCE')", "TABLE_NAME ASC")

                tableName = dr("TABLE_NAME").ToString
                import_xlsx(tableName, ImportPath & tableName & ".xlsx", BASE.sqlce_con)

            Next

            ' addBifuels runs only after all tables are loaded, so cloneNewVehs saw the 2_VEH_ID
            ' links as they were in the spreadsheets and not the rewritten ones.
            addBifuels()

            splitTechs()

            If Not DATA_BASE.compact(BASE.sqlce_con, EMPTY_DB.NO) Then
                Throw New Exception("Error compacting database")
            End If

            DATA_BASE.close_connection(BASE.sqlce_con)
            ' The working database is copied over the application's database only after the
            ' connection is closed, and it overwrites the existing file.
            My.Computer.FileSystem.CopyFile(VARS.WOKING_PATH & "\copapp.saf", VARS.dbAppPath, True)
            ' The result is True on success or the caught exception; backworker_Completed tells
            ' the two apart by type.
            e.Result = True

        Catch ex As Exception
            e.Result = ex
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the contents of the in-memory table with the rows of the sheet named exactly like
    ''' the table. It clones rows for linked vehicles and then bulk-saves the table, except for the
    ''' vehicle table. The workbook is opened from a temporary copy, and that copy is deleted in the
    ''' Finally block.
    ''' </summary>
    Private Sub import_xlsx(tableName As String, filePath As String, ByRef sqlConn As SqlCeConnection)

        Dim oldProgress As Long = PROGRESS.Value

        Dim existsFile As New FileInfo(filePath)
        If Not existsFile.Exists Then
            Throw New Exception("Missing file : " & vbNewLine & filePath)
        End If
        filePath = FILE_FOLD.get_rand_filename("xlsx")
        existsFile.CopyTo(filePath)
        existsFile = New FileInfo(filePath)
        Dim excelPackage As ExcelPackage = New ExcelPackage(existsFile)
        Try

        Dim excelWorkbook As ExcelWorkbook = excelPackage.Workbook
        ' The sheet name must match the table name exactly, case included.
        Dim workSheet As ExcelWorksheet = excelWorkbook.Worksheets.FirstOrDefault(Function(x) x.Name.Equals(tableName))
        If workSheet Is Nothing Then
            Throw New Exception("Missing sheet : " & tableName & ", from file : " & filePath)
        End If

        Dim dataTable As DataTable = DATA_TABLES.table_by_name(tableName)
        ' AcceptChanges after Clear leaves the table empty with no pending deletions, so the rows
        ' added below are the only changes.
        dataTable.Clear()
        dataTable.AcceptChanges()

        oldProgress += 1
        VARS.backworker.ReportProgress(oldProgress, tableName)

        ' ------------------------------------------------------------------

        Dim hasVehId As Boolean = (datatableColumnSchema.Compute("COUNT([COLUMN_NAME])", "TABLE_NAME = '" & dataTable.TableName & "' AND COLUMN_NAME = 'VEH_ID'") > 0)

        Dim dr As DataRow
        Dim rangeCell As ExcelRange
        Dim drIndex As Long
        ' Row 1 is treated as the header; data starts at row 2.
        For drIndex = 2 To workSheet.Dimension.End.Row
            dr = dataTable.NewRow

            rangeCell = workSheet.Cells(drIndex, 1)
            If rangeCell Is Nothing Then Continue For
            ' A row whose first cell shows empty text is skipped as blank.
            If rangeCell.Text = "" Then Continue For

            Dim dc As DataColumn
            For Each dc In dataTable.Columns

                ' Columns are matched by position, not by header: DataColumn ordinal 0 reads sheet
                ' column 1, ordinal 1 reads column 2, and so on.
                rangeCell = workSheet.Cells(drIndex, dc.Ordinal + 1)

                If rangeCell.Value Is Nothing Then
                    dr(dc) = DBNull.Value
                Else

                    Dim rVal As String = rangeCell.Value.ToString

                    If rVal = "" Then
                        dr(dc) = DBNull.Value
                    ElseIf Type.GetTypeCode(dc.DataType) = TypeCode.Boolean Then
                        ' Booleans accept 1/0 or TRUE/FALSE in any case, with spaces trimmed; any
                        ' other text becomes null and does not raise an error.
                        If rVal.Trim.ToUpper.Equals("1") OrElse rVal.Trim.ToUpper().Equals("TRUE") Then
                            dr(dc) = True
                        ElseIf rVal.Trim.ToUpper.Equals("0") OrElse rVal.Trim.ToUpper().Equals("FALSE") Then
                            dr(dc) = False
                        Else
                            dr(dc) = DBNull.Value
                        End If
                    ElseIf DATA_TABLES.is_numeric(dc) Then
                        Dim dblVal As Double
                        ' Parsing uses the current culture; text that does not parse becomes null
                        ' rather than stopping the import.
                        If Double.TryParse(rVal, dblVal) Then
                            dr(dc) = dblVal
                        Else
                            dr(dc) = DBNull.Value
                        End If
                    Else
                        dr(dc) = rVal
                    End If
                End If
            Next

            ' AndAlso binds tighter than OrElse. A row is kept if the table is the vehicle table,
            ' or it has no VEH_ID column, or its VEH_ID or VEH_ID minus 20000 exists in the
            ' vehicle table. For example, a row with VEH_ID 20120 is kept when vehicle 120 exists.
            If Not (Not tableName.Equals(BASE.tB_VEHICLES.TableName) AndAlso hasVehId) OrElse hasVehId AndAlso (BASE.tB_VEHICLES.Rows.Find(dr("VEH_ID")) IsNot Nothing OrElse BASE.tB_VEHICLES.Rows.Find(dr("VEH_ID") - 20000) IsNot Nothing) Then
                dataTable.Rows.Add(dr)
            End If
        Next

        oldProgress += 1
        VARS.backworker.ReportProgress(oldProgress, tableName)

        cloneNewVehs(dataTable)
        dataTable.AcceptChanges()

        ' The vehicle table is only held in memory here; addBifuels saves it once the dual-fuel
        ' rows exist.
        If Not tableName.Equals(BASE.tB_VEHICLES.TableName) Then
            DATA_BASE.bulk_save_table(sqlConn, dataTable, "")
        End If

        Finally
        excelPackage.Dispose()
        existsFile = Nothing
        FILE_FOLD.file_delete(filePath)
        End Try


        GC.Collect()
        GC.WaitForFullGCComplete()
    End Sub

    ''' <summary>
    ''' Copies rows to vehicles that borrow their data from another vehicle. The first pass handles
    ''' 1_VEH_ID links. The second handles 2_VEH_ID links, stored under VEH_ID plus 20000. Rows the
    ''' target already has, matched by primary key, are never overwritten.
    ''' </summary>
    Private Sub cloneNewVehs(ByRef dataTable As DataTable)

        If dataTable.TableName.Equals(BASE.tB_VEHICLES.TableName) OrElse dataTable.ExtendedProperties.ContainsKey("DYNAMIC") Then Exit Sub
        If datatableColumnSchema.Compute("COUNT([COLUMN_NAME])", "TABLE_NAME = '" & dataTable.TableName & "' AND COLUMN_NAME = 'VEH_ID'") = 0 Then Exit Sub

        ' Maps each VEH_ID to whether it is finished; a vehicle without 1_VEH_ID counts as
        ' finished from the start.
        Dim dictVehs As New Dictionary(Of Short, Boolean)

        BASE.tB_VEHICLES.Rows.Cast(Of DataRow).ForEach(Sub(r) dictVehs.Add(CShort(r("VEH_ID")), (r("1_VEH_ID") Is DBNull.Value)))

        Dim r1VehSourceRow As DataRow
        Dim newParamRow As DataRow
        Dim existRow As DataRow

        ' The loop repeats so that chains resolve in any order. If vehicle 7 copies from 5 and 5
        ' copies from 3, then 5 is filled in one pass and 7 in the next pass.
        While dictVehs.ContainsValue(False)
            For Each dataRowVeh1 As DataRow In BASE.tB_VEHICLES.Select("NOT [1_VEH_ID] IS NULL")

                Dim vehIdParent As Short = CShort(dataRowVeh1("VEH_ID"))
                Dim vehIdChild As Short = CShort(dataRowVeh1("1_VEH_ID"))

                If dictVehs(vehIdParent) Then Continue For
                ' A vehicle waits until its source is finished, so it never copies a partial set
                ' of rows.
                If Not dictVehs(vehIdChild) Then Continue For

                Dim dictPollutants As Dictionary(Of Short, Boolean)
                dictPollutants = Nothing

                ' For hot parameters, pollutants the target vehicle already has are not copied.
                ' For example, if vehicle 5 has CO and source 3 has FC and CO, only FC is copied.
                If dataTable.TableName.Equals(BASE.tC_PARAMS_HOT.TableName) Then
                    dictPollutants = New Dictionary(Of Short, Boolean)
                    Dim cPollutants As POLLUTANTS_HOT = POLLUTANTS_HOT.FC
                    For Each cPollutants In [Enum].GetValues(GetType(POLLUTANTS_HOT)).Cast(Of POLLUTANTS_HOT).OrderBy(Function(v) IIf(v = POLLUTANTS_HOT.FC, 0, 1))
                        dictPollutants.Add(cPollutants, dataTable.Compute("COUNT(VEH_ID)", "VEH_ID = " & vehIdParent & " AND POLLUTANT_ID = " & cPollutants) > 0)
                    Next
                End If

                For Each r1VehSourceRow In dataTable.Select("VEH_ID = " & vehIdChild)

                    If dictPollutants IsNot Nothing AndAlso dictPollutants(CShort(r1VehSourceRow("POLLUTANT_ID"))) Then Continue For

                    newParamRow = dataTable.NewRow
                    newParamRow.ItemArray = r1VehSourceRow.ItemArray
                    newParamRow("VEH_ID") = vehIdParent

                    Dim existKeys() As Object = dataTable.PrimaryKey.Select(Function(c) newParamRow(c.ColumnName)).ToArray
                    If existKeys.Length > 0 Then
                        existRow = dataTable.Rows.Find(existKeys)
                    Else
                        existRow = Nothing
                    End If
                    If existRow IsNot Nothing Then Continue For

                    dataTable.Rows.Add(newParamRow)

                Next

                dictVehs(vehIdParent) = True
            Next
        End While

        ' Each vehicle with a second-fuel link gets an entry at VEH_ID plus 20000, stored as
        ' Short, so VEH_ID must stay at or below 12767.
        BASE.tB_VEHICLES.Select("NOT [2_VEH_ID] IS NULL").Cast(Of DataRow).ForEach(Sub(r) dictVehs.Add(CShort(r("VEH_ID") + 20000), False))

        Dim r2VeTargetRow As DataRow
        Dim rVehFuels As FUELS
        Dim rbVehChild As FUELS

        While dictVehs.ContainsValue(False)
            For Each dataRowVeh2 As DataRow In BASE.tB_VEHICLES.Select("NOT [2_VEH_ID] IS NULL")

                Dim vehIdParent As Short = CShort(dataRowVeh2("VEH_ID") + 20000)
                Dim vehIdChild As Short = CShort(dataRowVeh2("2_VEH_ID"))

                If dictVehs(vehIdParent) Then Continue For
                If Not dictVehs(vehIdChild) Then Continue For

                rVehFuels = Convert.ToInt16(dataRowVeh2("2_FUEL_ID"))

                ' A source id below 20000 is a base vehicle, and the fuel is compared using the
                ' source row's 1_FUEL_ID. A higher id is a dual-fuel copy, which uses 2_FUEL_ID.
                If vehIdChild < 20000 Then
                    r2VeTargetRow = BASE.tB_VEHICLES.Rows.Find(vehIdChild)
                    rbVehChild = Convert.ToInt16(r2VeTargetRow("1_FUEL_ID"))
                Else
                    r2VeTargetRow = BASE.tB_VEHICLES.Rows.Find(vehIdChild - 20000)
                    rbVehChild = Convert.ToInt16(r2VeTargetRow("2_FUEL_ID"))
                End If

                ' Rows are copied unless the second fuel is electric and the source vehicle's fuel
                ' is not.
                If rVehFuels <> FUELS.ELECTRIC OrElse rbVehChild = FUELS.ELECTRIC Then

                    Dim dictPollutants As Dictionary(Of Short, Boolean)
                    dictPollutants = Nothing

                    If dataTable.TableName.Equals(BASE.tC_PARAMS_HOT.TableName) Then
                        dictPollutants = New Dictionary(Of Short, Boolean)
                        For Each cPollutants As POLLUTANTS_HOT In [Enum].GetValues(GetType(POLLUTANTS_HOT)).Cast(Of POLLUTANTS_HOT).OrderBy(Function(v) IIf(v = POLLUTANTS_HOT.FC, 0, 1))
                            dictPollutants.Add(cPollutants, dataTable.Compute("COUNT(VEH_ID)", "VEH_ID = " & vehIdParent & " AND POLLUTANT_ID = " & cPollutants) > 0)
                        Next
                    End If

                    For Each r2VehSourceRow As DataRow In dataTable.Select("VEH_ID = " & vehIdChild)

                        If dictPollutants IsNot Nothing AndAlso dictPollutants(CShort(r2VehSourceRow("POLLUTANT_ID"))) Then Continue For

                        newParamRow = dataTable.NewRow
                        newParamRow.ItemArray = r2VehSourceRow.ItemArray
                        newParamRow("VEH_ID") = vehIdParent
                        Dim existKeys() As Object = dataTable.PrimaryKey.Select(Function(c) newParamRow(c.ColumnName)).ToArray
                        If existKeys.Length > 0 AndAlso dataTable.Rows.Find(existKeys) IsNot Nothing Then Continue For
                        dataTable.Rows.Add(newParamRow)
                    Next

                ElseIf rVehFuels = FUELS.ELECTRIC AndAlso dataTable.TableName.Equals("C_INPUT_VEHICLES") Then

                    For Each r2VehSourceRow As DataRow In dataTable.Select("VEH_ID = " & vehIdChild)
                        newParamRow = dataTable.NewRow
                        newParamRow.ItemArray = r2VehSourceRow.ItemArray
                        newParamRow("VEH_ID") = vehIdParent
                        newParamRow("RATIO_NO2_NOX") = DBNull.Value
                        newParamRow("RATIO_EC_PM") = DBNull.Value
                        newParamRow("RATIO_OM_EC") = DBNull.Value
                        Dim existKeys() As Object = dataTable.PrimaryKey.Select(Function(c) newParamRow(c.ColumnName)).ToArray
                        If existKeys.Length > 0 AndAlso dataTable.Rows.Find(existKeys) IsNot Nothing Then Continue For
                        dataTable.Rows.Add(newParamRow)
                    Next
                End If

                ' The target is marked finished even when nothing was copied, so the While loop
                ' can end.
                dictVehs(vehIdParent) = True
            Next
        End While

        dataTable.AcceptChanges()

        If dictVehs.ContainsValue(False) Then
            Throw New Exception("Something went wrong")
        End If

    End Sub

    ''' <summary>
    ''' For every vehicle with a 2_VEH_ID, adds a copy at VEH_ID plus 20000 and points both rows'
    ''' 1_VEH_ID at the base id and their 2_VEH_ID at the copy. For example, 120 gives 20120, and
    ''' both rows get 1_VEH_ID 120 and 2_VEH_ID 20120. Vehicles without a second fuel have both
    ''' links cleared.
    ''' </summary>
    Private Sub addBifuels()

        Dim newDr As DataRow

        ' Select() returns a fixed array, so the copies added inside the loop are not visited
        ' again.
        For Each dr As DataRow In BASE.tB_VEHICLES.Select()
            If dr("2_VEH_ID") IsNot DBNull.Value Then

                newDr = BASE.tB_VEHICLES.NewRow
                newDr.ItemArray = dr.ItemArray
                newDr("VEH_ID") = dr("VEH_ID") + 20000
                newDr("1_VEH_ID") = dr("VEH_ID")

                dr("1_VEH_ID") = dr("VEH_ID")

                newDr("2_VEH_ID") = newDr("VEH_ID")
                dr("2_VEH_ID") = newDr("VEH_ID")

                newDr("CO2_START") = dr("CO2_START")
                newDr("CO2_END") = dr("CO2_END")

                ' The dual-fuel copy is always flagged as not COPERT4.
                newDr("IS_COPERT4") = False
                dr("IS_COPERT4") = dr("IS_COPERT4")

                BASE.tB_VEHICLES.Rows.Add(newDr)

            Else
                dr("1_VEH_ID") = DBNull.Value
                dr("2_VEH_ID") = DBNull.Value
            End If
        Next

        BASE.tB_VEHICLES.AcceptChanges()
        DATA_BASE.bulk_save_table(BASE.sqlce_con, BASE.tB_VEHICLES, "")

    End Sub

    ''' <summary>
    ''' Replaces each hot parameter row with a negative TECH_ID by one copy for each non-null value
    ''' among its vehicle's 1_TECH_ID, 2_TECH_ID and 3_TECH_ID. A copy is skipped when a row with
    ''' that key already exists, and the original is deleted only if at least one technology was
    ''' set.
    ''' </summary>
    Private Sub splitTechs()

        Dim rVehTechId As String
        Dim rVehSplitId As Short
        Dim drVeh1 As DataRow
        Dim rPKs() As Object
        Dim dr As DataRow
        Dim isSplitted As Boolean


        For Each drParam As DataRow In BASE.tC_PARAMS_HOT.Select("TECH_ID < 0")

            drVeh1 = BASE.tB_VEHICLES.Rows.Find(drParam("VEH_ID"))
            isSplitted = False

            For rVehSplitId = 1 To 3

                rVehTechId = rVehSplitId & "_TECH_ID"

                If drVeh1(rVehTechId) IsNot DBNull.Value Then

                    isSplitted = True

                    ' The lookup key is the parameter row's primary key with TECH_ID replaced by
                    ' the vehicle's technology.
                    rPKs = BASE.tC_PARAMS_HOT.PrimaryKey.Select(Function(c) If(c.ColumnName.Equals("TECH_ID"), drVeh1(rVehTechId), drParam(c.ColumnName))).ToArray
                    dr = BASE.tC_PARAMS_HOT.Rows.Find(rPKs)

                    If dr Is Nothing Then

                        dr = BASE.tC_PARAMS_HOT.NewRow
                        dr.ItemArray = drParam.ItemArray
                        dr("TECH_ID") = drVeh1(rVehTechId)
                        BASE.tC_PARAMS_HOT.Rows.Add(dr)

                    End If

                End If

            Next

            If isSplitted Then
                drParam.Delete()
            End If

        Next

        BASE.tC_PARAMS_HOT.AcceptChanges()
        ' The database table is emptied before the whole in-memory table is saved again, so
        ' deleted rows do not stay in the database.
        DATA_BASE.empty_datatable(BASE.tC_PARAMS_HOT.TableName, BASE.sqlce_con)
        DATA_BASE.bulk_save_table(BASE.sqlce_con, BASE.tC_PARAMS_HOT, "")
    End Sub

    Private Sub backworker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        ' A report without user state only moves the bar; import_xlsx always passes the table
        ' name, which is shown as the status.
        If e.UserState Is Nothing Then
            PROGRESS.Value = e.ProgressPercentage
        Else
            PROGRESS.SetStatus(e.UserState, e.ProgressPercentage)
        End If
    End Sub

    Private Sub backworker_Completed(sender As Object, e As RunWorkerCompletedEventArgs)

        PROGRESS.Reset()

        ' Nothing in this form cancels the worker, so this branch only returns after the reset.
        If e.Cancelled Then
            Exit Sub
        ElseIf TypeOf e.Result Is Exception Then
            DevExpress.XtraEditors.XtraMessageBox.Show("There was an error while importing." & vbNewLine & DirectCast(e.Result, Exception).Message, VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show("Import successfully.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' After a successful import the application ends.
            FUNCS.end_app()
        End If

    End Sub

End Class
