' Stand-in for ErikEJ.SqlCe bulk copy (SqlCeBulkCopy) over the SQLite-based SQL Server Compact
' stand-in: source columns map to destination columns by name, ignoring case; source columns the
' table lacks are skipped. All rows go in one transaction through one prepared INSERT.
Namespace ErikEJ.SqlCe
    Public Class SqlCeBulkCopy
        Implements IDisposable
        Private ReadOnly connection As System.Data.SqlServerCe.SqlCeConnection

        Public Property DestinationTableName As String

        Public Sub New(connection As System.Data.SqlServerCe.SqlCeConnection)
            Me.connection = connection
        End Sub

        ''' <summary>Writes every row that is not deleted.</summary>
        Public Sub WriteToServer(table As DataTable)
            Write(table, Function(r) r.RowState <> DataRowState.Deleted)
        End Sub

        ''' <summary>Writes the rows in rowState (deleted rows never).</summary>
        Public Sub WriteToServer(table As DataTable, rowState As DataRowState)
            Write(table, Function(r) r.RowState = rowState AndAlso r.RowState <> DataRowState.Deleted)
        End Sub

        Private Sub Write(table As DataTable, take As Func(Of DataRow, Boolean))
            Dim db = connection.Fresh(), columns As New List(Of DataColumn)
            Using info = db.CreateCommand()
                info.CommandText = "SELECT name FROM pragma_table_info(@table)"
                info.Parameters.AddWithValue("@table", DestinationTableName)
                Using r = info.ExecuteReader()
                    While r.Read()
                        If table.Columns.Contains(r.GetString(0)) Then columns.Add(table.Columns(r.GetString(0)))
                    End While
                End Using
            End Using
            If columns.Count = 0 Then Throw New InvalidOperationException("No column of " & table.TableName & " matches table " & DestinationTableName & ".")
            Using tr = db.BeginTransaction(), insert = db.CreateCommand()
                insert.Transaction = tr
                insert.CommandText = "INSERT INTO [" & DestinationTableName & "] ([" & String.Join("], [", columns.Select(Function(c) c.ColumnName)) &
                    "]) VALUES (" & String.Join(", ", columns.Select(Function(c, i) "@p" & i)) & ")"
                Dim ps = columns.Select(Function(c, i) insert.Parameters.AddWithValue("@p" & i, DBNull.Value)).ToArray()
                For Each row In table.Rows.Cast(Of DataRow).Where(take).ToList()
                    For i = 0 To columns.Count - 1
                        ps(i).Value = System.Data.SqlServerCe.SqlCeDialect.ToDb(row(columns(i)))
                    Next
                    insert.ExecuteNonQuery()
                Next
                tr.Commit()
            End Using
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
