' Copies every table of two local SQL Server Compact databases into a new Access (.mdb) file that
' the user chooses. The export button creates the empty Access file through the ADOX catalog. It
' then runs the user-data export and after it the copert-data export, and both read the shared
' filepath field set by the button. Each export walks the Compact table list and rebuilds each
' table in Access with mapped column types and a key constraint. It then pushes the rows across by
' marking them as added and letting an OleDb adapter insert them.
Imports System.Data.OleDb
Imports System.Data.SqlServerCe
Imports DevExpress.XtraEditors
Imports ADOX

Public Class CompareTool
    ''' <summary>
    ''' Target .mdb path. It is cleared on load and set by the export button, and both export
    ''' routines return at once while it is empty.
    ''' </summary>
    Private filepath As String
    Private save_file_dialog As New SaveFileDialog
    ''' <summary>
    ''' ADOX catalog used to create the empty Jet database file before any OleDb connection is
    ''' opened to it.
    ''' </summary>
    Dim cat As New ADOX.Catalog

    Private Sub btn_export_Click(sender As Object, e As EventArgs) Handles btn_export.Click
        With save_file_dialog
            .RestoreDirectory = True
            .InitialDirectory = FUNCS.last_path
            .Title = "Save file as..."
            .Filter = "Microsoft Access Database (*.mdb)|*.mdb"
            .DefaultExt = VARS.file_extension
            ' The default name is the current date in year_month_day form followed by .mdb.
            .FileName = String.Format("{0:yyyy_MM_dd}", DateTime.Now) & ".mdb"

            If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Return
            End If
        End With
        filepath = save_file_dialog.FileName


        ' Any file already at the chosen path is removed, so Create starts from an empty database.
        If IO.File.Exists(filepath) Then IO.File.Delete(filepath)
        ' The Jet file must exist before the two exports open their own OleDb connections with
        ' this same connection string.
        cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & filepath & ";")
        export_user_data()
        export_copert_data()

    End Sub

    Private Sub CompareTool_Load(sender As Object, e As EventArgs) Handles Me.Load
        filepath = ""
    End Sub

    ''' <summary>
    ''' Maps a .NET type name (DataType.ToString) to a Jet column type for CREATE TABLE. Int16,
    ''' Int32 and Byte all become INTEGER. Any type not listed returns an empty string, which leaves
    ''' the column name with no type in the statement.
    ''' </summary>
    Private Function get_corresponding_data_type(datatype As String) As String
        Dim result As String = ""
        Select Case datatype
            Case "System.String"
                result = "VARCHAR(200)"
            Case "System.DateTime"
                result = "DATETIME"
            Case "System.Int16"
                result = "INTEGER"
            Case "System.Double"
                result = "DOUBLE"
            Case "System.Byte"
                result = "INTEGER"
            Case "System.Boolean"
                result = "YESNO"
            Case "System.Int32"
                result = "INTEGER"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Exports each table of copuser.saf into the Access file. Constraints held in
    ''' PROJECT.constraint_table are added to the Compact database before its schema is read and
    ''' dropped again afterwards, and the dropped set is stored back for the next run.
    ''' </summary>
    Private Sub export_user_data()

        If filepath.Equals("") Then Return

        Dim access_con_string As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & filepath & ";"

        Dim sqlce_command As SqlCeCommand
        Dim table_name_reader As SqlCeDataReader = Nothing, primary_key_reader As SqlCeDataReader = Nothing
        Dim sql_string As String
        Dim access_con As New OleDb.OleDbConnection(access_con_string)
        ' This method opens the Compact connection but does not close it; only the Access
        ' connection is closed in Finally.
        DATA_BASE.open_connection(PROJECT.sqlce_con, VARS.WOKING_PATH & "\copuser.saf", "YOUR_DATABASE_PASSWORD")
        access_con.Open()
        Try

        ' The matching drop runs after the Finally block, so it is skipped if anything inside the
        ' Try throws.
        DATA_BASE.add_contraints(PROJECT.sqlce_con, PROJECT.constraint_table)

        ' Each row returned drives one create-and-copy pass in the loop below.
        sql_string = "SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE = 'TABLE'"
        sqlce_command = New SqlCeCommand(sql_string, PROJECT.sqlce_con)
        table_name_reader = sqlce_command.ExecuteReader

        MessageBox.Show("Starting to export user data it will take a while!!!")
        While table_name_reader.Read

            ' Loads the whole table into memory. Its columns give the Access schema, and its rows
            ' are the data inserted later.
            Dim table_data As DataTable = DATA_BASE.get_datatable("SELECT * FROM " & table_name_reader.Item("TABLE_NAME"), PROJECT.sqlce_con, CStr(table_name_reader.Item("TABLE_NAME")), Nothing, False)

            ' Collects this table's key columns in the order the reader returns them; they become
            ' the Access key constraint.
            sql_string = "SELECT * FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE WHERE TABLE_NAME = @table_name"
            sqlce_command = New SqlCeCommand(sql_string, PROJECT.sqlce_con)
            sqlce_command.Parameters.AddWithValue("@table_name", table_name_reader.Item("TABLE_NAME"))
            primary_key_reader = sqlce_command.ExecuteReader
            Dim primary_key As New ArrayList
            While primary_key_reader.Read
                primary_key.Add(primary_key_reader.Item("COLUMN_NAME"))
            End While
            primary_key_reader.Close()

            ' A running counter decides whether to close the parenthesis or add a comma. For
            ' columns A (String) and B (Int32) on table T, the result is CREATE TABLE T ([A]
            ' VARCHAR(200), [B] INTEGER).
            sql_string = "CREATE TABLE " & table_name_reader.Item("TABLE_NAME") & " ("
            Dim column_name_temp As Integer = 1
            For Each column_temp As DataColumn In table_data.Columns
                sql_string &= "[" & column_temp.ColumnName & "] " & get_corresponding_data_type(column_temp.DataType.ToString)
                If column_name_temp = table_data.Columns.Count Then
                    sql_string &= ")"
                Else
                    sql_string &= ", "
                End If
                column_name_temp += 1
            Next
            Dim access_command As New System.Data.OleDb.OleDbCommand(sql_string, access_con)
            access_command.ExecuteNonQuery()


            ' The constraint name is p plus the table name, e.g. pT for table T. The key columns
            ' are bracketed and joined with the same comma-or-close counter used above.
            sql_string = "ALTER TABLE " & table_name_reader.Item("TABLE_NAME") & " ADD CONSTRAINT p" & table_name_reader.Item("TABLE_NAME") & " Primary Key ("
            column_name_temp = 1
            For Each primary_key_temp As String In primary_key
                sql_string &= "[" & primary_key_temp & "]"
                If column_name_temp = primary_key.Count Then
                    sql_string &= ")"
                Else
                    sql_string &= ", "
                End If
                column_name_temp += 1
            Next
            access_command = New System.Data.OleDb.OleDbCommand(sql_string, access_con)
            access_command.ExecuteNonQuery()

            '' INSERT ALL DATA
            For Each row As DataRow In table_data.Rows
                ' Marking each row Added makes adapter.Update below send an INSERT for it instead
                ' of treating it as already stored.
                row.SetAdded()
            Next

            ' This SELECT gives the command builder the Access table's schema, from which it
            ' generates the INSERT and UPDATE commands.
            access_command = New OleDb.OleDbCommand("SELECT * FROM " & table_name_reader.Item("TABLE_NAME"), access_con)
            Dim adapter As New OleDb.OleDbDataAdapter(access_command)
            Dim builder As New OleDbCommandBuilder(adapter)
            ' Brackets around generated column names keep names that hold spaces or Jet keywords
            ' valid.
            builder.QuotePrefix = "["
            builder.QuoteSuffix = "]"
            adapter.InsertCommand = builder.GetInsertCommand()
            adapter.UpdateCommand = builder.GetUpdateCommand()
            ' Every Added row is written to the Access table through the generated INSERT.
            adapter.Update(table_data)
        End While
        table_name_reader.Close()
        MessageBox.Show("User Data exported successfully")
        Finally
            If table_name_reader IsNot Nothing Then table_name_reader.Close()
            If primary_key_reader IsNot Nothing Then primary_key_reader.Close()
            access_con.Close()
        End Try
        ' Keeps what drop_contraints returns so the next export can add the same constraints again
        ' at its start.
        PROJECT.constraint_table = DATA_BASE.drop_contraints(PROJECT.sqlce_con)

    End Sub

    ''' <summary>
    ''' Runs the same create-and-copy pass as export_user_data on copapp.saf through BASE.sqlce_con,
    ''' without the constraint add and drop steps.
    ''' </summary>
    Private Sub export_copert_data()

        If filepath.Equals("") Then Return

        Dim access_con_string As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & filepath & ";"

        Dim sqlce_command As SqlCeCommand
        Dim table_name_reader As SqlCeDataReader = Nothing, primary_key_reader As SqlCeDataReader = Nothing
        Dim sql_string As String
        Dim access_con As New OleDb.OleDbConnection(access_con_string)
        DATA_BASE.open_connection(BASE.sqlce_con, VARS.WOKING_PATH & "\copapp.saf", "YOUR_DATABASE_PASSWORD")
        access_con.Open()
        Try

        sql_string = "SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE = 'TABLE'"
        sqlce_command = New SqlCeCommand(sql_string, BASE.sqlce_con)
        table_name_reader = sqlce_command.ExecuteReader

        MessageBox.Show("Starting to export copert data it will take a while!!!")
        While table_name_reader.Read

            ' Here, unlike the user export, the table name is bracketed in the query that loads
            ' the data.
            Dim table_data As DataTable = DATA_BASE.get_datatable("SELECT * FROM [" & table_name_reader.Item("TABLE_NAME") & "]", BASE.sqlce_con, CStr(table_name_reader.Item("TABLE_NAME")), Nothing, False)

            sql_string = "SELECT * FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE WHERE TABLE_NAME = @table_name"
            sqlce_command = New SqlCeCommand(sql_string, BASE.sqlce_con)
            sqlce_command.Parameters.AddWithValue("@table_name", table_name_reader.Item("TABLE_NAME"))
            primary_key_reader = sqlce_command.ExecuteReader
            Dim primary_key As New ArrayList
            While primary_key_reader.Read
                primary_key.Add(primary_key_reader.Item("COLUMN_NAME"))
            End While
            primary_key_reader.Close()

            sql_string = "CREATE TABLE " & table_name_reader.Item("TABLE_NAME") & " ("
            Dim column_name_temp As Integer = 1
            For Each column_temp As DataColumn In table_data.Columns
                sql_string &= "[" & column_temp.ColumnName & "] " & get_corresponding_data_type(column_temp.DataType.ToString)
                If column_name_temp = table_data.Columns.Count Then
                    sql_string &= ")"
                Else
                    sql_string &= ", "
                End If
                column_name_temp += 1
            Next
            Dim access_command As New System.Data.OleDb.OleDbCommand(sql_string, access_con)
            access_command.ExecuteNonQuery()


            sql_string = "ALTER TABLE " & table_name_reader.Item("TABLE_NAME") & " ADD CONSTRAINT p" & table_name_reader.Item("TABLE_NAME") & " Primary Key ("
            column_name_temp = 1
            For Each primary_key_temp As String In primary_key
                sql_string &= "[" & primary_key_temp & "]"
                If column_name_temp = primary_key.Count Then
                    sql_string &= ")"
                Else
                    sql_string &= ", "
                End If
                column_name_temp += 1
            Next
            ' For C_INPUT_TRIP the text L_TRIP) is appended after the key list. When no key
            ' columns were read, the statement ends at "Primary Key (" and this completes it as a
            ' key on L_TRIP.
            If table_name_reader.Item("TABLE_NAME").Equals("C_INPUT_TRIP") Then
                sql_string &= "L_TRIP)"
            End If
            access_command = New System.Data.OleDb.OleDbCommand(sql_string, access_con)
            access_command.ExecuteNonQuery()

            '' INSERT ALL DATA
            For Each row As DataRow In table_data.Rows
                ' As in the user export, Added rows are what adapter.Update turns into INSERT
                ' statements.
                row.SetAdded()
            Next

            access_command = New OleDb.OleDbCommand("SELECT * FROM " & table_name_reader.Item("TABLE_NAME"), access_con)
            Dim adapter As New OleDb.OleDbDataAdapter(access_command)
            Dim builder As New OleDbCommandBuilder(adapter)
            builder.QuotePrefix = "["
            builder.QuoteSuffix = "]"
            adapter.InsertCommand = builder.GetInsertCommand()
            adapter.UpdateCommand = builder.GetUpdateCommand()
            adapter.Update(table_data)
        End While
        table_name_reader.Close()
        MessageBox.Show("Copert Data exported successfully")
        Finally
            If table_name_reader IsNot Nothing Then table_name_reader.Close()
            If primary_key_reader IsNot Nothing Then primary_key_reader.Close()
            access_con.Close()
        End Try

    End Sub

End Class
