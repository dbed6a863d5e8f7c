' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: command, parameters, data
' reader, result set and data adapter. Results are read whole when the command runs, so no SQLite
' statement stays open to block other connections on the same file.
Namespace System.Data.SqlServerCe
    ''' <summary>
    ''' Only None and Scrollable exist here, while SQL Server Compact's enum also has Updatable,
    ''' Sensitive and Insensitive.
    ''' </summary>
    Public Enum ResultSetOptions
        None = 0
        Scrollable = 2
    End Enum

    Public Class SqlCeCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As SqlCeConnection
        Public ReadOnly Property Parameters As New SqlCeParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(commandText As String)
            Me.CommandText = commandText
        End Sub

        Public Sub New(commandText As String, connection As SqlCeConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        ' The SQLite command for the translated text with the bound parameters.
        Private Function Prepare(types As Dictionary(Of String, Type)) As SqliteCommand
            If Connection Is Nothing Then Throw New InvalidOperationException("The command has no connection.")
            Dim cmd = Connection.Fresh().CreateCommand()
            cmd.CommandText = SqlCeDialect.Translate(CommandText, types)
            For Each p In Parameters
                cmd.Parameters.AddWithValue(p.ParameterName, SqlCeDialect.ToDb(p.Value))
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = Prepare(New Dictionary(Of String, Type))
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As SqlCeDataReader
            Dim types As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
            Using cmd = Prepare(types), r = cmd.ExecuteReader()
                Return New SqlCeDataReader(r, types)
            End Using
        End Function

        ''' <summary>
        ''' The options argument is ignored: the result is the same read-only snapshot that
        ''' ExecuteReader builds, whereas SQL Server Compact honours scrolling and updating through
        ''' these options.
        ''' </summary>
        Public Function ExecuteResultSet(options As ResultSetOptions) As SqlCeResultSet
            Return New SqlCeResultSet(ExecuteReader())
        End Function

        Public Function ExecuteScalar() As Object
            Dim r = ExecuteReader()
            Return If(r.Read(), r(0), Nothing)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SqlCeParameter
        Public Property ParameterName As String
        ''' <summary>
        ''' SqlDbType is never read when the command runs, because Prepare binds only Value, whereas
        ''' SQL Server Compact types the parameter with it.
        ''' </summary>
        Public Property SqlDbType As SqlDbType
        Public Property Value As Object
    End Class

    Public Class SqlCeParameterCollection
        Inherits List(Of SqlCeParameter)

        Public Overloads Function Add(parameterName As String, type As SqlDbType) As SqlCeParameter
            Dim p As New SqlCeParameter With {.ParameterName = parameterName, .SqlDbType = type}
            Add(p)
            Return p
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As SqlCeParameter
            Dim p As New SqlCeParameter With {.ParameterName = parameterName, .Value = value}
            Add(p)
            Return p
        End Function
    End Class

    Public Class SqlCeDataReader
        Implements IDisposable
        Friend Names As String(), Types As Type(), Rows As New List(Of Object())
        Private position As Integer = -1

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Reads all rows. A column's type comes from types (by name), else from its declared SQL CE
        ''' type, else from its values (real Double, integer Int32/Int64, text String; all NULL Double).
        ''' </summary>
        Friend Sub New(r As SqliteDataReader, types As Dictionary(Of String, Type))
            Dim n = r.FieldCount
            ReDim Names(n - 1), Me.Types(n - 1)
            For i = 0 To n - 1
                Names(i) = r.GetName(i)
                If Not types.TryGetValue(Names(i), Me.Types(i)) Then Me.Types(i) = SqlCeDialect.ClrType(r.GetDataTypeName(i))
            Next
            While r.Read()
                Dim v(n - 1) As Object
                r.GetValues(v)
                Rows.Add(v)
            End While
            For i = 0 To n - 1
                Dim values = Rows.Select(Function(x) x(i)).Where(Function(x) x IsNot DBNull.Value).ToList()
                If Me.Types(i) Is Nothing Then
                    If values.Any(Function(x) TypeOf x Is String) Then
                        Me.Types(i) = GetType(String)
                    ElseIf values.All(Function(x) TypeOf x Is Long AndAlso CLng(x) >= Integer.MinValue AndAlso CLng(x) <= Integer.MaxValue) Then
                        Me.Types(i) = If(values.Count = 0, GetType(Double), GetType(Integer))
                    Else
                        Me.Types(i) = If(values.Any(Function(x) TypeOf x Is Double), GetType(Double), values(0).GetType())
                    End If
                End If
                For Each row In Rows
                    If row(i) IsNot DBNull.Value AndAlso row(i).GetType() IsNot Me.Types(i) Then row(i) = Convert.ChangeType(row(i), Me.Types(i), Globalization.CultureInfo.InvariantCulture)
                Next
            Next
        End Sub

        Public ReadOnly Property FieldCount As Integer
            Get
                Return Names.Length
            End Get
        End Property

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Rows.Count > 0
            End Get
        End Property

        Public Function Read() As Boolean
            position += 1
            Return position < Rows.Count
        End Function

        Default Public ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return Rows(position)(ordinal)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Dim i = Array.FindIndex(Names, Function(x) x.Equals(name, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New IndexOutOfRangeException(name)
                Return Rows(position)(i)
            End Get
        End Property

        Public Function GetName(ordinal As Integer) As String
            Return Names(ordinal)
        End Function

        Public Function IsDBNull(ordinal As Integer) As Boolean
            Return Rows(position)(ordinal) Is DBNull.Value
        End Function

        ''' <summary>
        ''' Close does nothing here, because the rows are already in memory, so Read still works
        ''' after Close, whereas a closed SQL Server Compact reader throws on Read.
        ''' </summary>
        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SqlCeResultSet
        Inherits SqlCeDataReader

        Friend Sub New(r As SqlCeDataReader)
            Names = r.Names
            Types = r.Types
            Rows = r.Rows
        End Sub
    End Class

    Public Class SqlCeDataAdapter
        Implements IDisposable
        Private ReadOnly command As SqlCeCommand

        Public Sub New(selectCommand As SqlCeCommand)
            command = selectCommand
        End Sub

        ''' <summary>Adds the result columns (typed as SQL CE types them) and rows, which end Unchanged.</summary>
        Public Function Fill(table As DataTable) As Integer
            Dim r = command.ExecuteReader(), known = table.Columns.Count, ordinals(r.FieldCount - 1) As Integer
            For i = 0 To r.FieldCount - 1
                Dim name = r.Names(i), k = 0
                While table.Columns.Contains(name) AndAlso table.Columns(name).Ordinal >= known
                    k += 1
                    name = r.Names(i) & k
                End While
                ordinals(i) = If(table.Columns.Contains(name), table.Columns(name), table.Columns.Add(name, r.Types(i))).Ordinal
            Next
            table.BeginLoadData()
            For Each row In r.Rows
                Dim v(table.Columns.Count - 1) As Object
                For i = 0 To row.Length - 1
                    v(ordinals(i)) = row(i)
                Next
                table.LoadDataRow(v, True)
            Next
            table.EndLoadData()
            Return r.Rows.Count
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
