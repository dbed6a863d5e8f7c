' Imports values for several years at once from an Excel or CSV file into the project's yearly E_
' tables, one sheet per selected column. BackworkerDoWork checks and copies the file, saves the
' active year, and loads which vehicles exist in each chosen year. For each column it builds
' base_table (one coded column per year) and proj_table (current project values pivoted by year),
' and hands them to data_table_import to fill dt_import. apply_values then validates the values
' year by year against a copy of the C_ tables, writes them into year-filtered copies of the E_
' tables and replaces those years' rows in the project database. Progress moves through ProgVal,
' and cancellation is checked between the major steps.
Imports System.Data.SqlServerCe
Public Class worker_table_import_years
    Inherits worker_table_import

    ''' <summary>
    ''' Sorted ascending in the constructor, so every IN list and every per-year column loop below
    ''' follows year order.
    ''' </summary>
    Private ReadOnly years_used() As Short
    Private ReadOnly cols_used() As String
    ''' <summary>
    ''' codeYear gives the column name used for a year in the imported tables; base_table and
    ''' apply_values (str_yr) both use this coder, so the names line up.
    ''' </summary>
    Private ReadOnly import_coder As export_import_coder = New export_import_coder

    Sub New(ByVal years_used() As Short, ByVal cols_used() As String)
        MyBase.New("Importing", True, COPERT.PROGRES_TYPE.IMPORT_TABLE_YEARS)
        Me.years_used = years_used
        ' Array.Sort sorts the passed array itself, because the field holds the same reference, so
        ' the caller's array ends up ordered too.
        Array.Sort(Me.years_used)
        Me.cols_used = cols_used
    End Sub
    ''' <summary>
    ''' One progress step for each entry of cols_used, matching the ProgVal increment at the top of
    ''' the column loop, plus one more.
    ''' </summary>
    Protected Overrides Function ExtraMaxProg(ByVal is_single_worker As Boolean) As Long
        Return cols_used.Length + 1
    End Function
    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If
        ' Rejects an empty path or a name that is only the extension, e.g. ".xlsx" when ext is
        ' "xlsx".
        If (file_path = "" Or System.IO.Path.GetFileName(file_path).ToLower = "." + ext) Then
            Throw New worker_warning_error("Please select a proper filename.")
        End If
        If My.Computer.FileSystem.FileExists(file_path) = False Then
            Throw New worker_warning_error("Cannot find selected file.")
        End If
        ' The importer reads a copy with a random name from get_rand_filename, which keeps the
        ' original extension.
        file_path_used = COPERT.FILE_FOLD.get_rand_filename(System.IO.Path.GetExtension(file_path))
        IO.File.Copy(file_path, file_path_used)
        ' With an active year, SaveCurrentYear stores it first; otherwise progress is advanced by
        ' 3 steps per table that has a year.
        If Not PROJECT.active_year Is Nothing Then
            SaveCurrentYear(e, True)
        Else
            ProgVal += 3 * PROJECT.table_count_with_year
        End If
        ' file_type_table picks the reader class; all three are opened on the copy and then
        ' initialised by init.
        Select Case file_type_table
            Case COPERT.EXPORT_TABLE_TYPE.EXCEL_2010
                importer = New COPERT.importer_xlsx(file_path_used, "")
            Case COPERT.EXPORT_TABLE_TYPE.EXCEL_2003
                importer = New COPERT.importer_xls(file_path_used, "")
            Case COPERT.EXPORT_TABLE_TYPE.CSV
                importer = New COPERT.importer_csv(file_path_used, "")
        End Select
        importer.init()
        ' Distinct (YEAR, VEH_ID) pairs for the chosen years, keyed on both columns so
        ' Rows.Find({yr, veh}) below can tell whether a vehicle exists in a given year.
        tE_VEHICLES = DATA_BASE.get_datatable("SELECT YEAR, VEH_ID FROM E_VEHICLES WHERE (YEAR IN (" + String.Join(Of Short)(",", years_used) + ")) GROUP BY YEAR,VEH_ID", PROJECT.sqlce_con, "E_VEHICLES", Nothing, False)
        tE_VEHICLES.PrimaryKey = {tE_VEHICLES.Columns("YEAR"), tE_VEHICLES.Columns("VEH_ID")}
        ' Seeded with -666 so the VEH_ID IN list built from it always has at least one value; the
        ' distinct VEH_IDs are appended after it.
        Dim veh_ids_used() As Short = {-666}
        For Each dr As DataRow In tE_VEHICLES.DefaultView.ToTable(True, "VEH_ID").Rows
            FUNCS.array_insert(veh_ids_used, CShort(dr.Item("VEH_ID")))
        Next
        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If


        ' Collects one table per imported column; apply_values later looks these tables up by
        ' column name.
        Dim dt_import As DataSet = New DataSet("TABLES")
        For Each col_str As String In cols_used
            ProgVal += 1
            If VARS.backworker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            Dim col As COLUMN = New COLUMN(col_str, True)
            ' Year, key and order columns carry no values to import.
            If col.IS_YEAR = True Or col.IS_PRIMARY = True Or col.IS_ORDER Then Continue For
            ' The sheet is named after the column's cleaned full caption; a column whose sheet is
            ' missing from the file is skipped without error.
            sheet_name = FUNCS.clear_sheet_name(col.get_caption_full)
            importer.select_sheet(sheet_name)
            If (Not importer.exists) Then Continue For
            Dim tabl_Dist As DataTable = col.get_parent_table_from_column
            Dim tabl As TABLE = New TABLE(tabl_Dist)
            validator = New validator(tabl_Dist)
            ' For dynamic tables, the stored table in the BASE database is emptied and rewritten
            ' from the in-memory rows, so the query below reads the current rows.
            If (tabl.is_dynamic) Then
                exec_sql("DELETE FROM " & tabl_Dist.TableName, BASE.sqlce_con)
                COPERT.DATA_BASE.bulk_save_table(BASE.sqlce_con, tabl_Dist, "")
            End If
            ' where_ limits rows to vehicles present in the chosen years and, when secondary
            ' bifuel vehicles are hidden, leaves their ids out; the same text is reused for
            ' filter_string and the proj_table query.
            Dim where_ As String = ""
            If (tabl_Dist.Columns.Contains("VEH_ID")) Then
                where_ += " AND VEH_ID IN(" & String.Join(Of Short)(",", veh_ids_used) & ") "
                If (tabl.show_bifuel_vehs = False) Then
                    where_ += " AND VEH_ID NOT IN(" & COPERT.PROJECT.bifuel_funcs.get_ids_string(BIFUEL_TYPE.SECONDARY) & ")"
                End If
            End If
            Dim Expressions As String = ""
            Dim orders As String = ""
            Dim cols() As String = {}
            ' Every year column starts as the same source column cast to FLOAT; with years 2019
            ' and 2020 there are two copies of [col_str], each under that year's coded name.
            For Each yr As Short In years_used
                FUNCS.array_insert(cols, "CONVERT(FLOAT,[" & col_str & "]) AS [" & import_coder.codeYear(yr) & "]")
            Next
            ' Selects the key columns, the year columns and one NULL SMALLINT "_ORDER" column per
            ' key column, reading the PARENT table when one is set and grouping by the key and the
            ' column.
            base_table = get_datatable("SELECT " & If(tabl_Dist.PrimaryKey.Length = 0, "", String.Join(",", tabl_Dist.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]")) & ",") & String.Join(",", cols) &
                                       If(tabl_Dist.PrimaryKey.Length = 0, "", "," & String.Join(",", tabl_Dist.PrimaryKey.Select(Function(c) "CONVERT(SMALLINT, NULL) AS [" & c.ColumnName & "_ORDER]"))) &
                                       " FROM " & If(tabl_Dist.ExtendedProperties.ContainsKey("PARENT"), tabl_Dist.ExtendedProperties("PARENT"), tabl_Dist.TableName) &
                                       " WHERE (1=1)" & where_ & Expressions + orders + " GROUP BY " & If(tabl_Dist.PrimaryKey.Length = 0, "", String.Join(",", tabl_Dist.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]")) & ",") & "[" & col.ColumnName & "]", BASE.sqlce_con, tabl_Dist.TableName, Nothing, True)
            ' A column with no base rows adds no table to dt_import.
            If (base_table.Rows.Count = 0) Then Continue For
            filter_string = "1=1" & where_ & Expressions + orders
            prepaire_reverse_veh_table(tabl)
            base_table.ExtendedProperties.CopyPropertiesFrom(tabl_Dist.ExtendedProperties)
            base_table.ExtendedProperties.Add("COL_NAME", col_str)
            For Each yr As Short In years_used
                ' Each year column takes the source column's extended properties, plus COL_NAME
                ' and, for id columns, EXPORT_ID naming the id table.
                base_table.Columns(import_coder.codeYear(yr)).ExtendedProperties.CopyPropertiesFrom(tabl_Dist.Columns(col_str).ExtendedProperties)
                If (col.IS_ID) Then base_table.Columns(import_coder.codeYear(yr)).ExtendedProperties.Add("EXPORT_ID", col.get_table_id.TableName)
                base_table.Columns(import_coder.codeYear(yr)).ExtendedProperties.Add("COL_NAME", col_str)
            Next
            ' base_table gets the same key as tabl_Dist, and its order columns are tagged
            ' IS_ORDER.
            base_table.PrimaryKey = (From c As DataColumn In tabl_Dist.PrimaryKey Select base_table.Columns(c.ColumnName)).ToArray
            For Each col_name As String In (From c As DataColumn In tabl_Dist.PrimaryKey Select c.ColumnName)
                base_table.Columns(col_name + "_ORDER").DataType = GetType(Short)
                base_table.Columns(col_name + "_ORDER").ExtendedProperties.Add("IS_ORDER", True)
            Next
            ' For child tables with a vehicle column, rows whose key has no row in tabl_Dist are
            ' marked deleted and are dropped by the AcceptChanges that follows.
            If tabl.has_parent AndAlso base_table.Columns.Contains("VEH_ID") Then
                For Each dr As DataRow In base_table.Rows
                    If tabl_Dist.Rows.Find((From c As DataColumn In base_table.PrimaryKey Select dr(c)).ToArray) Is Nothing Then dr.Delete()
                Next
            End If
            base_table.AcceptChanges()
            ' A cell for a year in which the vehicle does not exist is set to Double.MinValue,
            ' which apply_values skips. In YEAR run mode the column is addressed by the year
            ' number; otherwise it is addressed by that year's LABEL in tD_YEAR, and no D_YEAR row
            ' leaves the cell unchanged.
            If (base_table.Columns.Contains("VEH_ID")) Then
                For Each dr As DataRow In base_table.Rows
                    For Each yr As Short In years_used
                        If tE_VEHICLES.Rows.Find({yr, dr("VEH_ID")}) Is Nothing Then
                            If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Then
                                dr(yr.ToString) = Double.MinValue
                            Else
                                Dim RR As DataRow = PROJECT.tD_YEAR.Rows.Find(yr)
                                If (Not RR Is Nothing) Then
                                    dr(RR.Item("LABEL")) = Double.MinValue
                                End If
                            End If
                        End If
                    Next
                Next
            End If
            ' add_order_values is run on base_table before its changes are accepted.
            Dim sort As sorting = New sorting(base_table)
            sort.add_order_values()
            sort = Nothing
            base_table.AcceptChanges()
            cols = {}
            ' Pivots the E_ rows into one column per year, named by the plain year number: a row
            ' with YEAR 2020 and value 5 adds 5 to [2020] and NULL to [2019].
            For Each yr As Short In years_used
                FUNCS.array_insert(cols, "SUM(CASE WHEN [YEAR] = " & yr & " THEN CONVERT(FLOAT,[" & col_str & "]) END) AS [" & yr & "]")
            Next
            ' The E_ table name drops the first two characters of the table name, so a table named
            ' C_STOCK reads E_STOCK.
            proj_table = DATA_BASE.get_datatable("SELECT " & If(tabl_Dist.PrimaryKey.Length = 0, "", String.Join(",", tabl_Dist.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]")) & ",") & String.Join(",", cols) & " FROM E_" &
                                                 If(tabl_Dist.ExtendedProperties.ContainsKey("PARENT"), tabl_Dist.ExtendedProperties("PARENT"), tabl_Dist.TableName).Substring(2) & " WHERE YEAR IN(" & String.Join(Of Short)(",", years_used) & ")" + where_ &
                                                 If(tabl_Dist.PrimaryKey.Length = 0, "", " GROUP BY " & String.Join(",", tabl_Dist.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]"))), PROJECT.sqlce_con, "E_" & tabl_Dist.TableName.Substring(2), Nothing, True)
            proj_table.PrimaryKey = (From c As DataColumn In tabl_Dist.PrimaryKey Select proj_table.Columns(c.ColumnName)).ToArray
            proj_table.AcceptChanges()
            ' data_table_import builds the column's table from the state prepared above (importer,
            ' base_table, proj_table, filter_string).
            dt_import.Tables.Add(data_table_import(years_used))
        Next
        dt_import.AcceptChanges()
        ' values_applied is set only after apply_values returns without throwing.
        apply_values(dt_import)
        values_applied = True
        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If
        ' One timestamp is written both to the in-memory D_YEAR rows and, through a parameter, to
        ' the database rows of the chosen years.
        Dim Newtime As Date = Date.Now
        For Each yr As Short In years_used
            Dim dr As DataRow = PROJECT.tD_YEAR.Rows.Find(yr)
            If (Not dr Is Nothing) Then dr("DATE_EDITED") = Newtime
        Next
        PROJECT.tD_YEAR.AcceptChanges()
        Using command As New SqlCeCommand("UPDATE D_YEAR SET DATE_EDITED = @NewTime WHERE YEAR IN(" + String.Join(Of Short)(",", years_used) + ")", PROJECT.sqlce_con)
            command.Parameters.Add("@NewTime", SqlDbType.DateTime).Value = Newtime
            command.ExecuteNonQuery()
        End Using
        proj_table = get_datatable("SELECT * FROM D_YEAR", PROJECT.sqlce_con, "dfsgdfg", Nothing, False)
        If (VARS.backworker.CancellationPending) Then
            e.Cancel = True
        Else
            e.Result = True
        End If
    End Sub
    ''' <summary>
    ''' Works on copies: c_dataset holds C_ rows for validation, and import_dt_full holds the E_
    ''' rows of the chosen years, which finally replace the stored ones.
    ''' </summary>
    Private Sub apply_values(ByVal dataset_import As DataSet)
        Dim TABLE_DS As DataTable
        ' RejectChanges at the start of each year reverts the previous year's edits; the added
        ' ROW_INDEX columns and CHECK_IT marks stay in place across years.
        Dim c_dataset As DataSet = COPERT.BASE.tC_DATASET.Copy
        ' With no active year, each table that has no PARENT is passed to split_scenario_tables,
        ' walking the tables by index from last to first.
        If (PROJECT.active_year Is Nothing) Then
            For i As Integer = PROJECT.tE_DATASET.Tables.Count - 1 To 0 Step -1
                Dim EEtable As DataTable = PROJECT.tE_DATASET.Tables(i)
                If Not EEtable.ExtendedProperties.ContainsKey("PARENT") Then
                    PROJECT.scenario_funcs.split_scenario_tables(PROJECT.tE_DATASET.Tables(EEtable.TableName))
                End If
            Next
        End If
        ' An empty dataset with tE_DATASET's settings; get_datatable fills it below with only the
        ' tables that hold an imported column, filtered to the chosen years.
        Dim import_dt_full As DataSet = PROJECT.tE_DATASET.Clone
        import_dt_full.Tables.Clear()
        For Each e_table As DataTable In PROJECT.tE_DATASET.Tables.OfType(Of DataTable).Where(Function(x) Not x.ExtendedProperties.ContainsKey("PARENT"))
            If (e_table.Columns.OfType(Of DataColumn).Select(Function(x) x.ColumnName).ToArray.Any(Function(x) Me.cols_used.Contains(x))) Then
                Dim dt_filtered = get_datatable("SELECT " & e_table.TableName & ".* FROM " & e_table.TableName & " WHERE YEAR IN(" + String.Join(Of Short)(",", years_used) + ")", PROJECT.sqlce_con, e_table.TableName + "2", import_dt_full, True)
                dt_filtered.TableName = e_table.TableName
                ' The key is YEAR followed by the remaining key columns in table order. It must
                ' match Find(New Object() {yr}.Concat(Keys)) in the year loop, which takes the C_
                ' table's key order.
                Dim col_check As DataColumn() = {dt_filtered.Columns("YEAR")}
                For Each col_pk As DataColumn In (From x As DataColumn In e_table.PrimaryKey Where Not x.ColumnName.Equals("YEAR"))
                    array_insert(col_check, dt_filtered.Columns(col_pk.ColumnName))
                Next
                dt_filtered.PrimaryKey = col_check
            End If
        Next
        ' For each child table whose parent was loaded, the child's columns tagged with that
        ' PARENT are passed to get_columns_from_table on the parent's copy.
        For Each Ctable As DataTable In PROJECT.tE_DATASET.Tables.OfType(Of DataTable).Where(Function(x) x.ExtendedProperties.ContainsKey("PARENT") AndAlso import_dt_full.Tables.Contains(x.ExtendedProperties("PARENT").ToString))
            import_dt_full.Tables(Ctable.ExtendedProperties("PARENT").ToString).get_columns_from_table(Ctable.TableName, (From x As DataColumn In Ctable.Columns.OfType(Of DataColumn).Where(Function(x) x.ExtendedProperties.ContainsKey("PARENT") AndAlso x.ExtendedProperties("PARENT").Equals(Ctable.ExtendedProperties("PARENT").ToString))).Select(Function(x) x.ColumnName).ToArray)
        Next
        import_dt_full.AcceptChanges()
        For Each yr As Short In years_used
            Dim str_yr As String = import_coder.codeYear(yr)
            c_dataset.RejectChanges()
            For Each col_name As String In cols_used.Where(Function(x) dataset_import.Tables.Contains(x))
                Dim col As COLUMN = New COLUMN(col_name, True)
                sheet_name = FUNCS.clear_sheet_name(col.get_caption_full)
                TABLE_DS = col.get_parent_table_from_column
                validator = New validator(TABLE_DS)
                Dim import_col As DataTable = dataset_import.Tables(col.ColumnName)
                ' Skips a column whose imported table is empty or has no column for this year.
                If (import_col.Rows.Count > 0 AndAlso import_col.Columns.Contains(str_yr)) Then
                    TABLE_DS = c_dataset.Tables(TABLE_DS.TableName)
                    TABLE_DS.ExtendedProperties.CopyPropertiesFrom(COPERT.BASE.tC_DATASET.Tables(TABLE_DS.TableName).ExtendedProperties)
                    ' The first time a table is touched, it is marked CHECK_IT and gets ROW_INDEX,
                    ' so row validation and error row numbers work later.
                    If (Not TABLE_DS.ExtendedProperties.ContainsKey("CHECK_IT")) Then
                        TABLE_DS.ExtendedProperties.Add("CHECK_IT", True)
                        TABLE_DS.Columns.Add("ROW_INDEX", GetType(Integer))
                    End If
                    proj_table = import_dt_full.Tables("E_" & TABLE_DS.TableName.Substring(2))
                    For Each dr_import As DataRow In import_col.Rows
                        ' Keys follow the C_ table's key order; a table without a key is treated
                        ' as a single row, row 0.
                        Dim Keys() As Object = TABLE_DS.PrimaryKey.Select(Function(c) dr_import(c.ColumnName)).ToArray
                        Dim dr_import_edit As DataRow = Nothing
                        If Keys.Length > 0 Then
                            dr_import_edit = TABLE_DS.Rows.Find(Keys)
                        Else
                            dr_import_edit = TABLE_DS.Rows(0)
                        End If
                        If (Not dr_import_edit Is Nothing) Then
                            ' Double.MinValue (vehicle absent that year) and Short.MinValue cells
                            ' leave the stored value unchanged.
                            If (dr_import(str_yr).Equals(Double.MinValue)) Then Continue For
                            If (dr_import(str_yr).Equals(Short.MinValue)) Then Continue For
                            dr_import_edit(col.ColumnName) = dr_import(str_yr)
                            dr_import_edit("ROW_INDEX") = dr_import("ROW_INDEX")
                            ' The E_ row is found by YEAR followed by the keys; if it is missing,
                            ' a new row is added with YEAR and the key values copied from the C_
                            ' row.
                            Dim dr_full_edit = proj_table.Rows.Find(New Object() {yr}.Concat(Keys).ToArray)
                            If (dr_full_edit Is Nothing) Then
                                dr_full_edit = proj_table.NewRow
                                dr_full_edit("YEAR") = yr
                                For Each prime As DataColumn In TABLE_DS.PrimaryKey
                                    dr_full_edit(prime.ColumnName) = dr_import_edit(prime.ColumnName)
                                Next
                                proj_table.Rows.Add(dr_full_edit)
                            Else
                                dr_full_edit = dr_full_edit
                            End If
                            ' validate_cell returns an Exception on failure; it is rethrown as
                            ' import_exception carrying the sheet, the imported row index and the
                            ' year column's COL_INDEX.
                            Dim validation_result As Object = validator.validate_cell(dr_import_edit, dr_import(str_yr), col.ColumnName)
                            If (TypeOf validation_result Is Exception) Then
                                Throw New import_exception(DirectCast(validation_result, Exception).Message, file_type_table, sheet_name, CInt(dr_import.Item("ROW_INDEX")), CInt(import_col.Columns(str_yr).ExtendedProperties.Item("COL_INDEX")))
                            Else
                                dr_full_edit(col.ColumnName) = dr_import(str_yr)
                            End If
                        End If
                    Next
                    proj_table.AcceptChanges()
                End If
            Next
            ' After every column of a year, each touched table is validated row by row, and the
            ' error reports the row's ROW_INDEX with column -1.
            For Each ed_table As DataTable In c_dataset.Tables.OfType(Of DataTable).Where(Function(x) x.ExtendedProperties.ContainsKey("CHECK_IT"))
                TABLE_DS = ed_table
                validator = New validator(COPERT.BASE.tC_DATASET.Tables(TABLE_DS.TableName))
                Dim col_check As String = cols_used.Where(Function(x) TABLE_DS.Columns.Contains(x) AndAlso dataset_import.Tables.Contains(x)).First
                Dim col As COLUMN = New COLUMN(col_check, True)
                sheet_name = FUNCS.clear_sheet_name(col.get_caption_full)
                proj_table = import_dt_full.Tables("E_" & TABLE_DS.TableName.Substring(2))
                If (proj_table.Rows.Count = 0) Then Continue For
                For Each dr As DataRow In TABLE_DS.Rows
                    If Not validator.validate_row(dr) Then Throw New import_exception(dr.RowError, file_type_table, sheet_name, CInt(dr("ROW_INDEX")), -1)
                Next
            Next
        Next
        ' When secondary bifuel vehicles are hidden, their values are synced from the rows just
        ' written.
        For Each ed_table As DataTable In c_dataset.Tables.OfType(Of DataTable).Where(Function(x) x.ExtendedProperties.ContainsKey("CHECK_IT"))
            TABLE_DS = ed_table
            Dim t As TABLE = New TABLE(TABLE_DS)
            proj_table = import_dt_full.Tables("E_" & TABLE_DS.TableName.Substring(2))
            If (proj_table.Rows.Count = 0) Then Continue For
            If (t.show_bifuel_vehs = False) Then
                PROJECT.bifuel_funcs.sync_bifuels_values(proj_table)
            End If
        Next
        import_dt_full.AcceptChanges()
        ' Each loaded E_ table replaces the stored rows of the chosen years: delete first, then
        ' bulk save the scenario-joined copy.
        For Each ptable As DataTable In PROJECT.tE_DATASET.Tables.OfType(Of DataTable).Where(Function(x) Not x.ExtendedProperties.ContainsKey("PARENT") AndAlso import_dt_full.Tables.Contains(x.TableName))
            proj_table = import_dt_full.Tables(ptable.TableName)
            exec_sql("DELETE FROM " & proj_table.TableName & " WHERE YEAR IN(" + String.Join(Of Short)(",", years_used) + ")", PROJECT.sqlce_con)
            DATA_BASE.bulk_save_table(PROJECT.sqlce_con, PROJECT.scenario_funcs.join_scenario_tables(proj_table), "")
        Next
    End Sub

End Class
