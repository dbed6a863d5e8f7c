' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: connection and engine.
' A database file is a plain SQLite 3 file; password and encryption keywords are ignored.
Namespace System.Data.SqlServerCe
    Public Class SqlCeConnection
        Implements IDisposable
        Friend Sqlite As SqliteConnection

        Public Property ConnectionString As String

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Sqlite Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        ''' <summary>Opens the file named by Data Source; like SQL CE, a missing file is an error, not created.</summary>
        Public Sub Open()
            If Sqlite IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Sqlite = SqlCeDialect.OpenFile(ConnectionString)
        End Sub

        ''' <summary>
        ''' The SQLite connection, its schema reloaded first if another connection changed it (a
        ''' statement prepared on an outdated schema gives the old columns once).
        ''' </summary>
        Friend Function Fresh() As SqliteConnection
            If Sqlite Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            Using cmd = Sqlite.CreateCommand()
                cmd.CommandText = "SELECT 1 FROM sqlite_master WHERE 0"
                cmd.ExecuteNonQuery()
            End Using
            Return Sqlite
        End Function

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class SqlCeEngine
        Implements IDisposable
        Private ReadOnly source As String

        Public Sub New(connectionString As String)
            source = connectionString
        End Sub

        ''' <summary>Reclaims free pages (VACUUM).</summary>
        Public Sub Shrink()
            Vacuum(Nothing)
        End Sub

        ''' <summary>Rebuilds the database in place, or into the Data Source of destinationConnectionString.</summary>
        Public Sub Compact(destinationConnectionString As String)
            Dim target = If(String.IsNullOrEmpty(destinationConnectionString), Nothing, IO.Path.GetFullPath(SqlCeDialect.DataSource(destinationConnectionString)))
            Vacuum(If(target = IO.Path.GetFullPath(SqlCeDialect.DataSource(source)), Nothing, target))
        End Sub

        Private Sub Vacuum(target As String)
            Using c = SqlCeDialect.OpenFile(source), cmd = c.CreateCommand()
                cmd.CommandText = If(target Is Nothing, "VACUUM", "VACUUM INTO @target")
                cmd.Parameters.AddWithValue("@target", target)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
