''' <summary>
''' Wraps SQL Server Compact connections with shared helpers to open and close a database, read
''' queries into DataTables, run statements, and copy or reshape tables and their schema.
''' get_datatable is the hub: most other methods read INFORMATION_SCHEMA through it, and it in turn
''' queries INFORMATION_SCHEMA.INDEXES to set primary keys on what it loads, raising
''' event_table_load for listeners. Connections are passed ByRef so open_connection and
''' close_connection can replace or clear the caller's variable. Schema work follows an order:
''' drop_contraints returns the index rows it read so add_contraints can later rebuild those keys,
''' and create_table drops any existing table before recreating it.
''' </summary>
Friend NotInheritable Class DATA_BASE

    ''' <summary>
    ''' Raised with an empty name when get_datatable finds no open connection, and with the loaded
    ''' table's name after a non-catalog load unless no_prog is set.
    ''' </summary>
    Friend Shared Event event_table_load(ByVal sender As Object, ByVal e As copert_event_args)

    ''' <summary>
    ''' Fills a new DataTable from sql_string, names it table_name when one is given, sets its
    ''' primary key from the index catalog, adds it to t_DATASET if supplied, and returns it with
    ''' its rows marked unchanged. A pending cancellation returns an empty table and a missing or
    ''' closed connection returns Nothing.
    ''' </summary>
    Friend Shared Function get_datatable(ByVal sql_string As String, ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection, ByVal table_name As String, Optional ByRef t_DATASET As DataSet = Nothing, Optional ByVal no_prog As Boolean = False) As DataTable

        ' On cancellation the caller gets a table with zero rows rather than Nothing.
        If VARS.backworker IsNot Nothing AndAlso VARS.backworker.CancellationPending Then
            Return New DataTable
        End If
        ' Any state other than Open counts as unusable, and listeners are signalled with an empty
        ' name before Nothing is returned.
        If sqlce_con Is Nothing OrElse Not sqlce_con.State.Equals(Data.ConnectionState.Open) Then
            RaiseEvent event_table_load(Nothing, New copert_event_args(""))
            Return Nothing
        End If


        Dim sql_command As New System.Data.SqlServerCe.SqlCeCommand(sql_string, sqlce_con)
        Dim sql_adapter As New System.Data.SqlServerCe.SqlCeDataAdapter(sql_command)
        Dim return_table As DataTable
        If table_name IsNot Nothing Then
            return_table = New DataTable(table_name)
        Else
            return_table = New DataTable
        End If
        sql_adapter.Fill(return_table)
        ' Key lookup is skipped for catalog queries, which also stops the inner call below from
        ' recursing again, and for grouped results, whose columns need not match the table's
        ' indexes.
        If sql_string.IndexOf("INFORMATION_SCHEMA") = -1 AndAlso sql_string.IndexOf("GROUP BY") = -1 Then
            Dim primary_key As Boolean = True
            Dim col_primaries() As DataColumn = {}
            ' The inner query contains INFORMATION_SCHEMA, so it returns raw index rows without a
            ' key lookup or event of its own. ORDINAL_POSITION ordering keeps composite key
            ' columns in index order.
            Dim primary_table As DataTable = get_datatable("SELECT * FROM INFORMATION_SCHEMA.INDEXES WHERE TABLE_NAME = '" & table_name & "' ORDER BY ORDINAL_POSITION", sqlce_con, "")
            If primary_table IsNot Nothing Then
                For Each prow In primary_table.Rows
                    ' A single indexed column missing from the loaded columns means no partial key
                    ' is applied at all.
                    If Not return_table.Columns.Contains(prow("COLUMN_NAME")) Then
                        'if the columns are removed from main database, then reset promary list
                        col_primaries = {}
                        Exit For
                    End If
                    ' A YEAR index column is left out of the key unless the table is D_YEAR or
                    ' E_INPUT_YEARS or the target dataset is PROJECT.tI_DATASET; for example, a
                    ' table indexed on (ID, YEAR) loaded into another dataset gets key (ID) only.
                    If prow("COLUMN_NAME") = "YEAR" Then
                        If Not prow("TABLE_NAME") = "D_YEAR" Then
                            If Not prow("TABLE_NAME") = "E_INPUT_YEARS" Then
                                If t_DATASET IsNot PROJECT.tI_DATASET Then
                                    Continue For
                                End If
                            End If
                        End If
                    End If
                    FUNCS.array_insert(col_primaries, return_table.Columns.Item(prow("COLUMN_NAME")))
                Next
            End If

            ' With no usable index columns the table is returned without a primary key.
            If col_primaries.Length > 0 Then return_table.PrimaryKey = col_primaries
        End If
        sql_command.Dispose()
        sql_adapter.Dispose()

        ' The key is already set when the table joins the dataset; Tables.Add throws if t_DATASET
        ' already holds a table with the same name.
        If t_DATASET IsNot Nothing Then t_DATASET.Tables.Add(return_table)
        ' AcceptChanges marks every filled row Unchanged, which bulk_save_table depends on because
        ' it writes only Unchanged rows.
        return_table.AcceptChanges()

        ' The sorting helper works on the finished, keyed table before it is returned.
        Dim t_sorting As New sorting(return_table)
        t_sorting.add_sort_cols()
        t_sorting = Nothing

        ' Progress is reported only for ordinary table loads: catalog queries and calls with
        ' no_prog set stay silent.
        If sql_string.IndexOf("INFORMATION_SCHEMA") = -1 AndAlso no_prog = False Then
            RaiseEvent event_table_load(Nothing, New copert_event_args(return_table.TableName))
        End If
        Return return_table
    End Function
    ''' <summary>
    ''' Writes only rows whose state is Unchanged, the state get_datatable leaves loaded rows in, so
    ''' added or modified rows are skipped. An empty table_name falls back to the DataTable's own
    ''' name as the destination.
    ''' </summary>
    Friend Shared Sub bulk_save_table(ByRef sql_conn As System.Data.SqlServerCe.SqlCeConnection, ByRef data_table As DataTable, Optional ByVal table_name As String = "")
        Dim bulkCopy As New ErikEJ.SqlCe.SqlCeBulkCopy(sql_conn)
        bulkCopy.DestinationTableName = If(table_name = "", data_table.TableName, table_name)
        bulkCopy.WriteToServer(data_table, DataRowState.Unchanged)
        bulkCopy.Close()
        bulkCopy = Nothing
    End Sub

    ''' <summary>
    ''' Any connection already held in sqlce_con is closed first and the new one replaces it in the
    ''' caller's variable. The file opens encrypted with the given password and a maximum size of
    ''' 4091 MB; any failure is rethrown as one exception with a fixed message.
    ''' </summary>
    Friend Shared Sub open_connection(ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection, ByVal path As String, ByVal password As String)
        Try
            close_connection(sqlce_con)
            sqlce_con = New System.Data.SqlServerCe.SqlCeConnection("Data Source=" & path & ";Max Database Size=4091;Encrypt Database=True;Password=" + password + ";Persist Security Info=False;")
            sqlce_con.Open()
        Catch ex As Exception
            Throw New Exception("Cannot open connection with database")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the connection only if it is open but disposes it in any state, then sets the
    ''' caller's variable to Nothing so later checks see no connection. Errors are logged, not
    ''' thrown.
    ''' </summary>
    Friend Shared Sub close_connection(ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection)
        Try
            If sqlce_con IsNot Nothing Then
                If sqlce_con.State = Data.ConnectionState.Open Then sqlce_con.Close()
                sqlce_con.Dispose()
                sqlce_con = Nothing
                GC.Collect()
            End If
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Close connection error")
        End Try

    End Sub

    ''' <summary>
    ''' For each table, only the last INDEX_NAME found for it in the index catalog is dropped as a
    ''' constraint, and tables without index rows are left alone. The full index listing is returned
    ''' so add_contraints can rebuild the keys afterwards.
    ''' </summary>
    Friend Shared Function drop_contraints(ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection) As DataTable 'STORE CONSTRAINT NAMES
        Dim tables_datatable As DataTable = get_datatable("SELECT * FROM INFORMATION_SCHEMA.TABLES ORDER BY TABLE_NAME", sqlce_con, "")
        Dim indexes_datataable As DataTable = get_datatable("SELECT * FROM INFORMATION_SCHEMA.INDEXES ORDER BY TABLE_NAME, ORDINAL_POSITION", sqlce_con, "")
        For Each row As DataRow In tables_datatable.Rows
            Dim table_name As String = row("TABLE_NAME").ToString()
            Dim constraint_name As String = ""
            ' Looping over all matching rows leaves constraint_name holding the last one; a table
            ' with one composite key index yields that index's name.
            For Each index_row As DataRow In indexes_datataable.Select("TABLE_NAME = '" & table_name & "'")
                constraint_name = index_row("INDEX_NAME").ToString()
            Next
            If Not IsNothing(constraint_name) AndAlso constraint_name <> "" Then
                exec_sql("ALTER TABLE " & table_name & " DROP CONSTRAINT " & constraint_name, sqlce_con)
            End If
        Next
        Return indexes_datataable
    End Function


    ''' <summary>
    ''' Rebuilds one primary key per distinct TABLE_NAME in the given index rows, with columns in
    ''' row order, which drop_contraints fetched by ORDINAL_POSITION. Example: rows (T, PK_T, A) and
    ''' (T, PK_T, B) give ALTER TABLE T ADD CONSTRAINT [PK_T] PRIMARY KEY ([A],[B]).
    ''' </summary>
    Friend Shared Sub add_contraints(ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection, ByRef constrint_table As DataTable)
        ' ToTable(True, ...) yields distinct table names, so each table gets exactly one ALTER
        ' statement.
        For Each row As DataRow In constrint_table.DefaultView.ToTable(True, "TABLE_NAME").Rows
            Dim table_name As String = row("TABLE_NAME").ToString()
            Dim constraint As String = ""
            Dim col_list() As String = {}
            For Each index_row As DataRow In constrint_table.Select("TABLE_NAME = '" & table_name & "'")
                constraint = index_row("INDEX_NAME").ToString()
                FUNCS.array_insert(col_list, "[" & index_row("COLUMN_NAME").ToString & "]")
            Next

            exec_sql("ALTER TABLE " & table_name & " ADD CONSTRAINT [" + constraint + "] PRIMARY KEY (" & String.Join(",", col_list) & ")", sqlce_con)
        Next

    End Sub

    ''' <summary>
    ''' Counts rows with COUNT(*). Because filter is appended directly after the table name, it must
    ''' carry its own WHERE keyword or be empty. Any failure, such as a missing table, returns -1
    ''' instead of throwing.
    ''' </summary>
    Friend Shared Function get_table_count(ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection, ByVal table_name As String, ByVal filter As String) As Integer
        Try
            Dim sql_command As New System.Data.SqlServerCe.SqlCeCommand("SELECT COUNT(*) AS COUNTA FROM " & table_name & " " & filter, sqlce_con)
            Dim sql_adapter As New System.Data.SqlServerCe.SqlCeDataAdapter(sql_command)
            Dim return_table As New DataTable(table_name)
            sql_adapter.Fill(return_table)
            sql_command.Dispose()
            sql_adapter.Dispose()
            Return CInt(return_table.Rows(0).Item("COUNTA"))
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Runs one statement that returns no result set. Exceptions propagate to the caller, and
    ''' empty_datatable and empty_database turn them into False.
    ''' </summary>
    Friend Shared Sub exec_sql(ByVal sql_str As String, ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection)
        Dim temp_cmd As New System.Data.SqlServerCe.SqlCeCommand(sql_str)
        temp_cmd.Connection = sqlce_con
        temp_cmd.ExecuteNonQuery()
        temp_cmd.Dispose()
    End Sub

    ''' <summary>
    ''' Loads the full table catalog and compares each TABLE_NAME with table_name.
    ''' </summary>
    Friend Shared Function table_exists(ByVal table_name As String, ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection) As Boolean
        For Each row As DataRow In get_datatable("SELECT * FROM INFORMATION_SCHEMA.TABLES", sqlce_con, "").Rows
            If CStr(row("TABLE_NAME")) = table_name Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reads the whole source table into memory through get_datatable and bulk-writes every row
    ''' into the same-named target table, which must already exist; copy_tablestract_to_tablestract
    ''' can create it.
    ''' </summary>
    Friend Shared Sub copy_tabledata_to_tabledata(ByVal table_name As String, ByRef source_conn As System.Data.SqlServerCe.SqlCeConnection, ByRef target_conn As System.Data.SqlServerCe.SqlCeConnection)
        Dim bulkCopy As New ErikEJ.SqlCe.SqlCeBulkCopy(target_conn)
        Dim source_table As DataTable = get_datatable("SELECT " & table_name & ".* FROM " & table_name, source_conn, table_name)
        bulkCopy.DestinationTableName = table_name
        ' No row-state filter is given here, so this copy does not depend on the rows being
        ' Unchanged.
        bulkCopy.WriteToServer(source_table)
        bulkCopy.Close()
    End Sub

    ''' <summary>
    ''' Clears the target table first, so it ends up holding only the rows of data_table. A failed
    ''' delete does not stop the copy, because empty_datatable returns False instead of throwing.
    ''' </summary>
    Friend Shared Sub copy_datatable_to_tabledata(ByVal data_table As DataTable, ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection)
        Dim bulkCopy As New ErikEJ.SqlCe.SqlCeBulkCopy(sqlce_con)
        empty_datatable(data_table.TableName, sqlce_con)
        bulkCopy.DestinationTableName = data_table.TableName
        bulkCopy.WriteToServer(data_table)
        bulkCopy.Close()
    End Sub

    ''' <summary>
    ''' Changes a column's type in place by copying values into a temporary column of new_type,
    ''' removing the original, and moving the temporary column to the old position under the old
    ''' name. A value that cannot convert to new_type throws during the copy, and the table must not
    ''' already have a TEMP_NAME_TEMP column.
    ''' </summary>
    Friend Shared Sub change_column_type(ByRef data_table As DataTable, ByVal col_name As String, ByRef new_type As Type)
        data_table.Columns.Add("TEMP_NAME_TEMP", new_type)
        For Each new_temp_row As DataRow In data_table.Rows
            new_temp_row("TEMP_NAME_TEMP") = new_temp_row(col_name)
        Next
        Dim t_pos As Integer = data_table.Columns.Item(col_name).Ordinal
        data_table.Columns.Remove(col_name)
        data_table.Columns.Item("TEMP_NAME_TEMP").SetOrdinal(t_pos)
        data_table.Columns.Item("TEMP_NAME_TEMP").ColumnName = col_name
        ' Clears the Modified state that the value copy put on every row.
        data_table.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Recreates a table's schema on target_conn from the source's column and key-column catalogs
    ''' through create_table, which drops any existing target table first. nvarchar keeps its
    ''' length, numeric becomes DECIMAL(precision,scale), and other types use the bare type name;
    ''' for example, a non-nullable numeric(18,2) column X becomes [X] DECIMAL(18,2) NOT NULL.
    ''' </summary>
    Friend Shared Sub copy_tablestract_to_tablestract(ByVal table_name As String, ByRef source_conn As System.Data.SqlServerCe.SqlCeConnection, ByRef target_conn As System.Data.SqlServerCe.SqlCeConnection)
        Dim col_table As DataTable = get_datatable("SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = '" & table_name & "'", source_conn, "")
        Dim primkey_table As DataTable = get_datatable("SELECT * FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE WHERE TABLE_NAME = '" & table_name & "'", source_conn, "")
        Dim col_list As String = ""
        'Add the table structure columna
        For Each row In col_table.Rows
            If row("DATA_TYPE") = "nvarchar" Then
                col_list &= "[" & row("COLUMN_NAME") & "] " & row("DATA_TYPE") & "(" & row("CHARACTER_MAXIMUM_LENGTH") & ")"
            ElseIf row("DATA_TYPE") = "numeric" Then
                col_list &= "[" & row("COLUMN_NAME") & "] DECIMAL(" & row("NUMERIC_PRECISION") & "," & row("NUMERIC_SCALE") & ")"
            Else
                col_list &= "[" & row("COLUMN_NAME") & "] " & row("DATA_TYPE")
            End If
            If row("IS_NULLABLE") = "NO" Then col_list &= " NOT NULL"
            col_list &= ", "
        Next
        ' Both lists are built with a trailing comma and space, removed by cutting the last two
        ' characters.
        If Not col_list = "" Then col_list = col_list.Substring(0, col_list.Length - 2)

        'add the primary key columns
        Dim primery_list As String = ""
        For Each row In primkey_table.Rows
            primery_list &= "[" & row("COLUMN_NAME") & "], "
        Next
        If Not primery_list = "" Then primery_list = primery_list.Substring(0, primery_list.Length - 2)
        ' The target's key constraint is named PK__ plus the table name, not the source's
        ' constraint name.
        create_table(table_name, col_list, primery_list, target_conn)
    End Sub

    Friend Shared Sub rename_table(ByVal source_table_name As String, ByVal target_table_name As String, ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection)
        exec_sql("sp_rename '" & source_table_name & "', '" & target_table_name & "'", sqlce_con)
    End Sub

    ''' <summary>
    ''' Drops the table only if the catalog lists it, so a missing table is not an error.
    ''' </summary>
    Friend Shared Sub drop_table(ByVal table_name As String, ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection)
        If get_datatable("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = '" & table_name & "'", sqlce_con, "").Rows.Count > 0 Then
            exec_sql("DROP TABLE [" & table_name & "]", sqlce_con)
        End If
    End Sub

    ''' <summary>
    ''' A primary key constraint that includes the column is dropped first, because the column
    ''' cannot be dropped while the key references it. Only the first matching row's constraint is
    ''' dropped.
    ''' </summary>
    Friend Shared Sub drop_column(ByVal table_name As String, ByVal col_name As String, ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection)
        Dim primkey_table As DataTable = get_datatable("SELECT * FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE WHERE TABLE_NAME = '" & table_name & "'", sqlce_con, "")
        For Each row In primkey_table.Rows
            If row("COLUMN_NAME") = col_name Then
                exec_sql("ALTER TABLE [" & table_name & "] DROP CONSTRAINT [" & row("CONSTRAINT_NAME") & "]", sqlce_con)
                Exit For
            End If
        Next
        exec_sql("ALTER TABLE [" & table_name & "] DROP COLUMN [" & col_name & "]", sqlce_con)
    End Sub

    Friend Shared Sub drop_constraint(ByVal table_name As String, ByVal constraint_name As String, ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection)
        Dim SQLCmd As New System.Data.SqlServerCe.SqlCeCommand("ALTER TABLE " & table_name & " DROP CONSTRAINT " & constraint_name, sqlce_con)
        SQLCmd.ExecuteNonQuery()
        SQLCmd.Dispose()
    End Sub

    ''' <summary>
    ''' An existing table of the same name is dropped together with its data, then created from
    ''' sql_columns and given a key named PK__ plus table_name. sql_primaries must be a
    ''' comma-separated list of bracketed columns, as copy_tablestract_to_tablestract builds it.
    ''' </summary>
    Friend Shared Sub create_table(ByVal table_name As String, ByVal sql_columns As String, ByVal sql_primaries As String, ByRef sqlcon As System.Data.SqlServerCe.SqlCeConnection)
        If table_exists(table_name, sqlcon) Then
            exec_sql("DROP TABLE " & table_name, sqlcon)
        End If
        exec_sql("CREATE TABLE [" & table_name & "] (" & sql_columns & ")", sqlcon)
        exec_sql("ALTER TABLE [" & table_name & "] ADD CONSTRAINT [PK__" & table_name & "] PRIMARY KEY (" & sql_primaries & ")", sqlcon)
    End Sub

    ''' <summary>
    ''' Deletes every row of one table; the returned 0 and 1 convert to False and True.
    ''' </summary>
    Friend Shared Function empty_datatable(ByVal table_name As String, ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection) As Boolean
        Try
            exec_sql("DELETE FROM " & table_name, sqlce_con)
        Catch ex As Exception
            Return 0
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Deletes the rows of every table, visiting table names in descending order. A failing DELETE
    ''' stops the loop and returns False, and the tables already processed stay empty.
    ''' </summary>
    Friend Shared Function empty_database(ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection) As Boolean

        Try
            For Each col_row In get_datatable("SELECT * FROM INFORMATION_SCHEMA.TABLES", sqlce_con, "").Select("", "TABLE_NAME DESC")
                exec_sql("DELETE FROM [" & col_row("TABLE_NAME") & "]", sqlce_con)
            Next
        Catch ex As Exception
            Return 0
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Optionally empties all tables first, then shrinks the file through a SqlCeEngine built from
    ''' the connection's string. Any failure, including a failure while emptying, returns False.
    ''' </summary>
    Friend Shared Function shrink(ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection, Optional empty As EMPTY_DB = EMPTY_DB.NO) As Boolean
        Try
            If empty = EMPTY_DB.YES Then
                If Not empty_database(sqlce_con) Then Throw New Exception("Error while updating database")
            End If
            Dim engine As New System.Data.SqlServerCe.SqlCeEngine(sqlce_con.ConnectionString)
            engine.Shrink()
            engine.Dispose() : engine = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Compaction needs the file closed, so the connection is closed, Compact rewrites the database
    ''' using the same connection string, and the connection is reopened only if it was open at the
    ''' start. On failure the same reopen is attempted and False is returned.
    ''' </summary>
    Friend Shared Function compact(ByRef sqlce_con As System.Data.SqlServerCe.SqlCeConnection, Optional empty As EMPTY_DB = EMPTY_DB.NO) As Boolean
        Dim sql_state As ConnectionState
        Try
            ' If sqlce_con is Nothing, sql_state keeps its default Closed value, the later
            ' ConnectionString access throws, and the call returns False.
            If Not sqlce_con Is Nothing Then sql_state = sqlce_con.State
            If empty = EMPTY_DB.YES Then
                If Not empty_database(sqlce_con) Then Throw New Exception("Error while updating database")
            End If

            Dim engine As New System.Data.SqlServerCe.SqlCeEngine(sqlce_con.ConnectionString)
            sqlce_con.Close()
            engine.Compact(sqlce_con.ConnectionString)

            engine.Dispose() : engine = Nothing
            If sql_state = Data.ConnectionState.Open Then sqlce_con.Open()
            Return True
        Catch ex As Exception
            Try
                ' The reopen attempt has its own Try so a second failure does not escape, and the
                ' result is False either way.
                If sql_state = Data.ConnectionState.Open AndAlso sqlce_con IsNot Nothing AndAlso sqlce_con.State <> Data.ConnectionState.Open Then sqlce_con.Open()
            Catch
            End Try
            Return False
        End Try
    End Function

End Class
