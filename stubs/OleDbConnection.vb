' Stands in for System.Data.OleDb (the Jet/ACE OLE DB providers), which Mono does not implement, over SQLite
' (Mono.Data.Sqlite). An Access database or Excel workbook is a SQLite file at the path "Data Source" names (sheet
' Sheet1 is table Sheet1$); a Text ISAM folder is read into an in-memory database, one table per file; SQL Server and
' Oracle databases are SQLite files kept per server and database name in CALLAVEL_SERVER_DB_DIR
' (default ~/.local/share/CallaVel/servers). Stored declared types: INTEGER PRIMARY KEY AUTOINCREMENT (AutoNumber),
' LONG, SHORT, BYTE, VARCHAR(n), MEMO TEXT, BIT (0/1), DATETIME ('yyyy/MM/dd HH:mm:ss'), CURRENCY, DOUBLE, SINGLE.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Inherits DbConnection

        ' Hidden column that lets SQLite hold a table created with no columns; no reader or schema shows it.
        Friend Const Empty As String = "__empty__"
        Private Const Id As String = "(\[[^\]]+\]|""[^""]+""|[^\s(\[;]+)"
        Private cs As String = ""
        Friend Db As SqliteConnection
        Private textDir As String
        Private ReadOnly loaded As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            cs = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return cs
            End Get
            Set(ByVal value As String)
                cs = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Prop("Data Source")
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' Fixed value that is returned even while the connection is closed, whereas the
                ' real OleDbConnection reports the provider's own version and throws
                ' InvalidOperationException when closed.
                Return "12.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Db Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Private Function Prop(ByVal key As String) As String
            Dim b As New DbConnectionStringBuilder()
            b.ConnectionString = cs
            Dim v As Object = Nothing
            Return If(b.TryGetValue(key, v), CStr(v).Trim(), "")
        End Function

        Public Overrides Sub Open()
            If Db IsNot Nothing Then Throw New InvalidOperationException("接続は既に開かれています。")
            Dim prov = Prop("Provider").ToUpperInvariant(), src = Prop("Data Source").Replace("\", "/"), file As String
            textDir = Nothing
            loaded.Clear()
            ' For SQL Server and Oracle providers no server is contacted: Password and the other
            ' credentials are never read, and the names only pick a local SQLite file, while the
            ' real providers authenticate against the named server.
            If prov.StartsWith("SQL") OrElse prov.Contains("ORA") Then
                Dim dir = Environment.GetEnvironmentVariable("CALLAVEL_SERVER_DB_DIR")
                If String.IsNullOrEmpty(dir) Then dir = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CallaVel", "servers")
                IO.Directory.CreateDirectory(dir)
                Dim name = Prop("Database") & Prop("Initial Catalog")
                If name = "" Then name = Prop("User ID")
                file = IO.Path.Combine(dir, Regex.Replace(If(Prop("Server") <> "", Prop("Server"), src) & "_" & name, "[^\w.-]", "_") & ".db")
            ElseIf prov.StartsWith("MICROSOFT.JET.OLEDB") OrElse prov.StartsWith("MICROSOFT.ACE.OLEDB") Then
                If Prop("Extended Properties").StartsWith("text", StringComparison.OrdinalIgnoreCase) Then
                    If Not IO.Directory.Exists(src) Then Throw New IO.DirectoryNotFoundException("'" & src & "' は有効なパスではありません。")
                    textDir = src
                    file = ":memory:"
                ElseIf IO.File.Exists(src) Then
                    file = src
                Else
                    Throw New IO.FileNotFoundException("ファイル '" & src & "' が見つかりませんでした。", src)
                End If
            Else
                Throw New InvalidOperationException("'" & Prop("Provider") & "' プロバイダーはローカルのコンピューターに登録されていません。")
            End If
            Dim b As New SqliteConnectionStringBuilder()
            b.DataSource = file
            b.DefaultTimeout = 30
            ' SQLite never creates the file: a path that only MONO_IOMAP's case-insensitive lookup found fails as missing.
            b.FailIfMissing = textDir Is Nothing AndAlso file = src
            Db = New SqliteConnection(b.ToString())
            Try
                Db.Open()
                ' Reading the schema rejects a file that is not a database, as Jet rejects it on Open.
                Sql("PRAGMA schema_version").Dispose()
                If prov.Contains("ORA") Then Sql("CREATE TEMP VIEW USER_TABLES AS SELECT name AS TABLE_NAME FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite!_%' ESCAPE '!'").Dispose()
            Catch
                Close()
                Throw
            End Try
        End Sub

        Public Overrides Sub Close()
            If Db IsNot Nothing Then Db.Dispose()
            Db = Nothing
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            ' Always throws, while the real OleDbConnection switches the current database of an
            ' open connection when the provider allows it.
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            ' Always throws NotSupportedException, so BeginTransaction never works here, unlike
            ' the real OleDbConnection, which starts a provider transaction.
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        ' Runs SQLite SQL with the values bound to @p0, @p1, ... in the form this stand-in stores them.
        Friend Function Sql(ByVal text As String, ParamArray values() As Object) As SqliteDataReader
            Dim c = Db.CreateCommand()
            c.CommandText = text
            For i = 0 To values.Length - 1
                c.Parameters.Add(New SqliteParameter("@p" & i, OleDbParameter.ToDb(values(i))))
            Next
            Return c.ExecuteReader()
        End Function

        ' Tables: TABLE_NAME at 2, TABLE_TYPE at 3. Columns: COLUMN_NAME at 3, DATA_TYPE as the OleDbType code
        ' (202 Text, 203 Memo, 3 Long, ...), CHARACTER_MAXIMUM_LENGTH for Text/Memo. Restrictions compare case-insensitively.
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            ' Only the Tables and Columns rowsets are supported and any other Guid throws
            ' NotSupportedException, while the real method serves every rowset the provider
            ' offers. On a closed connection the Sql call fails with NullReferenceException rather
            ' than the real class's InvalidOperationException.
            Dim tables = schema = OleDbSchemaGuid.Tables
            If Not tables AndAlso schema <> OleDbSchemaGuid.Columns Then Throw New NotSupportedException()
            Dim t As New DataTable("SchemaTable")
            For Each c In If(tables, "TABLE_CATALOG TABLE_SCHEMA TABLE_NAME TABLE_TYPE", "TABLE_CATALOG TABLE_SCHEMA TABLE_NAME COLUMN_NAME ORDINAL_POSITION IS_NULLABLE DATA_TYPE CHARACTER_MAXIMUM_LENGTH").Split(" "c)
                ' The result has only these columns, and TABLE_TYPE is only TABLE or VIEW, fewer
                ' than the real rowsets return.
                t.Columns.Add(c, If(c = "IS_NULLABLE", GetType(Boolean), If(c.StartsWith("TABLE") OrElse c = "COLUMN_NAME", GetType(String), GetType(Integer))))
            Next
            Using r = Sql(If(tables, "SELECT NULL, NULL, name, CASE type WHEN 'view' THEN 'VIEW' ELSE 'TABLE' END FROM sqlite_master m",
                             "SELECT NULL, NULL, m.name, p.name, p.cid + 1, p.""notnull"" = 0, p.type, 0 FROM sqlite_master m JOIN pragma_table_info(m.name) p ON p.name <> '" & Empty & "'") &
                          " WHERE m.type IN ('table', 'view') AND m.name NOT LIKE 'sqlite!_%' ESCAPE '!' ORDER BY 3 COLLATE NOCASE" & If(tables, "", ", 5"))
                While r.Read()
                    Dim v(t.Columns.Count - 1) As Object
                    r.GetValues(v)
                    If Not tables Then
                        Dim decl = CStr(v(6)), code = OleDbDataReader.TypeCode(decl)
                        v(6) = code
                        v(7) = If(code >= 202, OleDbDataReader.Size(code, decl), DBNull.Value)
                    End If
                    If Enumerable.Range(0, Math.Min(If(restrictions, {}).Length, v.Length)).All(Function(i) restrictions(i) Is Nothing OrElse String.Equals(CStr(restrictions(i)), CStr(v(i)), StringComparison.OrdinalIgnoreCase)) Then t.Rows.Add(v)
                End While
            End Using
            Return t
        End Function

        ' Text ISAM: a file of the folder named in the SQL as name.csv, [name.csv] or [name#csv] is loaded as table [name.csv].
        Friend Function MapText(ByVal text As String) As String
            If textDir Is Nothing Then Return text
            For Each f In IO.Directory.GetFiles(textDir)
                Dim n = IO.Path.GetFileName(f), x = IO.Path.GetExtension(n)
                If x = "" Then Continue For
                Dim re As New Regex("\[?(?<![\w.])" & Regex.Escape(IO.Path.GetFileNameWithoutExtension(n)) & "[.#]" & Regex.Escape(x.Substring(1)) & "(?![\w.])\]?", RegexOptions.IgnoreCase)
                If Not re.IsMatch(text) Then Continue For
                If loaded.Add(n) Then LoadText(f, n)
                text = re.Replace(text, "[" & n & "]")
            Next
            Return text
        End Function

        ' Header row gives the column names. Unquoted columns whose values are all whole numbers, numbers, True/False or
        ' dates become Long, Double, Yes/No or Date; others are Text (Memo past 255 characters). An unquoted empty field is Null.
        Private Sub LoadText(ByVal path As String, ByVal name As String)
            ' Always decodes as code page 932 and guesses the types itself. A schema.ini in the
            ' folder is never read, whereas the Jet text driver takes column names, types and
            ' character set from one when it is present.
            Dim text = IO.File.ReadAllText(path, Encoding.GetEncoding(932))
            Dim rows As New List(Of List(Of String)), row As New List(Of String), f As New StringBuilder(), quoted As New HashSet(Of Integer)
            Dim inQ = False, wasQ = False
            For i = 0 To text.Length
                Dim c = If(i < text.Length, text(i), ControlChars.Lf)
                If inQ Then
                    If c <> """"c Then
                        f.Append(c)
                    ElseIf i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                        f.Append(c)
                        i += 1
                    Else
                        inQ = False
                    End If
                ElseIf c = """"c Then
                    inQ = True
                    wasQ = True
                ElseIf c = ","c OrElse c = ControlChars.Lf OrElse c = ControlChars.Cr Then
                    If c = ","c OrElse row.Count > 0 OrElse f.Length > 0 OrElse wasQ Then
                        If wasQ AndAlso rows.Count > 0 Then quoted.Add(row.Count)
                        row.Add(If(f.Length = 0 AndAlso Not wasQ, Nothing, f.ToString()))
                        f.Clear()
                        wasQ = False
                        If c <> ","c Then
                            rows.Add(row)
                            row = New List(Of String)()
                        End If
                    End If
                Else
                    f.Append(c)
                End If
            Next
            If rows.Count = 0 Then rows.Add(New List(Of String) From {"F1"})
            Dim head = rows(0), types(head.Count - 1) As String, defs As New List(Of String), inv = CultureInfo.InvariantCulture
            rows.RemoveAt(0)
            For j = 0 To head.Count - 1
                Dim k = j, vals = rows.Where(Function(r) k < r.Count AndAlso Not String.IsNullOrEmpty(r(k))).Select(Function(r) r(k)).ToList()
                If quoted.Contains(j) OrElse vals.Count = 0 Then
                    types(j) = "VARCHAR(255)"
                ElseIf vals.All(Function(v) Integer.TryParse(v, NumberStyles.AllowLeadingSign, inv, 0)) Then
                    types(j) = "LONG"
                ElseIf vals.All(Function(v) Double.TryParse(v, NumberStyles.Float, inv, 0)) Then
                    types(j) = "DOUBLE"
                ElseIf vals.All(Function(v) Boolean.TryParse(v, False)) Then
                    types(j) = "BIT"
                ElseIf vals.All(Function(v) Date.TryParse(v, inv, DateTimeStyles.None, Nothing)) Then
                    types(j) = "DATETIME"
                Else
                    types(j) = "VARCHAR(255)"
                End If
                If types(j) = "VARCHAR(255)" AndAlso vals.Any(Function(v) v.Length > 255) Then types(j) = "MEMO TEXT"
                defs.Add("[" & If(String.IsNullOrEmpty(head(j)), "F" & (j + 1), head(j).Replace("]", "")) & "] " & types(j))
            Next
            Sql("CREATE TABLE [" & name & "] (" & String.Join(", ", defs) & ")").Dispose()
            Using tx = Db.BeginTransaction()
                For Each r In rows
                    Dim v(head.Count - 1) As Object
                    For j = 0 To v.Length - 1
                        Dim s = If(j < r.Count, r(j), Nothing)
                        If s Is Nothing OrElse (s = "" AndAlso Not types(j).StartsWith("VARCHAR") AndAlso types(j) <> "MEMO TEXT") Then
                            v(j) = DBNull.Value
                        ElseIf types(j) = "BIT" Then
                            v(j) = Boolean.Parse(s)
                        ElseIf types(j) = "DATETIME" Then
                            v(j) = Date.Parse(s, inv)
                        Else
                            v(j) = s
                        End If
                    Next
                    Sql("INSERT INTO [" & name & "] VALUES (" & String.Join(", ", Enumerable.Range(0, v.Length).Select(Function(k) "@p" & k)) & ")", v).Dispose()
                Next
                tx.Commit()
            End Using
        End Sub

        ' Jet DDL to SQLite: Jet types become the stored vocabulary (a Yes/No column stores Null as False, as Jet does),
        ' a CREATE TABLE with no columns gets the hidden column, and ALTER TABLE ... ADD Counter / DROP / ADD to a column-less table rebuild the table.
        Friend Function Ddl(ByVal text As String) As String
            Dim m = Regex.Match(text, "^\s*CREATE\s+TABLE\s+" & Id & "\s*(?:\((.*)\))?[\s;]*$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            If m.Success Then
                Dim defs As New List(Of String), d = m.Groups(2).Value, depth = 0, st = 0
                If d.Trim() = "" Then defs.Add("[" & Empty & "]")
                For k = 0 To If(d.Trim() = "", -1, d.Length)
                    If k = d.Length OrElse (d(k) = ","c AndAlso depth = 0) Then
                        defs.Add(ColDef(d.Substring(st, k - st)))
                        st = k + 1
                    ElseIf d(k) = "("c Then
                        depth += 1
                    ElseIf d(k) = ")"c Then
                        depth -= 1
                    End If
                Next
                Return "CREATE TABLE " & m.Groups(1).Value & " (" & String.Join(", ", defs) & ")"
            End If
            m = Regex.Match(text, "^\s*ALTER\s+TABLE\s+" & Id & "\s+(ADD|DROP)\s+(?:COLUMN\s+)?(.+?)[\s;]*$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            If Not m.Success Then Return text
            Dim t = m.Groups(1).Value, def = m.Groups(3).Value
            If m.Groups(2).Value.ToUpperInvariant() = "DROP" Then
                Rebuild(t, def.Trim("["c, "]"c, """"c), Nothing)
                Return "SELECT 0 WHERE 0"
            End If
            def = ColDef(def)
            Using r = Sql("SELECT 1 FROM pragma_table_info(@p0) WHERE name = @p1", t.Trim("["c, "]"c, """"c), Empty)
                If Not def.Contains("AUTOINCREMENT") AndAlso Not r.Read() Then Return "ALTER TABLE " & t & " ADD COLUMN " & def
            End Using
            Rebuild(t, Empty, def)
            Return "SELECT 0 WHERE 0"
        End Function

        Private Shared Function ColDef(ByVal d As String) As String
            Dim m = Regex.Match(d, "^\s*" & Id & "\s+(\w+)\s*(?:\(\s*(\d*)[^)]*\))?(.*)$", RegexOptions.Singleline)
            If Not m.Success Then Return d
            Dim n = m.Groups(3).Value, rest = m.Groups(4).Value, t As String
            Select Case m.Groups(2).Value.ToUpperInvariant()
                Case "COUNTER", "AUTOINCREMENT", "IDENTITY" : t = "INTEGER PRIMARY KEY AUTOINCREMENT"
                Case "TEXT" : t = If(n = "", "MEMO TEXT", "VARCHAR(" & n & ")")
                Case "VARCHAR", "CHAR", "NVARCHAR", "NCHAR", "CHARACTER", "STRING", "ALPHANUMERIC" : t = "VARCHAR(" & If(n = "", "255", n) & ")"
                Case "MEMO", "LONGTEXT", "LONGCHAR", "NOTE", "NTEXT" : t = "MEMO TEXT"
                Case "LONG", "INTEGER", "INT", "INTEGER4" : t = "LONG"
                Case "SHORT", "SMALLINT", "INTEGER2" : t = "SHORT"
                Case "BYTE", "TINYINT", "INTEGER1" : t = "BYTE"
                Case "BIT", "YESNO", "LOGICAL", "LOGICAL1", "BOOLEAN" : t = "BIT" & If(rest.ToUpperInvariant().Contains("NULL"), "", " NOT NULL ON CONFLICT REPLACE DEFAULT 0")
                Case "DATETIME", "DATE", "TIME", "TIMESTAMP" : t = "DATETIME"
                Case "CURRENCY", "MONEY" : t = "CURRENCY"
                Case "DOUBLE", "FLOAT", "FLOAT8", "NUMBER" : t = "DOUBLE"
                Case "SINGLE", "REAL", "FLOAT4", "IEEESINGLE" : t = "SINGLE"
                Case Else : Return d
            End Select
            Return m.Groups(1).Value & " " & t & rest
        End Function

        ' Copies table t into a new one without column drop (which must exist unless add is given) and with column add.
        Private Sub Rebuild(ByVal t As String, ByVal drop As String, ByVal add As String)
            Dim defs As New List(Of String), cols As New List(Of String), found = False
            Using r = Sql("SELECT name, type, ""notnull"", dflt_value, pk FROM pragma_table_info(@p0)", t.Trim("["c, "]"c, """"c))
                While r.Read()
                    Dim n = r.GetString(0), ty = r.GetString(1)
                    If String.Equals(n, drop, StringComparison.OrdinalIgnoreCase) Then
                        found = True
                        Continue While
                    End If
                    cols.Add("[" & n & "]")
                    defs.Add("[" & n & "] " & ty & If(r.GetInt64(4) = 0, "", If(ty = "INTEGER", " PRIMARY KEY AUTOINCREMENT", " PRIMARY KEY")) &
                             If(r.GetInt64(2) = 0, "", If(ty = "BIT", " NOT NULL ON CONFLICT REPLACE", " NOT NULL")) & If(r.IsDBNull(3), "", " DEFAULT " & r.GetString(3)))
                End While
            End Using
            If Not found AndAlso add Is Nothing Then Throw New InvalidOperationException("フィールド '" & drop & "' がテーブル '" & t & "' にありません。")
            If add IsNot Nothing Then defs.Add(add)
            If defs.Count = 0 Then defs.Add("[" & Empty & "]")
            Using tx = Db.BeginTransaction()
                Sql("CREATE TABLE [~rebuild] (" & String.Join(", ", defs) & ")").Dispose()
                If cols.Count > 0 Then Sql(String.Format("INSERT INTO [~rebuild] ({0}) SELECT {0} FROM {1} ORDER BY rowid", String.Join(", ", cols), t)).Dispose()
                Sql("DROP TABLE " & t).Dispose()
                Sql("ALTER TABLE [~rebuild] RENAME TO " & t).Dispose()
                tx.Commit()
            End Using
        End Sub

    End Class

    ' Mono's OleDbSchemaGuid fields are all Guid.Empty, so the two schema rowsets the program asks for are declared here.
    Public NotInheritable Class OleDbSchemaGuid
        ''' <summary>
        ''' Only these two rowsets are declared; the real OleDbSchemaGuid defines many more.
        ''' </summary>
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
    End Class

End Namespace
