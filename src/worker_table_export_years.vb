' Exports project values for a chosen set of years into a multi-sheet spreadsheet: one sheet per
' input column, or one per combination of factor or result table, pollutant, emission type,
' evaporation type and column, followed by a closing SHEETS index listing each sheet's name and
' unit. One of three constructors fixes the mode and the filters. For non-input modes,
' ExtraMaxProg fills exportFactorsTables and BackworkerDoWork then loops over it, so ExtraMaxProg
' must run first. BackworkerDoWork validates the path and years, queries the two database
' connections, and pivots each value into one column per year. Every built table goes through
' table_used into one DataSet, which is written to a random temporary file that then replaces the
' target. BackworkerFinished deletes that temporary file and reports errors.
Imports DevExpress
Imports DevExpress.DataProcessing
Imports System.ComponentModel
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports System.Data.SqlServerCe

Public Class worker_table_export_years
    Inherits worker_table_export

    ''' <summary>
    ''' Chooses the branch in both ExtraMaxProg and BackworkerDoWork. INPUT exports the columns in
    ''' _exportCols; EMISSIONS, ENERGY_BREAKDOWN and FACTORS export the tables picked into
    ''' exportFactorsTables.
    ''' </summary>
    Private _exportType As EXPORT_TYPE
    ''' <summary>
    ''' Sorted in place when the work starts, so every per-year column list and the YEAR IN clause
    ''' follow ascending year order. Because Array.Sort works on the array that was passed in, the
    ''' caller's array ends up sorted too.
    ''' </summary>
    Private _yearsUsed As Short()
    ''' <summary>
    ''' Set only by the input constructor and read only in the INPUT branch; each name that survives
    ''' the filters there becomes one sheet.
    ''' </summary>
    Private _exportCols As String()
    ''' <summary>
    ''' Pollutant ids looped over for every table that has a POLLUTANT_ID column. The NMVOC tables
    ''' are exported only when this array contains id 10.
    ''' </summary>
    Private _exportPols As Short()
    ''' <summary>
    ''' When Nothing, every mode of a peak-type column is exported. Otherwise a mode missing from
    ''' this array gets no year columns, though its values still count toward the total column.
    ''' </summary>
    Private _modesUsed As Short()
    ''' <summary>
    ''' When Nothing, all emission types are exported. Otherwise any emission id missing from the
    ''' array is skipped, and this includes the &amp;H7FFF total marker, which must itself be listed
    ''' to get a total sheet.
    ''' </summary>
    Private _emisionsUsed As Short()
    ''' <summary>
    ''' Not set by any constructor; ExtraMaxProg fills it for the non-input export types, and the
    ''' non-input branch of BackworkerDoWork iterates it.
    ''' </summary>
    Private exportFactorsTables As System.Data.DataTable()

    ''' <summary>
    ''' Input-mode constructor: reports progress as EXPORT_TABLE_YEARS_INPUT and leaves _exportPols
    ''' unset, which the INPUT branch never reads.
    ''' </summary>
    Public Sub New(exportType As EXPORT_TYPE, yearsUsed As Short(), exportCols As String())
        MyBase.New("Exporting", True, PROGRES_TYPE.EXPORT_TABLE_YEARS_INPUT, "")
        _yearsUsed = yearsUsed
        _exportCols = exportCols
        _modesUsed = Nothing
        _emisionsUsed = Nothing
        _exportType = exportType
    End Sub

    ''' <summary>
    ''' Result constructor without mode or emission filters; both filters stay Nothing, so all modes
    ''' and emission types are exported.
    ''' </summary>
    Public Sub New(exportType As EXPORT_TYPE, yearsUsed As Short(), exportPols As Short())
        MyBase.New("Exporting", True, PROGRES_TYPE.EXPORT_TABLE_YEARS_RESUTLS, "")
        _yearsUsed = yearsUsed
        _exportPols = exportPols
        _exportType = exportType
        _modesUsed = Nothing
        _emisionsUsed = Nothing

    End Sub


    ''' <summary>
    ''' Result constructor that also restricts the exported modes and emission types; passing
    ''' Nothing for either means no restriction on it.
    ''' </summary>
    Public Sub New(exportType As EXPORT_TYPE, yearsUsed As Short(), exportPols As Short(), modesUsed As Short(), emisionsUsed As Short())
        MyBase.New("Exporting", True, PROGRES_TYPE.EXPORT_TABLE_YEARS_RESUTLS, "")
        _exportType = exportType
        _yearsUsed = yearsUsed
        _exportPols = exportPols
        _modesUsed = modesUsed
        _emisionsUsed = emisionsUsed
    End Sub


    ''' <summary>
    ''' Returns the extra progress steps beyond the fixed ones: one per input column, or one per
    ''' table in exportFactorsTables, matching the ProgVal increment at the top of each loop pass in
    ''' BackworkerDoWork. For example, three input columns give 3. As a side effect, it is where
    ''' exportFactorsTables gets its contents.
    ''' </summary>
    Protected Overrides Function ExtraMaxProg(is_single_worker As Boolean) As Long
        Dim extraVal As Long = 0
        If _exportType = EXPORT_TYPE.INPUT Then
            extraVal += _exportCols.Length 'between tables 

        Else
            If _exportType = EXPORT_TYPE.EMISSIONS Then
                ' Emissions exports cover the emissions table and the NMVOC total table; the NMVOC
                ' table is later dropped unless pollutant 10 is selected.
                exportFactorsTables = {PROJECT.tH_EMISSIONS, PROJECT.tH_NMVOC_TOTAL}
            ElseIf _exportType = EXPORT_TYPE.ENERGY_BREAKDOWN Then
                exportFactorsTables = {PROJECT.tH_ENERGY_BREAKDOWN}
            ElseIf _exportType = EXPORT_TYPE.FACTORS Then
                ' Takes every table of tF_DATASET except tF_CF_BETA, ordering names containing HOT
                ' first, then names containing COLD, then the rest, and alphabetically within each
                ' group. For example, A_COLD, B, C_HOT becomes C_HOT, A_COLD, B. tF_EF_HOT_BASE is
                ' counted here but skipped in the export loop.
                exportFactorsTables = PROJECT.tF_DATASET.Tables.Cast(Of System.Data.DataTable)().Where(Function(x) x IsNot PROJECT.tF_CF_BETA).OrderBy(Function(x) If(x.TableName.IndexOf("HOT") > -1, 1, If(x.TableName.IndexOf("COLD") > -1, 2, 3))).ThenBy(Function(x) x.TableName).ToArray()
            End If
            extraVal += exportFactorsTables.Length
        End If
        Return extraVal
    End Function


    ''' <summary>
    ''' Runs on the background worker. It validates, builds every sheet table, writes them through
    ''' an exporter to a temporary file, then copies that file over the target. Each cancellation
    ''' check sets e.Cancel and returns, leaving e.Result unset; only a complete run sets it to
    ''' True.
    ''' </summary>
    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' Maps each cleaned sheet name to the milliseconds spent building it in the non-input
        ' branch. Hashtable.Add throws if two sheets clean to the same name.
        Dim ts_diff As New Hashtable
        Dim ts_start As DateTime = Now
        ' Used only for emissions and energy-breakdown sheets, to combine bifuel values before the
        ' table is accepted.
        Dim bifuelHelper As New BifuelFuncs

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' Rejects an empty path, and a path whose file name is only the extension; for example,
        ' ".xlsx" when ext is "xlsx".
        If file_path = "" Or IO.Path.GetFileName(file_path).ToLower = "." & ext Then Throw New worker_warning_error("Please select a proper filename.")
        ' An existing target that another process holds is rejected before any work is done,
        ' rather than only when the final copy is attempted.
        If My.Computer.FileSystem.FileExists(file_path) Then
            If FILE_FOLD.file_is_inuse(file_path) Then Throw New worker_warning_error("File is already used by another process.")
        End If

        ' Nothing and an empty array are treated alike, as a user-facing warning rather than a
        ' plain exception.
        If _yearsUsed Is Nothing OrElse _yearsUsed.Length = 0 Then Throw New worker_warning_error("Please select at least one year to be exported.")
        Array.Sort(_yearsUsed)
        'check if years exists 
        For Each y In _yearsUsed
            ' Each selected year must be in PROJECT.years; unlike the checks above, a missing year
            ' raises a plain Exception.
            If PROJECT.years.Contains(y) = False Then Throw New Exception("Year " & y & " does not exists in project.")
        Next


        ' The POLLUTANTS_HEAVY values; any pollutant among them gets the [kg] unit on emissions
        ' sheets.
        Dim allPols = [Enum].GetValues(GetType(POLLUTANTS_HEAVY))
        ' The export is written to a random file with the same extension, and the target is
        ' replaced only at the end. A failure before that point leaves the existing target file
        ' untouched.
        file_path_used = FILE_FOLD.get_rand_filename(IO.Path.GetExtension(file_path))
        FILE_FOLD.create_path_of_file(file_path_used, False)


        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' Pending edits of the active year are saved before any of the database queries below read
        ' the tables.
        If PROJECT.active_year IsNot Nothing Then
            SaveCurrentYear(e, False)
        End If

        ' Index sheet collecting one row per exported sheet. It is added as the last table, with
        ' the HYPERLINKS flag set on its name column.
        Dim _exportTableSheets = New System.Data.DataTable("SHEETS")
        _exportTableSheets.Columns.Add("SHEET_NAME", GetType(String)).Caption = "Sheet Names"
        _exportTableSheets.Columns("SHEET_NAME").ExtendedProperties.Add("HYPERLINKS", True)
        _exportTableSheets.Columns.Add("UNIT", GetType(String)).Caption = "Unit"
        _exportTableSheets.AcceptChanges()

        ' Built from the already sorted years; for example, {2020, 2015} gives "(YEAR
        ' IN(2015,2020))".
        Dim yearWhere As String = "(YEAR IN(" & String.Join(",", _yearsUsed) & "))"

        ' Holds the distinct year and vehicle pairs. The two-column primary key lets
        ' Rows.Find({yr, vehId}) below test whether a vehicle exists in a given year.
        Dim vehsTable = DATA_BASE.get_datatable("SELECT YEAR, VEH_ID FROM E_VEHICLES WHERE " & yearWhere & " GROUP BY YEAR,VEH_ID", PROJECT.sqlce_con, "E_VEHICLES", Nothing, False)
        vehsTable.PrimaryKey = {vehsTable.Columns("YEAR"), vehsTable.Columns("VEH_ID")}
        Dim vehIDs As Short() = {}
        ' Collects each vehicle id that appears in at least one selected year, without duplicates.
        For Each _row As System.Data.DataRow In vehsTable.DefaultView.ToTable(True, "VEH_ID").Rows
            FUNCS.array_insert(vehIDs, _row.Item("VEH_ID"))
        Next
        ' With no vehicles, the placeholder -666 keeps every "VEH_ID IN(...)" clause valid SQL;
        ' the result-table rebuild filters it out.
        If vehIDs.Length = 0 Then vehIDs = {-666}

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Dim exportTab = New System.Data.DataSet("TABLES")
        ts_start = Now
        ' Input export: each listed column becomes a sheet whose base_table holds the values from
        ' BASE.sqlce_con and whose proj_table holds the per-year values from PROJECT.sqlce_con.
        If _exportType = EXPORT_TYPE.INPUT Then
            Dim coder As New export_import_coder

            For Each y In _exportCols

                ProgVal += 1
                If VARS.backworker.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If

                Dim curCol = New COLUMN(y, True)
                ' Year, primary-key and order columns are structural, not values, so they never
                ' get a sheet of their own.
                If curCol.IS_YEAR OrElse curCol.IS_PRIMARY OrElse curCol.IS_ORDER Then Continue For
                Dim mainTable = curCol.get_parent_table_from_column
                ' A column whose parent table can't be resolved is silently skipped, and gets no
                ' SHEETS row.
                If mainTable Is Nothing Then Continue For

                ' Rebuilds the COLUMN from the parent table's own DataColumn, so that TABLE, the
                ' flags and the unit come from that table.
                curCol = New COLUMN(mainTable.Columns(curCol.ColumnName), True)
                ' For dynamic tables the in-memory mainTable is the source. Its rows replace the
                ' BASE copy so that the SQL below reads them.
                If curCol.TABLE.is_dynamic Then
                    DATA_BASE.exec_sql("DELETE FROM " & mainTable.TableName, BASE.sqlce_con)
                    DATA_BASE.bulk_save_table(BASE.sqlce_con, mainTable, "")
                End If

                ' Result tables are rebuilt in BASE with one row per exported vehicle id; Rows.Add
                ' fills the first column with null and the second with the id. Secondary bifuel
                ' vehicles are then removed unless the table shows them, and for ACTIVITY_FB the
                ' fuel balance column is zeroed for the selected years.
                If curCol.TABLE.is_result Then
                    DATA_BASE.exec_sql("DELETE FROM " & mainTable.TableName, BASE.sqlce_con)
                    Dim resDt = mainTable.Clone
                    vehIDs.Where(Function(x) x <> -666).ForEach(Sub(VEH_ID) resDt.Rows.Add(DBNull.Value, VEH_ID))
                    resDt.AcceptChanges()
                    DATA_BASE.bulk_save_table(BASE.sqlce_con, resDt, "")
                    If curCol.TABLE.show_bifuel_vehs = False Then
                        DATA_BASE.exec_sql("DELETE FROM " & mainTable.TableName & " WHERE VEH_ID IN(" & PROJECT.bifuel_funcs.get_ids_string(BIFUEL_TYPE.SECONDARY) & ")", BASE.sqlce_con)
                    End If
                    If curCol.ColumnName = "ACTIVITY_FB" Then
                        DATA_BASE.exec_sql("UPDATE H_FUEL_BALANCE SET ACTIVITY_FB = 0 WHERE " & yearWhere, BASE.sqlce_con)
                    End If
                End If

                ' Limits rows to the vehicles found in the selected years. Secondary bifuel
                ' vehicles are excluded as well when the column's table hides them.
                Dim vehsWhere = ""
                If mainTable.Columns.Contains("VEH_ID") Then
                    vehsWhere = " AND VEH_ID IN(" & String.Join(",", vehIDs) & ") "
                    If curCol.TABLE.show_bifuel_vehs = False Then vehsWhere &= " AND VEH_ID NOT IN(" & PROJECT.bifuel_funcs.get_ids_string(BIFUEL_TYPE.SECONDARY) & ")"
                End If

                ' Both strings stay empty here but are still appended to the query and to
                ' filter_string below.
                Dim customFilters = ""
                Dim customGroup = ""

                ' Builds one output column per year, named by coder.codeYear. Booleans are read as
                ' BIT and every numeric type as FLOAT.
                Dim selectCols As String() = {}
                For Each yr As Short In _yearsUsed
                    If curCol.IS_BOOL Then
                        FUNCS.array_insert(selectCols, "CONVERT(BIT,[" & y & "]) AS [" & coder.codeYear(yr) & "]")
                    ElseIf curCol.IS_SMALLINT Then
                        ' Whole numbers are read as FLOAT too, so that a year without the vehicle
                        ' can hold the Double.MinValue marker set below.
                        FUNCS.array_insert(selectCols, "CONVERT(FLOAT,[" & y & "]) AS [" & coder.codeYear(yr) & "]")
                    ElseIf curCol.IS_INT Then
                        FUNCS.array_insert(selectCols, "CONVERT(FLOAT,[" & y & "]) AS [" & coder.codeYear(yr) & "]")
                    Else
                        FUNCS.array_insert(selectCols, "CONVERT(FLOAT,[" & y & "]) AS [" & coder.codeYear(yr) & "]")
                    End If
                Next

                ' With primary key VEH_ID and years 2015 and 2020, this reads roughly "SELECT
                ' [VEH_ID],CONVERT(FLOAT,[X]) AS [c2015],CONVERT(FLOAT,[X]) AS
                ' [c2020],CONVERT(SMALLINT, NULL) AS [VEH_ID_ORDER] FROM T WHERE (1=1) AND VEH_ID
                ' IN(...) GROUP BY [VEH_ID],[X]". Here c2015 and c2020 stand for the coded year
                ' names. The table named in the PARENT extended property is read instead of
                ' mainTable when that property is present.
                base_table = DATA_BASE.get_datatable("SELECT " & If(mainTable.PrimaryKey.Length = 0, "", String.Join(",", mainTable.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]")) & ",") & String.Join(",", selectCols) &
                                                     If(mainTable.PrimaryKey.Length = 0, "", "," & String.Join(",", mainTable.PrimaryKey.Select(Function(c) "CONVERT(SMALLINT, NULL) AS [" & c.ColumnName & "_ORDER]"))) &
                                                     " FROM " & IIf(mainTable.ExtendedProperties.ContainsKey("PARENT"), mainTable.ExtendedProperties("PARENT"), mainTable.TableName) & " WHERE (1=1)" & vehsWhere & customFilters & customGroup & " GROUP BY " &
                                                     If(mainTable.PrimaryKey.Length = 0, "", String.Join(",", mainTable.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]")) & ",") & "[" & curCol.ColumnName & "]", BASE.sqlce_con, mainTable.TableName, Nothing, False)

                ' Keeps the same vehicle filter as the query, as an expression that starts with
                ' 1=1 so the appended " AND ..." parts stay valid.
                filter_string = "1=1" & vehsWhere & customFilters + customGroup
                ' Each year column inherits the source column's extended properties. ID columns
                ' also get EXPORT_ID, naming the table those ids refer to.
                base_table.ExtendedProperties.CopyPropertiesFrom(mainTable.ExtendedProperties)
                For Each yr As Short In _yearsUsed
                    base_table.Columns(coder.codeYear(yr)).ExtendedProperties.CopyPropertiesFrom(mainTable.Columns(y).ExtendedProperties)
                    If curCol.IS_ID Then
                        base_table.Columns(coder.codeYear(yr)).ExtendedProperties.Add("EXPORT_ID", curCol.get_table_id.TableName)
                    End If
                Next
                ' The key is rebuilt by column name from mainTable's key, so every key column of
                ' mainTable must be present in the query result, which the SELECT above ensures.
                base_table.PrimaryKey = mainTable.PrimaryKey.Select(Function(c) base_table.Columns(c.ColumnName)).ToArray

                ' The NULL _ORDER columns from the query are typed Short and flagged IS_ORDER; the
                ' sorting step below uses them.
                For Each orderCol In mainTable.PrimaryKey.Select(Function(c) c.ColumnName)
                    base_table.Columns(orderCol & "_ORDER").DataType = GetType(Short)
                    base_table.Columns(orderCol & "_ORDER").ExtendedProperties.Add("IS_ORDER", True)
                Next

                ' For child tables keyed by vehicle, rows whose key is absent from the in-memory
                ' mainTable are marked deleted. The AcceptChanges that follows removes them.
                If curCol.TABLE.has_parent AndAlso base_table.Columns.Contains("VEH_ID") Then
                    For Each r As System.Data.DataRow In base_table.Rows
                        If mainTable.Rows.Find(base_table.PrimaryKey.Select(Function(x) r(x)).ToArray) Is Nothing Then r.Delete()
                    Next
                End If
                base_table.AcceptChanges()


                ' Where a vehicle has no row in a given year, that year's cell is set to
                ' Double.MinValue. The column is found by the year text in YEAR run mode,
                ' otherwise by the tD_YEAR LABEL; a year without a tD_YEAR row is left as it is.
                If base_table.Columns.Contains("VEH_ID") Then
                    For Each r As System.Data.DataRow In base_table.Rows
                        For Each yr As Short In _yearsUsed
                            If vehsTable.Rows.Find({yr, r("VEH_ID")}) Is Nothing Then
                                If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Then
                                    r(yr.ToString) = Double.MinValue
                                Else
                                    Dim yrr = PROJECT.tD_YEAR.Rows.Find({yr})
                                    If yrr IsNot Nothing Then
                                        r(yrr("LABEL")) = Double.MinValue
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
                ' The sorting helper fills the _ORDER values in base_table and is then discarded.
                Dim _sortSpec = New sorting(base_table)
                _sortSpec.add_order_values()
                _sortSpec = Nothing
                base_table.AcceptChanges()

                ' ACTIVITY is recomputed as POPULATION * MILEAGE for the selected years in the
                ' project database, before the project-side query below reads it.
                If curCol.ColumnName = "ACTIVITY" Then
                    DATA_BASE.exec_sql("UPDATE E_INPUT_VEHICLES SET ACTIVITY = POPULATION * MILEAGE WHERE " & yearWhere, PROJECT.sqlce_con)
                End If

                ' Project-side values are pivoted per year with SUM(CASE WHEN [YEAR] = yr ...).
                ' For example, year 2015 gives "SUM(CASE WHEN [YEAR] = 2015 THEN
                ' CONVERT(FLOAT,[X]) END) AS [c2015]". Non-result tables and tH_DATASET tables get
                ' this; other result tables have no proj_table.
                If curCol.TABLE.is_result = False Or mainTable.DataSet Is PROJECT.tH_DATASET Then

                    selectCols = {} : For Each yr As Short In _yearsUsed : FUNCS.array_insert(selectCols, "SUM(CASE WHEN [YEAR] = " & yr & " THEN CONVERT(FLOAT,[" & y & "]) END) AS [" & coder.codeYear(yr) & "]") : Next
                    ' The project table name swaps the first two characters for "E_"; for example,
                    ' a PARENT of "B_INPUT_VEHICLES" reads E_INPUT_VEHICLES. Tables of tH_DATASET
                    ' read H_FUEL_BALANCE instead.
                    Dim _projTableName = "E_" & CStr(IIf(mainTable.ExtendedProperties.ContainsKey("PARENT"), mainTable.ExtendedProperties("PARENT"), mainTable.TableName)).ToString.Substring(2)
                    If mainTable.DataSet Is PROJECT.tH_DATASET Then _projTableName = "H_FUEL_BALANCE"
                    proj_table = DATA_BASE.get_datatable("SELECT " & If(mainTable.PrimaryKey.Length = 0, "", String.Join(",", mainTable.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]")) & ",") & String.Join(",", selectCols) & " FROM " & _projTableName & " WHERE " & yearWhere & vehsWhere & If(mainTable.PrimaryKey.Length = 0, "", " GROUP BY " & String.Join(",", mainTable.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]"))), PROJECT.sqlce_con, "E_" & mainTable.TableName.Substring(2), Nothing, False)
                    proj_table.PrimaryKey = mainTable.PrimaryKey.Select(Function(c) proj_table.Columns(c.ColumnName)).ToArray
                    proj_table.AcceptChanges()

                Else
                    proj_table = Nothing
                End If

                ' base_table, proj_table, sheet_name and filter_string are all assigned before
                ' each table_used call in this method, and the table it returns is added to the
                ' export DataSet.
                sheet_name = curCol.get_caption_full
                exportTab.Tables.Add(table_used(True))
                _exportTableSheets.Rows.Add(FUNCS.clear_sheet_name(sheet_name), curCol.get_unit())

            Next
            ' After all columns, the SHEETS index itself becomes the last sheet, with no
            ' project-side table.
            sheet_name = _exportTableSheets.TableName
            _exportTableSheets.AcceptChanges()
            base_table = _exportTableSheets
            proj_table = Nothing
            exportTab.Tables.Add(table_used(True))
        Else
            ' Result and factor export: for each table, the nested loops over pollutant, emission
            ' and evaporation produce one sheet per exported column. A peak-type column produces
            ' one sheet covering all its modes.
            For Each curTab In exportFactorsTables
                ProgVal += 1
                If VARS.backworker.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If

                ' The HOT base factor table is never exported, even though ExtraMaxProg counted a
                ' progress step for it.
                If curTab Is PROJECT.tF_EF_HOT_BASE Then Continue For
                ' Both NMVOC tables are exported only when pollutant id 10 is among the selected
                ' pollutants.
                If (curTab Is PROJECT.tH_NMVOC OrElse curTab Is PROJECT.tH_NMVOC_TOTAL) AndAlso _exportPols.Contains(10) = False Then Continue For


                ' Collects the distinct combinations of the dimension keys present in the table.
                ' These are used below to skip pollutant, emission and evaporation combinations
                ' that have no rows.
                Dim keysTable = DATA_BASE.get_datatable("SELECT DISTINCT " & String.Join(",", curTab.PrimaryKey.Where(Function(c) {"MONTH_ID", "EMISSION_ID", "EVAP_ID", "POLLUTANT_ID", "FOSSILBIO_ID", "FUEL_FOSSILBIO_ID"}.Contains(c.ColumnName)).Select(Function(c) "[" & c.ColumnName & "]")) & " FROM " & curTab.TableName, PROJECT.sqlce_con, "", Nothing, False)
                keysTable.PrimaryKey = keysTable.Columns.Cast(Of Object)().Select(Function(x) CType(x, System.Data.DataColumn)).Where(Function(x) {"MONTH_ID", "EMISSION_ID", "EVAP_ID", "POLLUTANT_ID", "FOSSILBIO_ID", "FUEL_FOSSILBIO_ID"}.Contains(x.ColumnName)).ToArray
                Dim vehsWhere As String = ""
                If curTab.Columns.Contains("VEH_ID") Then
                    vehsWhere &= " AND VEH_ID IN(" & String.Join(",", vehIDs) & ") "
                End If

                ' -1 stands for "this table has no such dimension", so the loop below still runs
                ' once. When the column does exist, the -1 pass is skipped by Continue For.
                Dim selecedEmiss = {-1S}
                If curTab.Columns.Contains("EMISSION_ID") Then
                    ' Every emission type is exported, plus the &H7FFF marker, which yields a
                    ' total sheet summed over all emissions.
                    selecedEmiss = CType([Enum].GetValues(GetType(EMISSIONS)), EMISSIONS())
                    FUNCS.array_insert(selecedEmiss, CType(&H7FFFS, EMISSIONS))
                End If

                Dim evapIds = {-1S}
                If curTab.Columns.Contains("EVAP_ID") Then
                    evapIds = CType([Enum].GetValues(GetType(EVAPS)), EVAPS())
                End If

                Dim pollsToExport = {-1S}
                If curTab.Columns.Contains("POLLUTANT_ID") Then
                    pollsToExport = _exportPols
                End If

                ' DefaultIfEmpty gives an empty pollutant array one -1 pass, which is then skipped
                ' if the table has POLLUTANT_ID.
                For Each seltedPoll As Short In pollsToExport.DefaultIfEmpty(-1S)

                    Dim pollLike = ""
                    Dim pollName = ""
                    If seltedPoll > -1 Then
                        pollLike = " AND POLLUTANT_ID = " & seltedPoll & " "
                        ' The pollutant's NAME from tA_POLLUTANT, used only to build the sheet
                        ' name.
                        pollName = BASE.tA_POLLUTANT.Rows.Find({seltedPoll})("NAME")
                    Else
                        If curTab.Columns.Contains("POLLUTANT_ID") Then Continue For
                    End If

                    For Each emis As EMISSIONS In selecedEmiss
                        ' This filter also applies to the &H7FFF total marker, since it is greater
                        ' than -1.
                        If emis > -1 AndAlso _emisionsUsed IsNot Nothing Then
                            If _emisionsUsed.Contains(emis) = False Then
                                Continue For
                            End If
                        End If
                        Dim emisLike = ""
                        Dim emisName = ""
                        If emis > -1 Then
                            ' For the total marker no EMISSION_ID filter is added, and EMISSION_ID
                            ' is left out of the grouping below, so the values are summed across
                            ' emissions.
                            If emis < CType(&H7FFFS, EMISSIONS) Then
                                emisLike = " AND EMISSION_ID = " & CType(emis, Short) & " "
                                emisName = BASE.tA_EMISSION.Rows.Find({emis})("NAME")
                            Else
                                emisName = "TOTAL"
                            End If
                        Else
                            If curTab.Columns.Contains("EMISSION_ID") Then Continue For
                        End If

                        For Each evap As EVAPS In evapIds
                            Dim evalpLike = ""
                            If evap > -1 Then
                                evalpLike = " AND EVAP_ID = " & evap & " "
                            Else
                                If curTab.Columns.Contains("EVAP_ID") Then Continue For
                            End If

                            ' Builds a keysTable filter from the chosen dimension values, counted
                            ' on the last column added. For example, emission 2 with pollutant 3
                            ' counts POLLUTANT_ID under "EMISSION_ID = 2 AND POLLUTANT_ID = 3",
                            ' and a count of zero skips the combination. MONTH_ID is checked only
                            ' for month 1.
                            Dim uniqueCheckCol = ""
                            Dim uniqueCheck As Object() = {}

                            If emis > -1 Then
                                If emis < CType(&H7FFFS, EMISSIONS) Then
                                    FUNCS.array_insert(uniqueCheck, "EMISSION_ID = " & CType(emis, Short))
                                    uniqueCheckCol = "EMISSION_ID"
                                End If
                            End If

                            If evap > -1 Then
                                FUNCS.array_insert(uniqueCheck, "EVAP_ID = " & CType(evap, Short))
                                uniqueCheckCol = "EVAP_ID"
                            End If

                            If seltedPoll > -1 Then
                                FUNCS.array_insert(uniqueCheck, "POLLUTANT_ID = " & CType(seltedPoll, Short))
                                uniqueCheckCol = "POLLUTANT_ID"
                            End If

                            If curTab.Columns.Contains("MONTH_ID") Then
                                FUNCS.array_insert(uniqueCheck, "MONTH_ID = " & 1)
                                uniqueCheckCol = "MONTH_ID"
                            End If

                            If uniqueCheck.Length > 0 Then
                                If Convert.ToInt32(keysTable.Compute("COUNT(" & uniqueCheckCol & ")", String.Join(" AND ", uniqueCheck))) = 0 Then
                                    'no data
                                    Continue For
                                End If
                            End If

                            ' Each column that isn't a year, primary-key or order column becomes a
                            ' candidate sheet for the current combination.
                            For Each baseCol As System.Data.DataColumn In curTab.Columns
                                Dim curCol = New COLUMN(baseCol, False)
                                If curCol.IS_YEAR OrElse curCol.IS_PRIMARY OrElse curCol.IS_ORDER Then Continue For

                                Dim modesColsEmis As String() = {}
                                Dim modesColsProj As String() = {}
                                Dim modesCases As String() = {}
                                Dim modeColPref = ""

                                ' Peak-type columns get one column per mode and year. The mode
                                ' names come from dropping the first three characters of the
                                ' column name and prefixing PK_, R_ or H_; for example, "ABC_FC"
                                ' gives [PK_FC], [R_FC] and [H_FC]. NONE is excluded, OFF_PEAK is
                                ' ordered as if it had NONE's value, and the &H7FFF total comes
                                ' last, adding up the COALESCEd modes listed before it.
                                If curCol.IS_PEAK Then
                                    Dim sumCols As New List(Of String)
                                    For Each m As MODES In CType([Enum].GetValues(GetType(MODES)), MODES()).Where(Function(z) z.Equals(MODES.NONE) = False).OrderBy(Function(x) CInt(If(x.Equals(MODES.OFF_PEAK), MODES.NONE, x))).Concat({CType(&H7FFFS, MODES)})
                                        Dim colMod = ""
                                        Dim colName = ""
                                        Select Case m
                                            Case MODES.OFF_PEAK
                                                colMod = "[" & curCol.ColumnName & "]"
                                                colName = "_OP"
                                                sumCols.Add("COALESCE(" & colMod & ",0)")
                                            Case MODES.PEAK
                                                colMod = "[PK_" & curCol.ColumnName.Substring(3, curCol.ColumnName.Length - 3) & "]"
                                                colName = "_PK"
                                                sumCols.Add("COALESCE(" & colMod & ",0)")
                                            Case MODES.RURAL
                                                colMod = "[R_" & curCol.ColumnName.Substring(3, curCol.ColumnName.Length - 3) & "]"
                                                colName = "_R"
                                                sumCols.Add("COALESCE(" & colMod & ",0)")
                                            Case MODES.HIGHWAY
                                                colMod = "[H_" & curCol.ColumnName.Substring(3, curCol.ColumnName.Length - 3) & "]"
                                                colName = "_H"
                                                sumCols.Add("COALESCE(" & colMod & ",0)")
                                            Case CType(&H7FFFS, MODES)
                                                colMod = String.Join(" + ", sumCols)
                                                colName = "_T"
                                        End Select

                                        ' A mode left out of _modesUsed gets no columns of its
                                        ' own, but its expression was already added to sumCols, so
                                        ' the total still includes it.
                                        If _modesUsed IsNot Nothing AndAlso _modesUsed.Contains(m) = False Then
                                            colMod = String.Empty 'not in export
                                        End If

                                        If String.IsNullOrEmpty(colMod) = False Then

                                            ' Column names are year plus mode suffix in YEAR run
                                            ' mode, and the tD_YEAR LABEL plus suffix otherwise,
                                            ' falling back to the year when no tD_YEAR row exists.
                                            ' For example, 2020 with "_PK" gives "2020_PK".
                                            For Each yr As Short In _yearsUsed
                                                If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Then
                                                    FUNCS.array_insert(modesColsEmis, yr & colName)
                                                    FUNCS.array_insert(modesColsProj, "SUM(CASE WHEN [YEAR] = " & yr & " THEN " & colMod & " END) AS [" & yr & colName & "]")
                                                    FUNCS.array_insert(modesCases, colName)
                                                Else
                                                    Dim yr_ = PROJECT.tD_YEAR.Rows.Find({yr})
                                                    If yr_ IsNot Nothing Then
                                                        Dim newCol = yr_("LABEL").ToString
                                                        FUNCS.array_insert(modesColsEmis, newCol & colName)
                                                        FUNCS.array_insert(modesColsProj, "SUM(CASE WHEN [YEAR] = " & yr & " THEN " & colMod & " END) AS [" & newCol & colName & "]")
                                                        FUNCS.array_insert(modesCases, colName)
                                                    Else
                                                        FUNCS.array_insert(modesColsEmis, yr & colName)
                                                        FUNCS.array_insert(modesColsProj, "SUM(CASE WHEN [YEAR] = " & yr & " THEN " & colMod & " END) AS [" & yr & colName & "]")
                                                        FUNCS.array_insert(modesCases, colName)
                                                    End If
                                                End If

                                            Next
                                        End If
                                    Next

                                Else
                                    ' Plain columns get no suffix, so each year column is named
                                    ' just by its year or label.
                                    Dim colMod = ""
                                    modeColPref = ""
                                    colMod = "[" & curCol.ColumnName & "]"

                                    For Each yr As Short In _yearsUsed
                                        If PROJECT.properties.RUN_MODE = RUN_MODE.YEAR Then
                                            FUNCS.array_insert(modesColsEmis, yr & modeColPref)
                                            FUNCS.array_insert(modesColsProj, "SUM(CASE WHEN [YEAR] = " & yr & " THEN " & colMod & " END) AS [" & yr & modeColPref & "]")
                                            FUNCS.array_insert(modesCases, modeColPref)
                                        Else
                                            Dim yr_ = PROJECT.tD_YEAR.Rows.Find({yr})
                                            If yr_ IsNot Nothing Then
                                                Dim newCol = CStr(yr_("LABEL"))
                                                FUNCS.array_insert(modesColsEmis, newCol & modeColPref)
                                                FUNCS.array_insert(modesColsProj, "SUM(CASE WHEN [YEAR] = " & yr & " THEN " & colMod & " END) AS [" & newCol & modeColPref & "]")
                                                FUNCS.array_insert(modesCases, modeColPref)
                                            Else
                                                FUNCS.array_insert(modesColsEmis, yr & modeColPref)
                                                FUNCS.array_insert(modesColsProj, "SUM(CASE WHEN [YEAR] = " & yr & " THEN " & colMod & " END) AS [" & yr & modeColPref & "]")
                                                FUNCS.array_insert(modesCases, modeColPref)
                                            End If
                                        End If

                                    Next

                                End If

                                ' EMISSION_ID is dropped from the selected, ordered and grouped
                                ' keys whenever emisLike is empty, which happens for the total
                                ' marker and for tables without emissions. Dropping it lets GROUP
                                ' BY sum the emission rows. Each remaining key also gets a NULL
                                ' _ORDER column.
                                base_table = DATA_BASE.get_datatable("SELECT " &
                                                                     String.Join(",",
                                                                            curTab.PrimaryKey.Where(Function(c) Not (String.IsNullOrEmpty(emisLike) AndAlso c.ColumnName.Equals("EMISSION_ID"))).Select(Function(c) "[" & c.ColumnName & "]")) &
                                                                            "," & String.Join(",", modesColsProj) &
                                                                            "," & String.Join(",",
                                                                            curTab.PrimaryKey.Where(Function(c) Not (String.IsNullOrEmpty(emisLike) AndAlso c.ColumnName.Equals("EMISSION_ID"))).Select(Function(c) "CONVERT(SMALLINT, NULL) AS [" & c.ColumnName & "_ORDER]")) &
                                                                            " FROM " & curTab.TableName &
                                                                            " WHERE " & yearWhere &
                                                                            vehsWhere & evalpLike & emisLike & pollLike &
                                                                            " GROUP BY " & String.Join(",",
                                                                            curTab.PrimaryKey.Where(Function(c) Not (String.IsNullOrEmpty(emisLike) AndAlso c.ColumnName.Equals("EMISSION_ID"))).Select(Function(c) "[" & c.ColumnName & "]")), PROJECT.sqlce_con, curTab.TableName, Nothing, False)

                                ' An empty result for a peak-type column ends this table's column
                                ' loop for the current combination; an empty result for another
                                ' column skips only that column.
                                If base_table.Rows.Count = 0 AndAlso curCol.IS_PEAK = True Then
                                    'no peaks results
                                    Exit For
                                ElseIf base_table.Rows.Count = 0 Then
                                    Continue For
                                End If

                                filter_string = "1=1" & vehsWhere & evalpLike & pollLike

                                ' A total sheet has no EMISSION_ID, so it gets a constant "Total"
                                ' expression column instead, placed at the ordinal of POLLUTANT_ID
                                ' or, failing that, of NMVOC_ID.
                                If emis.Equals(CType(&H7FFFS, EMISSIONS)) Then
                                    Dim totCol = base_table.Columns.Add("Emission", GetType(String), "'Total'")
                                    If base_table.Columns.Contains("POLLUTANT_ID") Then
                                        totCol.SetOrdinal(base_table.Columns("POLLUTANT_ID").Ordinal)
                                    ElseIf base_table.Columns.Contains("NMVOC_ID") Then
                                        totCol.SetOrdinal(base_table.Columns("NMVOC_ID").Ordinal)
                                    End If

                                    totCol.ExtendedProperties.Add("EXPORT", True)
                                End If

                                ' Only the generated year columns are flagged for export;
                                ' percentage columns also carry IS_PERC.
                                For Each yrColEmis In modesColsEmis
                                    base_table.Columns(yrColEmis.ToString).ExtendedProperties.Add("EXPORT", True)
                                    If curCol.IS_PERC Then base_table.Columns(yrColEmis.ToString).ExtendedProperties.Add("IS_PERC", True)
                                Next

                                base_table.PrimaryKey = curTab.PrimaryKey.Where(Function(c) Not (String.IsNullOrEmpty(emisLike) AndAlso c.ColumnName.Equals("EMISSION_ID"))).Select(Function(c) base_table.Columns(c.ColumnName)).ToArray

                                For Each orderCol In curTab.PrimaryKey.Where(Function(c) Not (String.IsNullOrEmpty(emisLike) AndAlso c.ColumnName.Equals("EMISSION_ID"))).Select(Function(c) c.ColumnName)
                                    base_table.Columns(orderCol & "_ORDER").DataType = GetType(Short)
                                    base_table.Columns(orderCol & "_ORDER").ExtendedProperties.Add("IS_ORDER", True)
                                Next

                                ' For vehicle tables other than NMVOC, every exported vehicle id
                                ' missing from the result gets a row. Its other key values are
                                ' copied from the first row, which exists because empty results
                                ' were skipped above.
                                Dim allVehIDs = vehIDs
                                If curTab.Columns.Contains("VEH_ID") AndAlso curTab IsNot PROJECT.tH_NMVOC AndAlso curTab IsNot PROJECT.tH_NMVOC_TOTAL Then
                                    base_table.BeginLoadData()
                                    For Each r As System.Data.DataRow In base_table.Rows
                                        If allVehIDs.Contains(r("VEH_ID")) Then FUNCS.array_remove(allVehIDs, r("VEH_ID"))
                                    Next
                                    For Each vehId_missing In allVehIDs
                                        Dim _missingRow = base_table.NewRow
                                        _missingRow("VEH_ID") = vehId_missing
                                        For Each pkCol In base_table.PrimaryKey.Where(Function(x) x IsNot base_table.Columns("VEH_ID"))
                                            _missingRow(pkCol) = base_table.Rows(0)(pkCol)
                                        Next
                                        base_table.Rows.Add(_missingRow)
                                    Next
                                    base_table.EndLoadData()
                                End If

                                Dim _sortSpec = New sorting(base_table)
                                _sortSpec.add_order_values()
                                _sortSpec = Nothing

                                ' Builds the sheet name, then adds its SHEETS row with the
                                ' matching unit. The name is cleaned by FUNCS.clear_sheet_name
                                ' before use.
                                sheet_name = ""

                                If _exportType = EXPORT_TYPE.FACTORS Then
                                    ' Factor sheet names drop the F_CF_, F_EF_ and _FINAL parts,
                                    ' then add an evaporation code, a CON or UN part taken from
                                    ' the column name's first segment, and the shortened pollutant
                                    ' name. For example, F_EF_HOT_FINAL with pollutant "NOx" gives
                                    ' "HOT_NOx".
                                    sheet_name &= curTab.TableName.Replace("F_CF_", "").Replace("F_EF_", "").Replace("_FINAL", "")
                                    If evap > -1 Then
                                        Select Case evap
                                            Case EVAPS.diurnal : sheet_name &= "_DRN"
                                            Case EVAPS.warm_soak_carb : sheet_name &= "_WSC"
                                            Case EVAPS.hot_soak_carb : sheet_name &= "_HSC"
                                            Case EVAPS.hot_soak_fi : sheet_name &= "_HSF"
                                            Case EVAPS.warm_running_losses_carb : sheet_name &= "_WRLC"
                                            Case EVAPS.hot_running_losses_carb : sheet_name &= "_HRLC"
                                            Case EVAPS.hot_running_losses_fi : sheet_name &= "_HRLF"
                                        End Select

                                        Select Case curCol.ColumnName.Split("_")(0)
                                            Case "CONT" : sheet_name &= "_CON"
                                            Case "UNCONT" : sheet_name &= "_UN"
                                        End Select
                                    End If

                                    If seltedPoll > -1 Then sheet_name &= "_" & pollName.Replace("EXHAUST", "EX").Replace("FC", "EC")

                                    ' The unit follows the evaporation type. Tables without
                                    ' EVAP_ID carry -1 and fall to Case Else, where pollutant 5 on
                                    ' a sheet whose name contains HOT gets [MJ/km] and everything
                                    ' else takes the column's own unit.
                                    Select Case evap
                                        Case EVAPS.diurnal : _exportTableSheets.Rows.Add(FUNCS.clear_sheet_name(sheet_name), "[g/day]")
                                        Case EVAPS.warm_soak_carb, EVAPS.hot_soak_carb, EVAPS.hot_soak_fi : _exportTableSheets.Rows.Add(FUNCS.clear_sheet_name(sheet_name), "[g/procedure]")
                                        Case EVAPS.warm_running_losses_carb, EVAPS.hot_running_losses_carb, EVAPS.hot_running_losses_fi : _exportTableSheets.Rows.Add(FUNCS.clear_sheet_name(sheet_name), "[g/trip]")
                                        Case Else
                                            'parent evap is selected 
                                            If seltedPoll = 5 And sheet_name.Contains("HOT") Then

                                                _exportTableSheets.Rows.Add(FUNCS.clear_sheet_name(sheet_name), "[MJ/km]")
                                            Else
                                                _exportTableSheets.Rows.Add(FUNCS.clear_sheet_name(sheet_name), curCol.get_unit())
                                            End If

                                    End Select
                                ElseIf _exportType = EXPORT_TYPE.EMISSIONS Or _exportType = EXPORT_TYPE.ENERGY_BREAKDOWN Then

                                    ' Emissions sheet names are the uppercased pollutant name with
                                    ' "(EXHAUST)" shortened to EX, then NMVOCSPEC_ for the NMVOC
                                    ' tables, then the emission name with EVAPORATION shortened.
                                    ' For example, "CO" with "Hot" gives "CO_HOT".
                                    If seltedPoll > -1 Then sheet_name &= pollName.ToUpper.Replace("(EXHAUST)", "EX") & "_"

                                    If curTab Is PROJECT.tH_NMVOC OrElse curTab Is PROJECT.tH_NMVOC_TOTAL Then
                                        sheet_name &= "NMVOCSPEC" & "_"
                                    End If

                                    sheet_name &= emisName.ToUpper.Replace("EVAPORATION", "EVAP")

                                    ' Pollutant 5 is given in [TJ], and pollutant 13 or any
                                    ' POLLUTANTS_HEAVY value in [kg]; all others use the column's
                                    ' unit.
                                    If seltedPoll = 5 Then
                                        _exportTableSheets.Rows.Add(FUNCS.clear_sheet_name(sheet_name), "[TJ]")
                                    ElseIf seltedPoll = 13 OrElse Array.IndexOf(allPols, CType(seltedPoll, POLLUTANTS_HEAVY)) > -1 Then
                                        _exportTableSheets.Rows.Add(FUNCS.clear_sheet_name(sheet_name), "[kg]")
                                    Else
                                        _exportTableSheets.Rows.Add(FUNCS.clear_sheet_name(sheet_name), curCol.get_unit())
                                    End If

                                    ' Bifuel values are combined by the helper before
                                    ' AcceptChanges, so the sheet reflects the combined rows.
                                    Call bifuelHelper.SumBifuelsValues(base_table)


                                End If
                                base_table.AcceptChanges()

                                ' Factor tables get a project-side table read from the matching
                                ' "G_" table, grouped by the table's full primary key; result
                                ' tables get none.
                                If curTab.DataSet Is PROJECT.tF_DATASET Then
                                    proj_table = DATA_BASE.get_datatable("SELECT " &
                                                                         String.Join(",", curTab.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]")) &
                                                                         "," & String.Join(",", modesColsProj) & " FROM " & "G_" & curTab.TableName.Substring(2) &
                                                                         " WHERE " & yearWhere & vehsWhere & emisLike & evalpLike & pollLike &
                                                                         " GROUP BY " & String.Join(",", curTab.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]")), PROJECT.sqlce_con, "G_" & curTab.TableName.Substring(2), Nothing, False)
                                    proj_table.PrimaryKey = curTab.PrimaryKey.Select(Function(c) proj_table.Columns(c.ColumnName)).ToArray
                                    proj_table.AcceptChanges()
                                Else
                                    proj_table = Nothing
                                End If

                                ' As in the input branch, the current base_table, proj_table,
                                ' sheet_name and filter_string are all set before this call.
                                exportTab.Tables.Add(table_used(True))

                                ' The timing entry is keyed by the cleaned sheet name; ts_start is
                                ' reset so the next entry times only the next sheet.
                                ts_diff.Add(FUNCS.clear_sheet_name(sheet_name), (Now - ts_start).TotalMilliseconds)
                                ts_start = Now

                                If VARS.backworker.CancellationPending Then
                                    e.Cancel = True
                                    Exit Sub
                                End If
                                ' After a peak-type column's sheet, which already covers all its
                                ' modes, the remaining columns of this table are not visited for
                                ' the current combination.
                                If curCol.IS_PEAK Then Exit For
                            Next
                        Next
                    Next
                Next

            Next

            ' The SHEETS index is appended last here too, after every data sheet.
            sheet_name = _exportTableSheets.TableName
            _exportTableSheets.AcceptChanges()
            base_table = _exportTableSheets
            proj_table = Nothing
            exportTab.Tables.Add(table_used(True))
        End If

        Dim _exp As exporter_base = Nothing
        ' The output format follows file_type_table: the xlsx exporter for EXCEL_2010 and the xls
        ' exporter for EXCEL_2003. Either writes the whole DataSet to the temporary path.
        Select Case file_type_table
            Case EXPORT_TABLE_TYPE.EXCEL_2010
                _exp = New exporter_xlsx(exportTab, file_path_used)
            Case EXPORT_TABLE_TYPE.EXCEL_2003
                _exp = New exporter_xls(exportTab, file_path_used)
        End Select

        _exp.to_data()

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If


        ' The existing target is deleted first, and a failed delete is reported as the file being
        ' in use. The temporary file is then copied to the target path.
        If FILE_FOLD.file_delete(file_path) = False Then
            Throw New Exception("File is already used by another process.")
        End If

        FILE_FOLD.create_path_of_file(file_path, False)
        IO.File.Copy(file_path_used, file_path)
        ' The temporary file is deleted here after the copy, and again in BackworkerFinished,
        ' which covers the error and cancel paths.
        FILE_FOLD.file_delete(file_path_used)
        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If


        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' Set only after every stage has finished without cancellation.
        e.Result = True

    End Sub

    ''' <summary>
    ''' Runs after the worker in every outcome and first removes the temporary file. Errors are
    ''' logged and shown to the user. A cancelled run stops there, and a successful run remembers
    ''' file_path as the last used path.
    ''' </summary>
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)

        FILE_FOLD.file_delete(file_path_used)

        If e.Error IsNot Nothing Then
            ERROR_LOGGER.LOG(e.Error, "Export import file")
            ErrorMessage("Error while exporting import file.", e.Error)
        Else
            If e.Cancelled Then Exit Sub
            FUNCS.last_path = file_path
        End If
    End Sub


End Class
