' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: translates the SQL CE dialect
' the program writes into SQLite SQL and gives result columns the .NET types SQL CE gives.
Namespace System.Data.SqlServerCe
    Friend Module SqlCeDialect
        Private Const Ic As RegexOptions = RegexOptions.IgnoreCase
        Private Const Name = "(\[[^\]]+\]|[^\s\[\]()]+)"
        Private ReadOnly AddPk As New Regex("^\s*ALTER\s+TABLE\s+" & Name & "\s+ADD\s+CONSTRAINT\s+" & Name & "\s+PRIMARY\s+KEY\s*\((.*)\)\s*$", Ic Or RegexOptions.Singleline)
        Private ReadOnly DropPk As New Regex("^\s*ALTER\s+TABLE\s+" & Name & "\s+DROP\s+CONSTRAINT\s+" & Name & "\s*$", Ic)
        Private ReadOnly ConvertCall As New Regex("\bCONVERT\s*\(", Ic)
        Private ReadOnly SchemaView As New Regex("\bINFORMATION_SCHEMA\.(\w+)", Ic)
        Private ReadOnly FromWord As New Regex("\bFROM\b", Ic)
        Private ReadOnly AliasEnd As New Regex("\s+AS\s+(?:\[([^\]]*)\]|(\w+))\s*$", Ic)

        ' Primary keys are the unique indexes made by CREATE INDEX (not sqlite_autoindex).
        Private Const Keys = " FROM sqlite_master m, pragma_index_list(m.name) l, pragma_index_info(l.name) i WHERE m.type = 'table' AND l.[unique] = 1 AND l.origin = 'c'"
        Private Const UserTables = " FROM sqlite_master m WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite!_%' ESCAPE '!'"
        Private ReadOnly Views As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"TABLES", "SELECT m.name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE" & UserTables},
            {"COLUMNS", "SELECT TABLE_NAME, COLUMN_NAME, ORDINAL_POSITION, CASE D WHEN 'decimal' THEN 'numeric' ELSE D END AS DATA_TYPE," &
                " CASE WHEN D IN ('nvarchar', 'nchar') THEN CAST(A AS INTEGER) WHEN D = 'ntext' THEN 536870911 END AS CHARACTER_MAXIMUM_LENGTH," &
                " CASE WHEN D IN ('numeric', 'decimal') THEN CAST(A AS INTEGER) END AS NUMERIC_PRECISION," &
                " CASE WHEN D IN ('numeric', 'decimal') THEN CASE WHEN instr(A, ',') > 0 THEN CAST(substr(A, instr(A, ',') + 1) AS INTEGER) ELSE 0 END END AS NUMERIC_SCALE," &
                " CASE WHEN NN THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, COLUMN_DEFAULT" &
                " FROM (SELECT *, CASE WHEN instr(T, '(') > 0 THEN rtrim(substr(T, 1, instr(T, '(') - 1)) ELSE T END AS D, substr(T, instr(T, '(') + 1) AS A" &
                " FROM (SELECT m.name AS TABLE_NAME, p.name AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, lower(trim(p.type)) AS T, p.[notnull] AS NN, p.dflt_value AS COLUMN_DEFAULT" &
                UserTables.Replace(" WHERE", ", pragma_table_info(m.name) p WHERE") & "))"},
            {"INDEXES", "SELECT m.name AS TABLE_NAME, l.name AS INDEX_NAME, i.name AS COLUMN_NAME, i.seqno + 1 AS ORDINAL_POSITION, 1 AS PRIMARY_KEY, 1 AS [UNIQUE]" & Keys},
            {"KEY_COLUMN_USAGE", "SELECT m.name AS TABLE_NAME, l.name AS CONSTRAINT_NAME, i.name AS COLUMN_NAME, i.seqno + 1 AS ORDINAL_POSITION" & Keys}}
        Private ReadOnly ViewTypes As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase) From {
            {"ORDINAL_POSITION", GetType(Integer)}, {"CHARACTER_MAXIMUM_LENGTH", GetType(Integer)}, {"NUMERIC_PRECISION", GetType(Short)},
            {"NUMERIC_SCALE", GetType(Short)}, {"PRIMARY_KEY", GetType(Boolean)}, {"UNIQUE", GetType(Boolean)}, {"TABLE_NAME", GetType(String)},
            {"TABLE_TYPE", GetType(String)}, {"COLUMN_NAME", GetType(String)}, {"DATA_TYPE", GetType(String)}, {"IS_NULLABLE", GetType(String)},
            {"COLUMN_DEFAULT", GetType(String)}, {"INDEX_NAME", GetType(String)}, {"CONSTRAINT_NAME", GetType(String)}}

        ''' <summary>The .NET type SQL CE gives a column of this type name ("smallint", "nvarchar(100)"...); Nothing if unknown.</summary>
        Function ClrType(typeName As String) As Type
            Select Case Regex.Replace(If(typeName, ""), "\(.*", "").Trim().ToLowerInvariant()
                Case "smallint" : Return GetType(Short)
                Case "int", "integer" : Return GetType(Integer)
                Case "bigint" : Return GetType(Long)
                Case "tinyint" : Return GetType(Byte)
                Case "bit" : Return GetType(Boolean)
                Case "float" : Return GetType(Double)
                Case "real" : Return GetType(Single)
                Case "numeric", "decimal" : Return GetType(Decimal)
                Case "nvarchar", "nchar", "ntext" : Return GetType(String)
                Case "datetime" : Return GetType(DateTime)
            End Select
            ' Other SQL CE types, such as money, uniqueidentifier, varbinary or image, get Nothing
            ' here, although SQL CE maps each of them to a .NET type.
            Return Nothing
        End Function

        ''' <summary>
        ''' SQLite text for a SQL CE statement. Result column types the SQL itself decides (CONVERT,
        ''' COUNT, SUM, INFORMATION_SCHEMA columns) are added to types by column name.
        ''' </summary>
        Function Translate(sql As String, types As Dictionary(Of String, Type)) As String
            Dim m = AddPk.Match(sql)
            ' A SQL CE primary key becomes only a unique index here, so its columns are not made
            ' NOT NULL and SQLite lets the index hold several NULL keys, where SQL CE rejects NULL
            ' in a primary key column.
            If m.Success Then Return "CREATE UNIQUE INDEX [" & Bare(m.Groups(2).Value) & "] ON [" & Bare(m.Groups(1).Value) & "] (" & m.Groups(3).Value & ")"
            m = DropPk.Match(sql)
            If m.Success Then Return "DROP INDEX [" & Bare(m.Groups(2).Value) & "]"
            SelectTypes(sql, types)
            ' CONVERT(type, expr) becomes CAST(expr AS affinity); inner CONVERTs are met on later rounds.
            m = ConvertCall.Match(sql)
            While m.Success
                Dim start = m.Index + m.Length, rest = Mask(sql.Substring(start))
                Dim comma = rest.IndexOf(","c), close = rest.IndexOf(")"c)
                If comma < 0 OrElse close < comma Then Exit While
                sql = sql.Substring(0, m.Index) & "CAST(" & sql.Substring(start + comma + 1, close - comma - 1) & " AS " &
                    Affinity(ClrType(sql.Substring(start, comma))) & ")" & sql.Substring(start + close + 1)
                m = ConvertCall.Match(sql)
            End While
            ' GETDATE() gives the local time as text with milliseconds here, where SQL CE returns
            ' a datetime value.
            sql = Regex.Replace(sql, "\bGETDATE\s*\(\s*\)", "strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime')", Ic)
            ' SQL CE ends a number at the first letter ("= 14GROUP BY"); SQLite needs the space.
            sql = Regex.Replace(sql, "\[[^\]]*\]|'(?:[^']|'')*'|(?<![\w.])\d+(?:\.\d+)?(?=[a-df-z])", Function(x) If(Char.IsDigit(x.Value(0)), x.Value & " ", x.Value), Ic)
            ' INFORMATION_SCHEMA.X becomes a common table expression IS_X built from the SQLite catalog.
            Dim used = SchemaView.Matches(sql).Cast(Of Match).Select(Function(v) v.Groups(1).Value.ToUpperInvariant()).Distinct().Where(AddressOf Views.ContainsKey).ToList()
            If used.Count > 0 Then
                For Each kv In ViewTypes
                    If Not types.ContainsKey(kv.Key) Then types(kv.Key) = kv.Value
                Next
                sql = "WITH " & String.Join(", ", used.Select(Function(v) "IS_" & v & " AS (" & Views(v) & ")")) & " " & SchemaView.Replace(sql, "IS_$1")
            End If
            Return sql
        End Function

        ' Types of the aliased items of the top-level select list, where the expression decides them.
        Private Sub SelectTypes(sql As String, types As Dictionary(Of String, Type))
            Dim masked = Mask(sql)
            Dim head = Regex.Match(masked, "^\s*SELECT\s+(DISTINCT\s+)?", Ic)
            If Not head.Success Then Return
            Dim tail = FromWord.Match(masked, head.Length)
            Dim [stop] = If(tail.Success, tail.Index, sql.Length), i = head.Length
            Do
                Dim comma = masked.IndexOf(","c, i, [stop] - i)
                Dim item = sql.Substring(i, If(comma < 0, [stop], comma) - i)
                Dim a = AliasEnd.Match(item)
                If a.Success Then
                    Dim expr = item.Substring(0, a.Index).Trim(), t As Type = Nothing
                    Dim cv = Regex.Match(expr, "\bCONVERT\s*\(\s*(\w+)", Ic)
                    If Regex.IsMatch(expr, "^COUNT\s*\(", Ic) Then
                        t = GetType(Integer)
                    ElseIf cv.Success Then
                        t = ClrType(cv.Groups(1).Value)
                        If Regex.IsMatch(expr, "^SUM\s*\(", Ic) AndAlso {GetType(Short), GetType(Byte), GetType(Boolean)}.Contains(t) Then t = GetType(Integer)
                    ElseIf Regex.IsMatch(expr, "^(SUM|AVG)\s*\(", Ic) Then
                        t = GetType(Double)
                    End If
                    If t IsNot Nothing Then types(a.Groups(1).Value & a.Groups(2).Value) = t
                End If
                If comma < 0 Then Exit Do
                i = comma + 1
            Loop
        End Sub

        ' The text with quoted names, string literals and parenthesised parts (parentheses included)
        ' blanked out, so top-level commas, keywords and an unmatched ")" can be found by position.
        Private Function Mask(s As String) As String
            Dim b = s.ToCharArray(), depth = 0, quote = ChrW(0)
            For i = 0 To b.Length - 1
                Dim c = b(i)
                If quote <> ChrW(0) Then
                    If c = quote Then quote = ChrW(0)
                ElseIf c = "'"c OrElse c = "["c Then
                    quote = If(c = "["c, "]"c, "'"c)
                ElseIf c = "("c Then
                    depth += 1
                ElseIf c = ")"c AndAlso depth > 0 Then
                    depth -= 1
                ElseIf depth = 0 Then
                    Continue For
                End If
                b(i) = "_"c
            Next
            Return New String(b)
        End Function

        Private Function Bare(name As String) As String
            Return name.Trim("["c, "]"c)
        End Function

        Private Function Affinity(t As Type) As String
            Select Case Type.GetTypeCode(t)
                Case TypeCode.String, TypeCode.DateTime : Return "TEXT"
                Case TypeCode.Double, TypeCode.Single, TypeCode.Decimal : Return "REAL"
            End Select
            Return "INTEGER"
        End Function

        ''' <summary>A parameter or bulk-copy value as stored: bit 0/1, datetime as text, decimal as real.</summary>
        Function ToDb(v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
            If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
            ' A decimal is stored as a Double, so digits beyond Double precision are lost, unlike
            ' a SQL CE numeric column, which keeps the exact decimal.
            If TypeOf v Is Decimal Then Return CDbl(v)
            If TypeOf v Is [Enum] Then Return Convert.ToInt64(v)
            Return v
        End Function

        ''' <summary>The Data Source of a SQL CE connection string (other keywords, password included, are ignored).</summary>
        Function DataSource(connectionString As String) As String
            For Each part In connectionString.Split(";"c)
                Dim kv = part.Split({"="c}, 2)
                If kv.Length = 2 AndAlso kv(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then
                    Return If(IO.Path.DirectorySeparatorChar = "/"c, kv(1).Trim().Replace("\", "/"), kv(1).Trim())
                End If
            Next
            Throw New ArgumentException("The connection string has no Data Source.")
        End Function

        ''' <summary>Opens the existing database file of a connection string; several connections may share a file.</summary>
        Function OpenFile(connectionString As String) As SqliteConnection
            Dim path = DataSource(connectionString)
            ' A missing file throws FileNotFoundException here, where SQL CE reports a missing
            ' database file with a SqlCeException.
            If Not IO.File.Exists(path) Then Throw New IO.FileNotFoundException("The database file cannot be found.", path)
            Dim c As New SqliteConnection("Data Source=" & path)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = "PRAGMA busy_timeout = 30000"
                cmd.ExecuteNonQuery()
            End Using
            Return c
        End Function
    End Module
End Namespace
