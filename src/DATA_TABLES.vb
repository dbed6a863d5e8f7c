''' <summary>
''' Shared helpers that reshape and compare ADO.NET DataTables: grouping with aggregates, distinct
''' projection, pivoting, filtered copies, column subsetting, key-based merging and row removal.
''' group_by gets its group rows from distinct_vals, which scans sorted rows with fields_are_equal,
''' clone_row and set_last_values sharing one lastValues array, and then fills each aggregate with
''' DataTable.Compute. crosstab passes its result to sort, and get_columns_from_table reuses
''' merge_rows when the target table already exists in the source's DataSet. expression_cols_remove
''' and expression_cols_add work as a pair through the table's ExtendedProperties. group_by,
''' copy_to_datatable, datatable_copy_datatable and crosstab catch any exception and return Nothing,
''' so callers must test the result.
''' </summary>
Public NotInheritable Class DATA_TABLES

#Region "datatable functions"

    ''' <summary>
    ''' Returns one row per distinct combination of group_column values, plus one Double column per
    ''' aggregated column holding the chosen aggregate over the matching source rows. Any failure,
    ''' including one thrown by distinct_vals or Compute, returns Nothing.
    ''' </summary>
    Public Shared Function group_by(ByRef source_datatable As DataTable, group_column() As String, aggr_columns() As String, Optional action As AGGREGATES = AGGREGATES.SUM) As DataTable
        Try

            'Funciones de agregación
            'Sum() Avg() Min() Max() Count() StDev() Var()
            'http://sqlfiddle.com/#!3/f7233/2/0

            Dim select_string As String
            Dim dt_result As DataTable
            Dim dc_tmp_col As DataColumn
            Dim act_str As String

            ' act_str holds the aggregate keyword placed in the Compute expression; SUM is preset
            ' so a value matching no Case still yields a sum.
            act_str = "SUM"
            Select Case action
                Case AGGREGATES.SUM
                    act_str = "SUM"
                Case AGGREGATES.AVG
                    act_str = "AVG"
                Case AGGREGATES.MIN
                    act_str = "MIN"
                Case AGGREGATES.MAX
                    act_str = "MAX"
                Case AGGREGATES.COUNT
                    act_str = "COUNT"
                Case AGGREGATES.STDEV
                    act_str = "STDEV"
                Case AGGREGATES.VAR
                    act_str = "VAR"
            End Select

            'added 23-01-2014
            If group_column.Length = 0 Then
                For Each dc_tmp_col In source_datatable.Columns
                    If Not aggr_columns.Contains(dc_tmp_col.ColumnName) Then
                        FUNCS.array_insert(group_column, dc_tmp_col.ColumnName)
                    End If
                Next
            End If

            ' Group rows come from distinct_vals over all source rows (empty filter), so each
            ' result row matches at least one source row.
            dt_result = DATA_TABLES.distinct_vals(source_datatable, "", group_column)

            'create columns for aggregated values
            For Each tmp_col As String In aggr_columns
                ' Aggregate columns are typed Double whatever the source type, so COUNT and AVG
                ' results land in the same column type as SUM.
                dt_result.Columns.Add(tmp_col, GetType(System.Double))
            Next

            'create select string
            For Each dr_row As DataRow In dt_result.Rows
                ' The filter is rebuilt for every group row as one "[col] = value AND " clause per
                ' grouping column; brackets allow column names with spaces.
                select_string = System.String.Empty
                For Each group_col As String In group_column
                    ' DBNull cannot be compared with "=" in a DataTable filter, so null group
                    ' values use IS NULL instead.
                    If dr_row(group_col) Is DBNull.Value Then
                        select_string += "[" & group_col & "]" & " IS NULL AND "
                    Else
                        Dim dc_col As DataColumn = source_datatable.Columns(group_col)

                        ' Numeric values are written unquoted, e.g. a YEAR of 2020 gives "[YEAR] =
                        ' 2020 AND ".
                        If DATA_TABLES.is_numeric(dc_col) Then
                            select_string = select_string & "[" & group_col & "]" & " = " & dr_row(group_col) & " AND "
                        ElseIf Type.GetTypeCode(source_datatable.Columns(group_col).DataType) = TypeCode.Char Or Type.GetTypeCode(source_datatable.Columns(group_col).DataType) = TypeCode.String Then
                            ' An empty string is matched as an empty literal. Single quotes are
                            ' doubled so the value stays one string literal in the filter.
                            If dr_row(group_col) IsNot DBNull.Value Then
                                'windows CASE INSENSITIVE
                                select_string = select_string & "[" & group_col & "]" & " = '" & CStr(dr_row(group_col)).Replace("'", "''") & "' AND "
                            End If
                        Else
                            ' Any other type, such as DateTime or Boolean, is written inside
                            ' single quotes using its default string conversion.
                            select_string = select_string & "[" & group_col & "]" & " = '" & dr_row(group_col) & "' AND "
                        End If

                    End If
                Next
                'remove last AND
                select_string = select_string.Substring(0, select_string.Length - 5)

                'compute
                For Each aggr_col As String In aggr_columns
                    ' Compute evaluates, e.g., "SUM([AMOUNT])" over the source rows matched by the
                    ' filter and stores the result in the group row. When no grouping columns
                    ' exist, the empty filter string is shorter than five characters, so the
                    ' Substring above throws and the catch returns Nothing.
                    dr_row(aggr_col) = source_datatable.Compute(act_str & "([" & aggr_col & "])", select_string)
                Next
            Next
            Return dt_result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares two tables by shape and then cell by cell in row and column order. Two Nothing
    ''' tables count as different, not equal.
    ''' </summary>
    Public Shared Function are_same(ByRef table_1 As DataTable, ByRef table_2 As DataTable) As Boolean
        If (table_1 Is Nothing And table_2 Is Nothing) Then
            Return False
        End If

        If (table_1 IsNot Nothing And table_2 Is Nothing) Then
            Return False
        End If

        If (table_1 Is Nothing And table_2 IsNot Nothing) Then
            Return False
        End If

        'shaped
        If (table_1.Rows.Count <> table_2.Rows.Count) Then
            Return False
        End If
        If (table_1.Columns.Count <> table_2.Columns.Count) Then
            Return False
        End If

        For i As Integer = 0 To table_1.Rows.Count - 1
            For j As Integer = 0 To table_1.Columns.Count - 1
                ' Object.Equals compares the boxed cell values; two DBNull cells compare equal,
                ' while values of different types, such as 1 as Integer and 1 as Long, compare
                ' unequal.
                If (Not Object.Equals(table_1.Rows(i)(j), table_2.Rows(i)(j))) Then
                    Return False
                End If
            Next
        Next
        Return True

    End Function

    ''' <summary>
    ''' Returns a new table containing only FieldNames, with one row per distinct combination among
    ''' rows passing the filter. Rows are sorted by those fields, so equal combinations are adjacent
    ''' and only a change from the previous kept row adds a new row; e.g. sorted values A, A, B give
    ''' two rows.
    ''' </summary>
    Public Shared Function distinct_vals(data_table As DataTable, filter As String, ParamArray FieldNames() As String) As DataTable
        If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then
            ' An empty or missing field list throws here rather than returning a table with no
            ' columns.
            Throw New ArgumentNullException("FieldNames")
        End If
        ' lastValues starts with every element Nothing, so fields_are_equal reports the first row
        ' as different and it is always kept.
        Dim lastValues As Object() = New Object(0 To FieldNames.Length - 1) {}
        Dim newDataTable As New DataTable()

        ' Build the destination table.
        For Each fieldName As String In FieldNames
            newDataTable.Columns.Add(fieldName, data_table.Columns(fieldName).DataType)
        Next

        ' Loop through the values in the column, selecting each
        ' distinct value once and copying that entire row to
        ' the destination table.
        For Each row As DataRow In data_table.Select(filter, String.Join(", ", FieldNames))
            If Not fields_are_equal(lastValues, row, FieldNames) Then
                newDataTable.Rows.Add(clone_row(row, newDataTable.NewRow(), FieldNames))
                set_last_values(lastValues, row, FieldNames)
            End If
        Next

        Return newDataTable
    End Function

    ''' <summary>
    ''' Returns False as soon as a stored value is Nothing or differs from the row's value in the
    ''' same field position. DBNull is not Nothing, so a null value repeated on adjacent rows counts
    ''' as equal.
    ''' </summary>
    Public Shared Function fields_are_equal(lastValues As Object(), currentRow As DataRow, fieldNames As String()) As Boolean
        Dim areEqual As Boolean = True
        For i As Integer = 0 To fieldNames.Length - 1
            If lastValues(i) Is Nothing OrElse Not lastValues(i).Equals(currentRow(fieldNames(i))) Then
                areEqual = False
                Exit For
            End If
        Next
        Return areEqual
    End Function

    ''' <summary>
    ''' Copies only the named fields into newRow, which must belong to a table with columns of those
    ''' names, and returns the same row object.
    ''' </summary>
    Public Shared Function clone_row(sourceRow As DataRow, newRow As DataRow, fieldNames As String()) As DataRow
        For Each field As String In fieldNames
            newRow(field) = sourceRow(field)
        Next
        Return newRow
    End Function

    ''' <summary>
    ''' Overwrites lastValues in place with the row's values, so the array must have at least as
    ''' many elements as fieldNames.
    ''' </summary>
    Public Shared Sub set_last_values(lastValues As Object(), sourceRow As DataRow, fieldNames As String())
        For i As Integer = 0 To fieldNames.Length - 1
            lastValues(i) = sourceRow(fieldNames(i))
        Next
    End Sub

    ''' <summary>
    ''' Returns a filtered, sorted copy of the source named table_name, with rows in Unchanged
    ''' state; any failure returns Nothing.
    ''' </summary>
    Public Shared Function copy_to_datatable(source_datatable As System.Data.DataTable, table_name As String, Optional filter_string As String = "", Optional sort_string As String = "") As System.Data.DataTable
        Try
            Dim temp_datarows() As DataRow
            Dim temp_datatable As DataTable
            Dim temp_primary_key As DataColumn() = New DataColumn() {}

            temp_datarows = source_datatable.Select(filter_string, sort_string)
            ' CopyToDataTable throws on an empty row set, so an empty selection returns a
            ' schema-only clone instead.
            If temp_datarows.Length = 0 Then
                temp_datatable = source_datatable.Clone
            Else
                temp_datatable = temp_datarows.CopyToDataTable
            End If
            temp_datatable.TableName = table_name

            ' The primary key is rebuilt by matching column names in the copy, so the key refers
            ' to the copy's own columns.
            For Each dc_tmp_col As DataColumn In source_datatable.PrimaryKey
                FUNCS.array_insert(Of DataColumn)(temp_primary_key, temp_datatable.Columns.Item(dc_tmp_col.ColumnName))
            Next
            temp_datatable.PrimaryKey = temp_primary_key

            ' AcceptChanges marks every copied row Unchanged, so the copy reports no pending
            ' changes.
            temp_datatable.AcceptChanges()

            temp_datarows = Nothing

            Return temp_datatable
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps the column's .NET type code to a COL_TYTPES category; Char, Object and any other type
    ''' not listed fall to UNKNOWN.
    ''' </summary>
    Public Shared Function col_type(ByRef column As DataColumn) As COL_TYTPES
        Select Case Type.GetTypeCode(column.DataType())
            Case TypeCode.SByte, TypeCode.Byte, TypeCode.Decimal, TypeCode.Double, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                Return COL_TYTPES.NUMERIC
            Case TypeCode.Boolean
                Return COL_TYTPES.BOOL
            Case TypeCode.DateTime
                Return COL_TYTPES.DATETIME
            Case TypeCode.String
                Return COL_TYTPES.TEXT
            Case TypeCode.Empty
                Return COL_TYTPES.EMPTY
            Case Else
                Return COL_TYTPES.UNKNOWN
        End Select

    End Function

    ''' <summary>
    ''' Appends each given row to the target with ImportRow, which keeps the row's values and row
    ''' state, and returns the same target table.
    ''' </summary>
    Public Shared Function merge_rows(ByRef datatable_target As DataTable, ByRef select_rows() As DataRow) As DataTable
        For Each datarow_source As DataRow In select_rows
            datatable_target.ImportRow(datarow_source)
        Next
        Return datatable_target
    End Function

    Public Shared Sub remove_rows(ByRef data_table As DataTable, select_string As String)
        Dim rows() As DataRow

        ' Rows are collected with Select before deletion, so deleting does not disturb the loop.
        rows = data_table.Select(select_string)
        For Each row As DataRow In rows
            row.Delete()
            ' Delete on a newly added row detaches it at once; any other row is only marked
            ' Deleted, and AcceptChanges then removes it from the table.
            If row.RowState <> DataRowState.Detached Then
                row.AcceptChanges()
            End If
        Next
    End Sub

    'used in TAH tables
    Public Shared Function crosstab(datatable_source As DataTable, datacolumns_primary_key As DataColumn(), datacolumns_sort As DataColumn(), datacolumn_columns As DataColumn, datacolumn_value As DataColumn) As DataTable
        Try

            Dim dt_target As DataTable
            Dim dc_source As DataColumn
            Dim dc_target As DataColumn
            Dim dr_source As DataRow
            Dim dr_target As DataRow = Nothing
            Dim target_column_name As String = ""
            Dim new_primary_key As DataColumn() = New DataColumn() {}
            Dim temp_key_array() As Object
            Dim temp_col_ordinal As Integer
            Dim sort_string = ""

            dt_target = New DataTable(datatable_source.TableName)

            'create the primary key and sort string
            For Each dc_source In datatable_source.Columns
                ' The pivot-name column and the value column are never copied as ordinary columns.
                If dc_source.Ordinal <> datacolumn_columns.Ordinal AndAlso dc_source.Ordinal <> datacolumn_value.Ordinal Then
                    If datacolumns_primary_key.Contains(dc_source) Then
                        FUNCS.array_insert(Of DataColumn)(new_primary_key, dt_target.Columns.Add(dc_source.ColumnName, dc_source.DataType))
                    ElseIf datacolumns_sort.Contains(dc_source) Then
                        dt_target.Columns.Add(dc_source.ColumnName, dc_source.DataType)
                        sort_string = sort_string & dc_source.ColumnName & " ASC, "
                    End If
                End If
            Next
            dt_target.PrimaryKey = new_primary_key

            For Each dr_source In datatable_source.Rows
                ' The pivot value's text becomes the column name; the first row that has a given
                ' value creates that column with the value column's type.
                target_column_name = dr_source(datacolumn_columns.Ordinal).ToString
                If dt_target.Columns.Contains(target_column_name) = False Then
                    dc_target = dt_target.Columns.Add(target_column_name, datacolumn_value.DataType)
                    temp_col_ordinal = dc_target.Ordinal
                    ' Walks back from just before the new column down to index Count - 2 of the
                    ' source's column count, and moves the new column to the lowest ordinal in
                    ' that range whose name it sorts before.
                    For i As Integer = temp_col_ordinal - 1 To datatable_source.Columns.Count - 2 Step -1
                        If dc_target.ColumnName.CompareTo(dt_target.Columns(i).ColumnName) < 0 Then
                            temp_col_ordinal = i
                        End If
                    Next
                    dc_target.SetOrdinal(temp_col_ordinal)
                End If

                ' The lookup key is built from the string form of each key value, in
                ' datacolumns_primary_key order, and used with Rows.Find.
                temp_key_array = New Object() {}
                For Each d1 As DataColumn In datacolumns_primary_key
                    FUNCS.array_insert(Of Object)(temp_key_array, dr_source(d1.Ordinal).ToString)
                Next
                dr_target = dt_target.Rows.Find(temp_key_array)
                ' A key not yet present creates a new target row filled from the key and sort
                ' columns of the current source row; later rows with the same key only add their
                ' pivot value.
                If dr_target Is Nothing Then
                    dr_target = dt_target.NewRow()
                    For Each dc_source In datatable_source.Columns
                        If dc_source.Ordinal <> datacolumn_columns.Ordinal AndAlso dc_source.Ordinal <> datacolumn_value.Ordinal Then
                            If dt_target.Columns.Contains(dc_source.ColumnName) Then
                                dr_target.Item(dc_source.ColumnName) = dr_source(dc_source.ColumnName)
                            End If
                        End If
                    Next
                    dt_target.Rows.Add(dr_target)
                End If
                ' If several source rows share a key and pivot value, the last one processed wins.
                dr_target.Item(target_column_name) = dr_source(datacolumn_value.Ordinal)
            Next

            If sort_string.Length > 0 Then
                ' The trailing ", " is cut off before sorting; sort returns a new table.
                dt_target = DATA_TABLES.sort(dt_target, sort_string.Substring(0, sort_string.Length - 2))
            End If

            Return dt_target

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sorts through a DataView and returns a new table; an invalid sort string returns the source
    ''' table unchanged.
    ''' </summary>
    Public Shared Function sort(source_datatable As System.Data.DataTable, sort_string As String) As System.Data.DataTable
        Try
            Dim data_view As New DataView(source_datatable)
            data_view.Sort = sort_string
            Return data_view.ToTable()
        Catch ex As Exception
            Return source_datatable
        End Try
    End Function

    ''' <summary>
    ''' Empties and disposes the DataSet; because the parameter is ByRef, the caller's variable is
    ''' set to Nothing afterwards.
    ''' </summary>
    Public Shared Sub dataset_clear(ByRef data_set As DataSet)
        If data_set IsNot Nothing Then
            For Each dt As DataTable In data_set.Tables
                dt.Clear()
                dt.AcceptChanges()
            Next
            data_set.Clear()
            data_set.Tables.Clear()
            data_set.AcceptChanges()
            data_set.Dispose()
        End If
        data_set = Nothing
    End Sub

    ''' <summary>
    ''' Copies columns of one table into the other, matching rows on the shorter primary key. The
    ''' table whose key has more columns receives the columns, and the table changed in place can be
    ''' either argument. Every column of the shorter key must exist in the longer key with the same
    ''' name and type, or an exception is thrown.
    ''' </summary>
    Public Shared Sub merge_datatables(ByRef datatable_first As DataTable, ByRef datatable_second As DataTable, Optional add_column_prefix As Boolean = True)
        Dim large_key As DataColumn() = datatable_first.PrimaryKey
        Dim short_key As DataColumn() = datatable_second.PrimaryKey
        Dim dt_larger As DataTable
        Dim dt_shorter As DataTable
        Dim dr_shorter As DataRow
        Dim dr_larger As DataRow
        Dim dc_larger_key As DataColumn

        ' With equal key lengths the first table receives the columns.
        If large_key.Length >= short_key.Length Then
            dt_larger = datatable_first
            dt_shorter = datatable_second
        Else
            dt_larger = datatable_second
            dt_shorter = datatable_first
            large_key = datatable_second.PrimaryKey
            short_key = datatable_first.PrimaryKey
        End If

        'check if all primary keys from first primary key are present in second primary key
        Dim isKey As Boolean
        For Each short_pk_col As DataColumn In short_key
            isKey = False
            For Each large_pk_col As DataColumn In large_key
                If large_pk_col.ColumnName = short_pk_col.ColumnName AndAlso large_pk_col.DataType = short_pk_col.DataType Then
                    isKey = True
                    Exit For
                End If
            Next
            If Not isKey Then
                Throw New Exception("First primary key does not contains all columns from second primary key.")
            End If
        Next

        'Create columns and populate it
        Dim tmp_dt_larger_col_name As String
        Dim tmp_dt_shorter_col_name As String
        Dim array_tmp_dt_larger_col_name As String() = New String() {}
        Dim arary_tmp_dt_shorted_col_name As String() = New String() {}
        For Each dc_col_shorter As DataColumn In dt_shorter.Columns
            dc_larger_key = Nothing
            ' With prefixing, every column of the shorter table, key columns included, is added as
            ' the second table's name, "_" and the column name, even when the first table is the
            ' shorter one.
            If add_column_prefix Then
                tmp_dt_larger_col_name = datatable_second.TableName & "_" & dc_col_shorter.ColumnName
                dc_larger_key = dt_larger.Columns.Add(tmp_dt_larger_col_name, dc_col_shorter.DataType)
                FUNCS.array_insert(array_tmp_dt_larger_col_name, dc_larger_key.ColumnName)
                FUNCS.array_insert(arary_tmp_dt_shorted_col_name, dc_col_shorter.ColumnName)
            Else
                If dt_larger.Columns.Contains(dc_col_shorter.ColumnName) = False Then
                    tmp_dt_larger_col_name = dc_col_shorter.ColumnName
                    dc_larger_key = dt_larger.Columns.Add(tmp_dt_larger_col_name, dc_col_shorter.DataType)
                    FUNCS.array_insert(array_tmp_dt_larger_col_name, dc_larger_key.ColumnName)
                    FUNCS.array_insert(arary_tmp_dt_shorted_col_name, dc_col_shorter.ColumnName)
                Else
                    'if column allready exists and is NOT a PK
                    If short_key.Contains(dc_col_shorter) = False Then
                        For i As Integer = 1 To 1000
                            tmp_dt_shorter_col_name = dc_col_shorter.ColumnName & "_" & i
                            If dt_larger.Columns.Contains(tmp_dt_shorter_col_name) = False Then
                                dc_larger_key = dt_larger.Columns.Add(tmp_dt_shorter_col_name, dc_col_shorter.DataType)
                                FUNCS.array_insert(array_tmp_dt_larger_col_name, dc_larger_key.ColumnName)
                                FUNCS.array_insert(arary_tmp_dt_shorted_col_name, dc_col_shorter.ColumnName)
                                Exit For
                            End If
                        Next
                    End If
                End If

            End If
        Next


        Dim select_string As String
        ' dr_larger here walks the rows of the shorter table.
        For Each dr_larger In dt_shorter.Rows
            select_string = "TRUE"
            For Each d As DataColumn In short_key
                ' The filter starts from TRUE so each key column appends an " AND " clause; e.g.
                ' key ID with value 5 gives "TRUE AND ID = 5". Values are inserted unquoted.
                select_string = select_string & " AND " & d.ColumnName & " = " & dr_larger(d)
            Next
            For Each dr_shorter In dt_larger.Select(select_string)
                For Each larger_name As String In array_tmp_dt_larger_col_name
                    ' Each added column is filled from its source column through the two parallel
                    ' name arrays, which share one index per added column.
                    dr_shorter(larger_name) = dr_larger(arary_tmp_dt_shorted_col_name(Array.IndexOf(array_tmp_dt_larger_col_name, larger_name)))
                Next
            Next
        Next
        ' Accepting changes leaves the receiving table with no pending changes after the new
        ' values are written.
        dt_larger.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Chooses the table source from the first character of the name: 0 and 1 return fixed BASE
    ''' tables, A to C look up BASE datasets, D to H look up PROJECT datasets. Any other first
    ''' character, including lowercase letters, returns Nothing, and an empty name throws from
    ''' Substring.
    ''' </summary>
    Public Shared Function table_by_name(table_name As String) As DataTable
        Dim firts_letter As String

        firts_letter = table_name.Substring(0, 1)
        Select Case firts_letter
            Case "0"
                Return BASE._0_TABLES
            Case "1"
                Return BASE._1_COLUMNS
            Case "A"
                Return BASE.tA_DATASET.Tables(table_name)
            Case "B"
                Return BASE.tB_DATASET.Tables(table_name)
            Case "C"
                Return BASE.tC_DATASET.Tables(table_name)
            Case "D"
                Return PROJECT.tD_DATASET.Tables(table_name)
            Case "E"
                Return PROJECT.tE_DATASET.Tables(table_name)
            Case "F"
                Return PROJECT.tF_DATASET.Tables(table_name)
            Case "G"
                Return PROJECT.tG_DATASET.Tables(table_name)
            Case "H"
                Return PROJECT.tH_DATASET.Tables(table_name)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Same filtered, sorted copy as copy_to_datatable but keeps the source table's name; any
    ''' failure returns Nothing.
    ''' </summary>
    Public Shared Function datatable_copy_datatable(source_datatable As System.Data.DataTable, Optional filter_string As String = "", Optional sort_string As String = "") As System.Data.DataTable
        Try
            Dim temp_datarows() As DataRow
            Dim temp_datatable As DataTable
            Dim temp_primary_key As DataColumn() = New DataColumn() {}

            temp_datarows = source_datatable.Select(filter_string, sort_string)
            If temp_datarows.Length = 0 Then
                temp_datatable = source_datatable.Clone
            Else
                temp_datatable = temp_datarows.CopyToDataTable
            End If
            temp_datatable.TableName = source_datatable.TableName

            For Each dc_tmp_col As DataColumn In source_datatable.PrimaryKey
                FUNCS.array_insert(Of DataColumn)(temp_primary_key, temp_datatable.Columns.Item(dc_tmp_col.ColumnName))
            Next
            temp_datatable.PrimaryKey = temp_primary_key

            temp_datatable.AcceptChanges()

            temp_datarows = Nothing

            Return temp_datatable
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True only for integer, floating and Decimal columns, the same set that col_type
    ''' reports as NUMERIC; a missing column gives False.
    ''' </summary>
    Public Shared Function is_numeric(ByRef data_column As DataColumn) As Boolean
        If data_column Is Nothing Then Return False

        Select Case Type.GetTypeCode(data_column.DataType())
            Case TypeCode.SByte, TypeCode.Byte, TypeCode.Decimal, TypeCode.Double, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Unlike is_numeric there is no Nothing check, so a missing column throws.
    ''' </summary>
    Public Shared Function is_bool(ByRef data_column As DataColumn) As Boolean

        Select Case Type.GetTypeCode(data_column.DataType())
            Case TypeCode.Boolean
                Return True
        End Select
        Return False

    End Function

    ''' <summary>
    ''' Builds a table named table_name holding the source's key columns, the requested non-key
    ''' columns and the columns whose COLUMN wrapper reports IS_ORDER, then drops rows where every
    ''' requested column is null. The result is added to the source's DataSet, or replaces the rows
    ''' of an existing table of that name there.
    ''' </summary>
    Public Shared Function get_columns_from_table(ByRef source_table As DataTable, table_name As String, ParamArray columns() As String) As DataTable
        Dim new_datatable As DataTable = Nothing
        Dim dc_source_column As DataColumn
        Dim new_primary_key() As DataColumn = New DataColumn() {}
        Dim new_columns() As String = New String() {}
        Dim dr_row_to_erase As DataRow
        Dim col_name As String
        Dim filter As String
        Dim col_struct As COLUMN

        'filter primary keys and 1-st column
        For i As Integer = columns.Length - 1 To 0 Step -1
            col_name = columns(i)
            If Not source_table.Columns.Contains(col_name) OrElse source_table.PrimaryKey.Contains(source_table.Columns(col_name)) Then
                columns = FUNCS.array_remove_at(columns, i)
            End If
        Next

        'year is always the first column in the results table
        'if it's a TEA
        If source_table.Columns.Contains("YEAR") Then
            FUNCS.array_insert(new_columns, "YEAR")
        End If

        'add primary keys names
        For Each dc_source_column In source_table.PrimaryKey.Where(Function(x) Not x.ColumnName.Equals("YEAR"))
            FUNCS.array_insert(new_columns, dc_source_column.ColumnName)
        Next

        ' prepare columns_order
        For Each col_name In columns
            FUNCS.array_insert(new_columns, col_name)
        Next

        'add ORDER column names
        ' prepare columns_order
        For Each dc_source_column In source_table.Columns
            col_struct = New COLUMN(dc_source_column, False)
            If col_struct.IS_ORDER Then
                FUNCS.array_insert(new_columns, dc_source_column.ColumnName)
            End If
        Next

        ' add data from source_table
        new_datatable = source_table.DefaultView.ToTable(table_name, False, new_columns)

        For Each dc_source_column In source_table.PrimaryKey
            FUNCS.array_insert(new_primary_key, new_datatable.Columns.Item(dc_source_column.ColumnName))
        Next
        ' The key is rebuilt by name on the new table's own columns.
        new_datatable.PrimaryKey = new_primary_key

        ' For requested columns A and B the filter is "(A IS NULL) AND (B IS NULL)", which matches
        ' rows carrying no requested data.
        filter = "(" & String.Join(" IS NULL) AND (", columns) & " IS NULL)"

        'remove rows based on filter
        For Each dr_row_to_erase In new_datatable.Select(filter)
            dr_row_to_erase.Delete()
        Next

        For Each col_name In columns
            ' Each requested column records the source table's name under the PARENT key.
            new_datatable.Columns.Item(col_name).ExtendedProperties.Add("PARENT", source_table.TableName)
        Next
        new_datatable.AcceptChanges()

        'add the result table in the destination dataset
        If source_table.DataSet IsNot Nothing Then
            If Not source_table.DataSet.Tables.Contains(table_name) Then
                source_table.DataSet.Tables.Add(new_datatable)
            ElseIf source_table.DataSet.Tables.Contains(table_name) Then
                ' When the table already exists in the DataSet, its rows are replaced by the new
                ' rows and new_datatable then refers to that existing table.
                source_table.DataSet.Tables(table_name).Clear()

                new_datatable = merge_rows(source_table.DataSet.Tables(table_name), new_datatable.Select)
            End If
        End If

        ' copy extendedproperties
        For Each dc_source_column In new_datatable.Columns
            ' Column properties are copied from the source column with the same name.
            dc_source_column.ExtendedProperties.CopyPropertiesFrom(source_table.Columns.Item(dc_source_column.ColumnName).ExtendedProperties)
        Next

        ' The PARENT entry is overwritten when present because Add would throw on a duplicate key.
        If Not new_datatable.ExtendedProperties.ContainsKey("PARENT") Then
            new_datatable.ExtendedProperties.Add("PARENT", source_table.TableName)
        Else
            new_datatable.ExtendedProperties("PARENT") = source_table.TableName
        End If

        new_datatable.AcceptChanges()
        Return new_datatable
    End Function

    ''' <summary>
    ''' Removes every computed column, storing under EXPRESSION_COL_n the column's name and under
    ''' that name its expression. The loop runs backwards because RemoveAt shifts later columns, and
    ''' n starts at 1 for each table. If those keys remain from an earlier call, Add throws.
    ''' </summary>
    Friend Shared Sub expression_cols_remove(ByRef data_table As DataTable)
        Dim n As Integer = 1
        For i As Integer = data_table.Columns.Count - 1 To 0 Step -1
            If Not String.IsNullOrEmpty(data_table.Columns(i).Expression) Then
                data_table.ExtendedProperties.Add("EXPRESSION_COL_" & n, data_table.Columns(i).ColumnName)
                data_table.ExtendedProperties.Add(data_table.Columns(i).ColumnName, data_table.Columns(i).Expression)
                data_table.Columns.RemoveAt(i)
                n = n + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recreates each stored computed column as a Double column with its saved expression, whatever
    ''' its earlier type, appended at the end, then deletes both stored entries.
    ''' </summary>
    Friend Shared Sub expression_cols_add(ByRef data_table As DataTable)
        'prvo se dodadat kolonite koi se CALCULATED
        For Each kvp As DictionaryEntry In data_table.ExtendedProperties()
            If kvp.Key.ToString.IndexOf("EXPRESSION_COL_") = 0 Then
                If Not data_table.Columns.Contains(kvp.Value) Then
                    data_table.Columns.Add(kvp.Value, GetType(System.Double), CStr(data_table.ExtendedProperties(kvp.Value)))
                End If
            End If
        Next

        'izbrisi ja DEFINICIJATA za calculated polinja Na OVOJ DATATABLE
        Dim blankTable As DataTable = data_table.Clone
        blankTable.ExtendedProperties.CopyPropertiesFrom(data_table.ExtendedProperties)
        For Each kvp As DictionaryEntry In blankTable.ExtendedProperties
            If kvp.Key.ToString.IndexOf("EXPRESSION_COL_") = 0 Then
                data_table.ExtendedProperties.Remove(kvp.Key)
                ' kvp.Value is the column name, which is also the key that stored the expression,
                ' so both entries go.
                data_table.ExtendedProperties.Remove(kvp.Value)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Applies the per-table removal to every table in the DataSet.
    ''' </summary>
    Friend Shared Sub expression_cols_remove(ByRef data_set As DataSet)
        For Each dt_data_table As DataTable In data_set.Tables
            expression_cols_remove(dt_data_table)
        Next
    End Sub

    ''' <summary>
    ''' Applies the per-table restore to every table in the DataSet.
    ''' </summary>
    Friend Shared Sub expression_cols_add(ByRef data_set As DataSet)
        For Each dt_data_table As DataTable In data_set.Tables
            expression_cols_add(dt_data_table)
        Next
    End Sub

#End Region

End Class
