Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Imports one sheet or CSV file into base_table, translating names to ids and vehicle name columns
''' to VEH_ID, then writes changed values into base_table and proj_table.
''' </summary>
Public Class worker_table_import
    Inherits worker_base_imp_exp


#Region "-- Worker fields --"

    Protected validator As validator

    Protected tB_VEHICLES_reverse As DataTable
    Protected tE_VEHICLES As DataTable

    Protected importer As importer_base

    Protected values_applied As Boolean

#End Region

#Region "-- Worker methods --"

    Public Sub New()
        MyBase.New("Importing", True, PROGRES_TYPE.IMPORT_TABLE, "")
        Me.importer = Nothing
    End Sub

    Public Sub New(msg As String, cancel As Boolean,
                   PROG_TYPE As PROGRES_TYPE,
                   Optional progress_path As String = "")

        MyBase.New(msg, cancel, PROG_TYPE, progress_path)
        Me.importer = Nothing
    End Sub

    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        Dim wk as DataTable = Nothing
        Me.values_applied = False

        Me.ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If
        ' Rejects an empty path and a name that is only the extension, such as ".xlsx".
        If Me.file_path = "" Or Path.GetFileName(me.file_path).tolower = "." & Me.ext Then
            Throw New worker_warning_error("Please select a proper filename.")
        End If
        If Not My.Computer.FileSystem.FileExists(Me.file_path) Then
            Throw New worker_warning_error("Cannot find selected file.")
        End If
        If Me.base_table Is Nothing Then
            Throw New worker_warning_error("No baseline table has been set.")
        End If
        If Me.proj_table Is Nothing Then
            Throw New worker_warning_error("No project table has been set.")
        End If
        ' After Year > Close the data forms stay open, but imported values have no year to go to.
        If PROJECT.active_year Is Nothing Then Throw New worker_warning_error("Please select a valid year.")

        ' The importer only reads this copy, never the selected file.
        Me.file_path_used = FILE_FOLD.get_rand_filename(Path.GetExtension(Me.file_path))
        File.Copy(Me.file_path, Me.file_path_used)
        ' Without an active year the save is skipped, but progress still advances by 3 per year
        ' table.
        If PROJECT.active_year IsNot Nothing Then SaveCurrentYear(e,True) Else Me.ProgVal += 3 * PROJECT.table_count_with_year

        Me.Filter_string = ""
        If Not Me.base_table Is BASE.tB_VEHICLES Then
            If Me.base_table.Columns.Contains("VEH_ID")
                Me.Filter_String &= "("
                Me.Filter_String &= PROJECT.vehicle_funcs.get_vehicle_filter("")
                Me.Filter_String &= ")"
            End If
        End If
        Dim TABLE = New TABLE(Me.base_table)
        ' Secondary bifuel vehicles are left out of the lookup unless the table shows bifuel
        ' vehicles.
        If Me.base_table.Columns.contains("VEH_ID") AndAlso Not TABLE.show_bifuel_vehs
            If Not string.IsNullOrEmpty(Me.Filter_string) Then Me.Filter_string &=  " AND "
            Me.Filter_string &= " (VEH_ID NOT IN(" & PROJECT.bifuel_funcs.get_ids_string(BIFUEL_TYPE.SECONDARY) & ")) "
        End If

        ' Prepaire table to use the reverse suiting with tB_VEHICLES for tables which doesn't containes VEH_ID but splited rows
        Me.prepaire_reverse_veh_table(TABLE)

        Me.validator = New validator(Me.base_table) 

        Select Case Me.file_type_table
            Case EXPORT_TABLE_TYPE.EXCEL_2010
                Me.importer = New importer_xlsx(Me.file_path_used, Me.sheet_name)

            Case EXPORT_TABLE_TYPE.EXCEL_2003
                Me.importer = New importer_xls(Me.file_path_used, Me.sheet_name)

            Case EXPORT_TABLE_TYPE.CSV
                Me.importer = New importer_csv(Me.file_path_used, Me.sheet_name)
        End Select
        

        importer.init()

        wk = Me.data_table_import()
        Me.ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Me.apply_values(wk)
        Me.values_applied = True
        Me.ProgVal += 1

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

    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)

        '# Dispose worker vars '#
        If Me.importer IsNot Nothing Then Me.importer.clear
        Me.importer = Nothing
        ' The temporary copy is deleted on error, cancel and success alike.
        FILE_FOLD.file_delete(Me.file_path_used)

        If e.Error IsNot Nothing Then

            ERROR_LOGGER.LOG(e.Error, "Import table")
            If TypeOf (e.Error) Is import_exception Then
                Dim ex As import_exception = e.Error
                Me.ErrorMessage("Error while importing." & vbCrLf & vbCrLf & "-- Error Location --" & vbCrLf & Me.cell_desc(ex), e.Error)

            Else
                Me.ErrorMessage("Error while importing.", e.Error)
            End If

            ' The project is still marked changed, because apply_values may have written rows
            ' before it threw.
            If PROJECT.active_year IsNot Nothing Then PROJECT.active_year.changed
            PROJECT.Changed

        ElseIf e.Cancelled Then
            If Me.values_applied Then
                If PROJECT.active_year IsNot Nothing Then PROJECT.active_year.changed
                PROJECT.Changed
            End If
            Exit Sub
        Else
            If PROJECT.active_year IsNot Nothing Then PROJECT.active_year.changed
            PROJECT.Changed
        End If
            
    End Sub

    ''' <summary>
    ''' Builds a vehicle lookup keyed on category, fuel label, 1_FUEL_ID, segment and euro, so a row
    ''' of translated names resolves to one VEH_ID. Setting the key throws if two filtered vehicles
    ''' share those five values. CopyToDataTable throws if the filter matches no vehicle.
    ''' </summary>
    Protected Sub prepaire_reverse_veh_table(TABLE As TABLE)

        If Me.base_table.Columns.Contains("VEH_ID") Then
            Me.tB_VEHICLES_reverse = BASE.tB_VEHICLES.Select(Me.filter_string).CopyToDataTable

            For Each row As Object In Me.tB_VEHICLES_reverse.Rows

                If TABLE.show_bifuel_vehs AndAlso Not PROJECT.bifuel_funcs.get_type(row) = BIFUEL_TYPE.NO Then
                    If PROJECT.bifuel_funcs.get_type(row) = BIFUEL_TYPE.SECONDARY Then
                        ' A secondary bifuel vehicle is matched through its second fuel, which the
                        ' sheet gives after the bifuel separator in the fuel label cell.
                        row("1_FUEL_ID") = row("2_FUEL_ID")
                    End If
                Else
                    ' -1 stands for "no second fuel". data_table_import puts the same -1 into the
                    ' key for a plain fuel label, so both sides must keep this value.
                    row("1_FUEL_ID") = -1
                End If
            Next

            Me.tB_VEHICLES_reverse.AcceptChanges
            ' The filter only serves this lookup and is cleared so it does not carry over.
            Me.filter_string = ""
            Me.tB_VEHICLES_reverse.PrimaryKey = New DataColumn(){Me.tB_VEHICLES_reverse.Columns("CATEGORY_ID"),
                                                                Me.tB_VEHICLES_reverse.Columns("FUEL_LABEL_ID"),
                                                                Me.tB_VEHICLES_reverse.Columns("1_FUEL_ID"),
                                                                Me.tB_VEHICLES_reverse.Columns("SEGMENT_ID"),
                                                                Me.tB_VEHICLES_reverse.Columns("EURO_ID")}

            Me.tB_VEHICLES_reverse.AcceptChanges

        Else
            ' Without VEH_ID the lookup is an empty copy with no key, so PrimaryKey.Length is 0.
            Me.tB_VEHICLES_reverse = BASE.tB_VEHICLES.Clone

        End If

    End Sub

    Private Function cell_desc(import_exception As import_exception) As String
        Dim desc As String = ""

        If import_exception.file_type_table = EXPORT_TABLE_TYPE.CSV Then

            desc &= "Row : " & import_exception.row
            desc &= IIf(import_exception.col > -1, vbCrLf & "Column : " & import_exception.col, "")

        Else
            desc &= "Sheet : " & import_exception.sheet_name & vbCrLf
            ' col is -1 for row-level errors, which have no cell.
            If import_exception.col > -1 Then
                desc &= "Cell : " & Me.col_to_letter(import_exception.col) & import_exception.row
            Else
                desc &= "Row : " & import_exception.row
            End If

        End If

        Return desc
    End Function

    ''' <summary>
    ''' Turns a 1-based column number into sheet letters: 1 is A, 26 is Z, 27 is AA. For 28, (28 -
    ''' 1) Mod 26 = 1 gives B, then div = 1 gives A, so the result is "AB". A value of 0 or less
    ''' returns an empty string.
    ''' </summary>
    Private Function col_to_letter(ByVal colIndex As Integer) As String
        Dim div As Integer = colIndex
        Dim modnum As Integer
        Dim colLetters As String = String.Empty

        While div > 0
            ' Subtracting 1 before Mod gives a base-26 count without a zero digit.
            modnum = (div - 1) Mod 26
            colLetters = Chr(65 + modnum) & colLetters
            div = CInt((div - modnum) \ 26)
        End While
        Return colLetters.ToUpper
    End Function

    ''' <summary>
    ''' Returns one row per usable sheet row, with ids translated and values validated. ROW_INDEX
    ''' keeps the sheet row for error reports.
    ''' </summary>
    Protected Function data_table_import(Optional years_used As Short() = Nothing) As DataTable

        '# Result wk DataTable '#
        Dim wk As DataTable

        '# Import table '#
        Dim import_table As DataTable

        '# Iterators '#
        Dim row As DataRow
        Dim sub_row As DataRow

        '# E/B columns limits '#
        Dim col1 As DataColumn
        Dim col2 As DataColumn

        '# Primary key array for get row from table 
        Dim key() As Object = Nothing

        '# Dictionaries for translate import table values 
        Dim dictionaries As New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Short))
        Dim dictionary As Generic.Dictionary(Of String, Short)

        '# Beeing used iterators '#
        Dim col_i As Integer
        Dim import_col As String
        Dim col_index As Integer

        '# Primary key columns counter '#
        Dim prim_index As Integer

        '# Years index '#
        Dim yr_i As Integer

        '# Beeing used years '#
        Dim years As Hashtable = Nothing
        Dim year As Short

        '# Import table column value 
        Dim value As Object

        '# Validate value 
        Dim new_value As Object = Nothing

        '# Row index '#
        Dim row_index As Integer

        '# Import row values 
        Dim values As String

        '# Other worker variables '#
        Dim error_2d As System.Exception = Nothing
        Dim bal_est_combo As DevExpress.XtraEditors.LookUpEdit = Nothing

        Dim bif_str() As String

        Dim type_coder As New export_import_coder

        '# Result import table '#

        Dim table As New TABLE(Me.base_table)

        wk = Me.base_table.Clone

        If wk.Columns.Contains("VEH_ID")
            If wk.Columns("VEH_ID").Ordinal <> 0
                ' Column ordinals double as sheet column indexes, so VEH_ID has to sit at ordinal
                ' 0, where its name columns start in the sheet.
                wk.Columns("VEH_ID").SetOrdinal(0)
            End If
        End If
            
        Try

            If wk.ExtendedProperties.ContainsKey("COL_NAME") Then wk.TableName = wk.ExtendedProperties("COL_NAME")
            ' The key is dropped first because a key column cannot be set to allow nulls below.
            wk.PrimaryKey = New DataColumn(-1) {}

            '# Add value & tech columns in table '#
            Dim col_proj As COLUMN
            For Each col2 In Me.base_table.Columns

                col_proj = New COLUMN(col2, True)

                If col2.ExtendedProperties.ContainsKey("EXPORT_ID") Then wk.Columns(col2.ColumnName).DataType = GetType(Short)

                If col_proj.IS_VALUE AndAlso Not col_proj.IS_IMPORTED Then
                    wk.Columns.Remove(col2.ColumnName)
                Else
                    wk.Columns(col2.ColumnName).ExtendedProperties.CopyPropertiesFrom(col2.ExtendedProperties)
                End If

            Next

            '# Remove value & tech columns in table '#
            For Each strCol As String In wk.Columns.Cast(Of Object).Select(Function(x) CType(x, DataColumn)).Where(Function(x) x.ExtendedProperties.ContainsKey("IS_ORDER") Or x.ColumnName.Equals("YEAR")).Select(Function(x) x.ColumnName).ToList
                wk.Columns.Remove(strCol)
            Next

            ' ROW_INDEX must stay the last column. A row is added to wk only when the loop reaches
            ' ordinal Count - 2, the last data column, so any Exit For before it drops the row
            ' without an error.
            wk.Columns.Add("ROW_INDEX", GetType(Integer))

            '# May be null 
            For col_i = wk.Columns.Count - 1 To 0 Step -1

                col_proj = New COLUMN(wk.Columns(col_i), False)
                wk.Columns(col_i).AllowDBNull = True

            Next

            '# Fill dictionaries for translate tables value '#
            For Each import_col In tB_VEHICLES_reverse.PrimaryKey.Select(Function(x) x.ColumnName).Union(base_table.Columns.Cast(Of Object).Select(Function(x) CType(x, DataColumn)).Select(Function(x) x.ColumnName))
                Dim col_proj_str As New COLUMN(import_col, True)
                If Not col_proj_str.IS_VEH_ID AndAlso (col_proj_str.IS_ID OrElse col_proj_str.IS_VEH_COL) Then
                    import_table = col_proj_str.get_table_id

                    '# Create dictionary '#
                    dictionary = New Generic.Dictionary(Of String, Short)
                    For Each row In import_table.Rows

                        ' Dictionary.Add throws on a repeated NAME, so names in each id table must
                        ' be unique.
                        dictionary.Add(row("NAME"), row(import_table.PrimaryKey(0)))

                    Next

                    '# Add to dictionaries list if not already there (to avoid creating 2 times a dictionary for a same field) '#
                    If Not dictionaries.ContainsKey(import_col) Then dictionaries.Add(import_col, dictionary)

                End If

            Next

            '# Import table values 
            Me.importer.select_sheet(Me.sheet_name)

            '# Not found sheet name case (for ods only) return no affected table '#
            If Not Me.importer.exists Then
                ' A missing sheet returns the empty wk, so nothing is applied.
                Return wk
            Else
                Me.sheet_name = Me.importer.sheet_name
            End If

            If VARS.backworker.CancellationPending Then Return wk

            If years_used IsNot Nothing Then

                '# Year columns 
                Me.importer.row(If(TypeOf Me.importer Is importer_xls, 0, 1))

                years = New Hashtable
                For Each year In years_used
                    years.Add(year, -1)
                    ' Year headers are searched only in the first years_used.Length + 101 cells of
                    ' row 1. A year outside them counts as absent and its column is dropped.
                    For yr_i = 0 To years_used.Length + 100
                        If Me.importer.cell_str(yr_i).Equals(type_coder.codeYear(year)) Then

                            years(year) = yr_i
                            Exit For
                        End If
                    Next

                    If years(year) = -1 Then

                        years.Remove(year)

                        If wk.Columns.Contains(type_coder.codeYear(year))
                            wk.Columns.Remove(type_coder.codeYear(year))
                        End If

                    End If

                Next

            End If

            ' If years were asked for and none were found, no rows are read and wk comes back
            ' empty.
            If years_used Is Nothing OrElse years.Count > 0 Then

                '# Loop cells '#
                For row_index = 1 To Me.importer.count_rows

                    '# Skip if only one primary in table (Year), except for Year table import '#
                    If row_index = 1 AndAlso Not (Me.base_table.PrimaryKey.Length > 0) Then Continue For

                    '# Current import row (skip if null) '#
                    If Not Me.importer.row(row_index) Is Nothing Then

                        '# Init worker vars '#

                        '# Result combined key for get result single row and years rows 
                        key = Nothing

                        '# Initial sub row for result base table and add cells from it 
                        sub_row = Nothing

                        '# Current table row '#
                        row = wk.NewRow
                        row("ROW_INDEX") = row_index

                        prim_index = 0

                        For Each col1 In wk.Columns.Cast(Of Object).Select(Function(x) CType(x, DataColumn)).Where(Function(x) Not (x Is wk.Columns("ROW_INDEX")))

                            If col1.ExtendedProperties.ContainsKey("COL_NAME") Then
                                col_proj = New COLUMN(col1.ExtendedProperties("COL_NAME").ToString, False)
                            Else
                                col_proj = New COLUMN(col1, False)
                            End If

                            If col_proj.IS_VEH_ID Then

                                For Each import_col In col_proj.veh_cols

                                    '# Add table value from import cell on index of beeing used table columns '#
                                    col_index = col1.Ordinal + Array.IndexOf(col_proj.veh_cols, import_col)
                                    value = Me.importer.cell_obj(col_index)
                                    values = Me.importer.cell_str(col_index)

                                    If key Is Nothing Then ReDim key(-1)

                                    If table.show_bifuel_vehs AndAlso import_col.Equals("FUEL_LABEL_ID") Then
                                        ' In the bifuel view a fuel label cell may hold the label,
                                        ' the bifuel separator, then a fuel. Only the label part
                                        ' is looked up here.
                                        bif_str = values.Split(New String() {PROJECT.bifuel_funcs.BifuelSeparator}, StringSplitOptions.None)
                                        values = bif_str(0)
                                    Else
                                        ReDim bif_str(-1)
                                    End If

                                    If dictionaries(import_col).ContainsKey(values) Then
                                        '# Add single element to key if possible '#
                                    Else
                                        ' An unknown name leaves the key short, so Find never
                                        ' runs, sub_row stays Nothing and the row is dropped at
                                        ' the Exit For below.
                                        Continue For
                                    End If

                                    FUNCS.array_insert(key, dictionaries(import_col)(values))

                                    If import_col.Equals("FUEL_LABEL_ID") Then

                                        If table.show_bifuel_vehs = False OrElse bif_str.Length = 1 Then
                                            FUNCS.array_insert(key, -1)
                                        Else
                                            ' An unknown second fuel also leaves the key short, so
                                            ' the row is dropped.
                                            If dictionaries("1_FUEL_ID").ContainsKey(bif_str(1)) Then
                                                FUNCS.array_insert(key, dictionaries("1_FUEL_ID")(bif_str(1)))
                                            End If

                                        End If
                                    End If


                                    '# Pass to the row if all key elements are added '#
                                    If key.Length = Me.tB_VEHICLES_reverse.PrimaryKey.Length Then
                                        sub_row = Me.tB_VEHICLES_reverse.Rows.Find(key)

                                        '# Find the proper vehicle 
                                        If sub_row IsNot Nothing AndAlso years_used Is Nothing Then
                                            '-- Check if the vehicle exists in the project --
                                            If Not PROJECT.tE_VEHICLES.Rows.Find(New Object() {sub_row("VEH_ID")}) Is Nothing Then
                                            Else
                                                sub_row = Nothing
                                            End If

                                        End If

                                    End If


                                Next

                                '# Empty key 
                                key = Nothing

                                If Not sub_row Is Nothing Then
                                    '# Add row value on cell = column of table and cell 
                                    row(col_proj.ColumnName) = sub_row(col_proj.ColumnName)
                                    '# Continue to exit condition search '#
                                    Continue For
                                Else

                                    '# Exit condition if key element not found '#
                                    Exit For

                                End If

                            ElseIf years_used Is Nothing OrElse Me.base_table.PrimaryKey.contains(Me.base_table.Columns(col1.ColumnName)) Then

                                ' VEH_ID spans veh_cols.Length sheet columns, plus
                                ' tech_cols.Length when techs are shown, so every later column
                                ' shifts right. With 4 veh_cols and 2 tech columns, ordinal 1
                                ' reads sheet column 1 + 3 + 2 = 6 (zero-based).
                                col_index = col1.Ordinal + IIf(sub_row IsNot Nothing, col_proj.veh_cols.Length - 1, 0)
                                col_index += IIf(sub_row IsNot Nothing AndAlso table.show_techs, col_proj.tech_cols.Length, 0)

                            ElseIf Short.TryParse(type_coder.decodeYear(col1.ColumnName), year) Then
                                ' A year column in which the vehicle is absent gets the MinValue
                                ' marker. The row must be added here, because Continue For skips
                                ' the add at the end of the loop.
                                If sub_row IsNot Nothing AndAlso tE_VEHICLES.Rows.Find(New Object() {year, sub_row("VEH_ID")}) Is Nothing Then
                                    '# Error if veh years not absorve the common table 
                                    If col1.ExtendedProperties.ContainsKey("EXPORT_ID") Then
                                        row(col1.ColumnName) = Short.MinValue
                                    Else
                                        row(col1.ColumnName) = Double.MinValue
                                    End If


                                    If col1.Ordinal = wk.Columns.Count - 2 Then wk.Rows.Add(row)
                                    Continue For
                                Else
                                    col_index = years(year)
                                End If
                            Else
                                Continue For
                            End If

                            If col1.ExtendedProperties.ContainsKey("COL_INDEX") Then col1.ExtendedProperties.Add("COL_INDEX", col_index)

                            '# Validation values before insert 
                            value = Me.importer.cell_obj(col_index)
                            values = Me.importer.cell_str(col_index)

                             ' Cells holding "#N/I!" skip translation and validation and get
                             ' Short.MinValue or Double.MinValue, by column type.
                             If Not values.Equals("#N/I!") Then

                                    If dictionaries.ContainsKey(col_proj.ColumnName) Then
                                        dictionary = dictionaries(col_proj.ColumnName)

                                        '# Check if value is empty on cell exists primary key '#
                                        If String.IsNullOrEmpty(values) AndAlso base_table.primarykey.Contains(base_table.Columns(col_proj.ColumnName)) Then

                                            ' An empty key cell becomes -1. Once every key column
                                            ' has been empty, the row is dropped.
                                            value = -1
                                            prim_index += 1

                                            '# Return if reached to the last primary key column '#
                                            If Me.base_table.PrimaryKey.Length = prim_index Then Exit For

                                            '# Validate column value for existence on dictionary '#
                                        ElseIf dictionary.ContainsKey(values) Then
                                            value = dictionary(values)

                                        ElseIf Me.base_table.PrimaryKey.Contains(base_table.Columns(col_proj.ColumnName)) Then
                                            '# Not validate on primary key exists '#
                                            Exit For

                                        End If
                                    End If


                                    ' A name missing from a dictionary reaches the validator as
                                    ' the raw cell text. This cannot happen in a key column, where
                                    ' the row was already dropped.
                                    new_value = Me.validator.validate_cell(row, value, col_proj.ColumnName)

                                    ' validate_cell returns the error instead of throwing it.
                                    ' col_index + 1 makes the column 1-based for col_to_letter.
                                    If TypeOf new_value Is Exception Then Throw New import_exception(CType(new_value, Exception).Message, Me.file_type_table, Me.sheet_name, row_index, col_index + 1)

                                    row(col1.ColumnName) = new_value

                                Else
                                    If col1.ExtendedProperties.ContainsKey("EXPORT_ID") Then
                                        row(col1.ColumnName) = Short.MinValue
                                    Else
                                        row(col1.ColumnName) = Double.MinValue
                                    End If

                                End If


                            '# Add current row to result table '#
                            If col1.Ordinal = wk.Columns.Count - 2 Then wk.Rows.Add(row)

                        Next

                    End If

                Next

                error_2d = Nothing

            End If

        Catch ex As OutOfMemoryException
            Throw New OutOfMemoryException("Import file is too large to load.")
        Catch ex As System.Exception
            Throw ex
        End Try

        wk.AcceptChanges

        Return wk

    End Function

    ''' <summary>
    ''' Finds each imported row in base_table by its key, or takes the first row when the table has
    ''' no key. It then writes changed values and mirrors them into proj_table.
    ''' </summary>
    Private Sub apply_values(ByRef import_table As DataTable)

        Dim key() As Object = Nothing
        Dim row As DataRow
        Dim sub_row As DataRow, proj_row As DataRow
        Dim col_proj As COLUMN
        Dim col As DataColumn, colb As DataColumn
        Dim table As TABLE

        For Each row In import_table.Rows

            '# Add key value from imported unit (a row of import_table note##multiple rows) if it's possible '#
            key = base_table.PrimaryKey.Select(Function(x) row(x.ColumnName)).ToArray


            '# Find rows for keys '#
            If key.Length > 0 Then

                sub_row = base_table.Rows.Find(key)

                '# Find in first row if first key is Year or in only one row exists in table '#
            Else

                sub_row = base_table.Rows.Cast(Of DataRow).FirstOrDefault

            End If
 
            '# Apply imported rows '#
            If sub_row IsNot Nothing Then

                '# Apply only if there is no values that wrote manually and an imported value does not exist (for overwrite with duplicate values if exist for next writing execution)
                '# Apply also if there is a change of values
                For Each col In base_table.Columns


                    col_proj = New COLUMN(col, False)

                    If Not import_table.Columns.Contains(col_proj.ColumnName) Then Continue For

                    ' Later errors report the column caption in place of the sheet name.
                    Me.sheet_name = FUNCS.clear_sheet_name(col_proj.get_caption_full)

                    '# Write only if there is no values that wrote manually and an imported value does not exist (for overwrite with duplicate values if exist for next writing execution) or
                    '#                Apply if there is a change of values
                    If Not ((sub_row(col_proj.ColumnName) IsNot DBNull.Value AndAlso row(col_proj.ColumnName) IsNot DBNull.Value) OrElse
                    (sub_row(col_proj.ColumnName) Is DBNull.Value AndAlso row(col_proj.ColumnName) Is DBNull.Value)) OrElse
                    ((sub_row(col_proj.ColumnName) IsNot DBNull.Value AndAlso row(col_proj.ColumnName) IsNot DBNull.Value) AndAlso sub_row(col_proj.ColumnName) <> row(col_proj.ColumnName)) Then
                        ' This runs when exactly one side is DBNull, so an empty import also
                        ' clears a stored value, or when both are set and differ. Equal values are
                        ' left untouched.
                        sub_row(col_proj.ColumnName) = row(col_proj.ColumnName)
                        '# Add link on Writer and Base (for show imported data as "." on writer and also for write it on database) '#
                        If Me.proj_table IsNot Nothing AndAlso proj_table.Columns.Contains(col_proj.ColumnName) Then

                            If key.Length > 0 Then

                                ' proj_table is searched with base_table's key values, so both
                                ' tables must share that key.
                                proj_row = Me.proj_table.Rows.Find(key)

                            Else

                                proj_row = Me.proj_table.Rows.Cast(Of DataRow).FirstOrDefault

                            End If

                            '# Add row '#
                            If proj_row Is Nothing Then
                                ' A missing project row is created for the active year, with
                                ' base_table's key values.
                                proj_row = proj_table.NewRow
                                proj_row("YEAR") = PROJECT.active_year.year_ID
                                For Each colb In base_table.PrimaryKey
                                    proj_row(colb.ColumnName) = sub_row(colb.ColumnName)
                                Next
                                proj_table.Rows.Add(proj_row)
                            End If

                            '# Add value '#
                            proj_row(col_proj.ColumnName) = row(col_proj.ColumnName)

                        End If
                    End If
                Next

                '# Validation if is not a ROTable (CORRECTION Table has no extented properties) '#
                If Not Me.base_table Is BASE.tC_INPUT_CO2_CORRECTION Then
                    '# Validate  Caution: tC_INPUT_CO2_CORRECTION exists on imported database but has no columns, no validation needed or no correction table import implemented so far '#
                    If Not Me.validator.validate_row(sub_row) Then
                        Throw New import_exception(sub_row.RowError, Me.file_type_table, Me.sheet_name, row("ROW_INDEX"), -1)
                    End If
                End If

            End If

        Next

        If Not Me.base_table Is BASE.tC_INPUT_CO2_CORRECTION Then

            For Each row In import_table.Rows

                key = base_table.PrimaryKey.Select(Function(x) row(x.ColumnName)).ToArray
                '# Find rows for keys '#
                If key.Length > 0 Then
                    sub_row = base_table.Rows.Find(key)
                Else
                    '# Find in first row if first key is Year or in only one row exists in table '#
                    sub_row = base_table.Rows.Cast(Of DataRow).FirstOrDefault
                End If

                '# Validation if is not a ROTable (CORRECTION Table has no extented properties) '#
                If sub_row IsNot Nothing AndAlso Not Me.validator.validate_row(sub_row) Then
                    ' A second pass re-checks every matched row after all writes. The column -1
                    ' makes cell_desc report the row only.
                    Throw New import_exception(sub_row.RowError, Me.file_type_table, Me.sheet_name, row("ROW_INDEX"), -1)
                End If

            Next
        End If

        table = New TABLE(Me.base_table)
        ' Bifuel values are synced into proj_table only when bifuel vehicles are hidden.
        If Not table.show_bifuel_vehs Then PROJECT.bifuel_funcs.sync_bifuels_values(Me.proj_table)

    End Sub

#End Region

End Class
