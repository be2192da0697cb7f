' Stands in for System.Data.OleDb's command and parameters (Jet/ACE OLE DB providers) over SQLite: Jet SQL is
' rewritten for SQLite (positional ?, #date#, True/False/Yes/No, DELETE * FROM, Jet DDL types) and
' SELECT * INTO [Text;Database=dir\].[file] FROM ... writes a CSV file as the Text ISAM does.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Inherits DbCommand

        Private conn As OleDbConnection
        Private ReadOnly pars As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            conn = connection
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        ''' <summary>
        ''' CommandType is never read in this stub, so every command runs as SQL text, unlike
        ''' System.Data.OleDb, which also handles StoredProcedure and TableDirect.
        ''' </summary>
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.None
        ''' <summary>
        ''' A transaction set here is only stored and never reaches the statement, unlike
        ''' System.Data.OleDb, which runs the command inside that transaction.
        ''' </summary>
        Protected Overrides Property DbTransaction As DbTransaction

        Public Shadows Property Connection As OleDbConnection
            Get
                Return conn
            End Get
            Set(ByVal value As OleDbConnection)
                conn = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return conn
            End Get
            Set(ByVal value As DbConnection)
                conn = DirectCast(value, OleDbConnection)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return pars
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return pars
            End Get
        End Property

        ''' <summary>
        ''' Cancel does nothing in this stub, unlike System.Data.OleDb, which tries to stop a
        ''' running command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Run().RecordsAffected
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Dim r = Run()
            Return If(r.FieldCount > 0 AndAlso r.Read(), r.GetValue(0), Nothing)
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return Run()
        End Function

        ''' <summary>
        ''' The behavior, CommandBehavior.KeyInfo included, is ignored here and in
        ''' ExecuteDbDataReader, unlike System.Data.OleDb, which honours flags such as SchemaOnly,
        ''' KeyInfo and CloseConnection.
        ''' </summary>
        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Return Run()
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return Run()
        End Function

        ' Every statement is read to the end at once, so no SQLite lock outlives the call.
        Private Function Run() As OleDbDataReader
            If conn Is Nothing OrElse conn.Db Is Nothing Then Throw New InvalidOperationException("接続が開かれていません。")
            Dim sql = conn.MapText(CommandText), inv = CultureInfo.InvariantCulture
            Dim x = Regex.Match(sql, "^\s*SELECT\s+(.+?)\s+INTO\s+\[Text;[^\]]*?Database=([^\];]*)[^\]]*\]\.\[([^\]]+)\]\s+(FROM\s.+)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If x.Success Then sql = "SELECT " & x.Groups(1).Value & " " & x.Groups(4).Value
            Dim sb As New StringBuilder(), values As New List(Of Object), i = 0
            While i < sql.Length
                Dim c = sql(i), j = i + 1
                If c = "'"c OrElse c = "["c OrElse c = """"c Then
                    j = sql.IndexOf(If(c = "["c, "]"c, c), j) + 1
                    If j = 0 Then j = sql.Length
                    sb.Append(sql, i, j - i)
                ElseIf c = "#"c AndAlso sql.IndexOf("#"c, j) > 0 Then
                    j = sql.IndexOf("#"c, j) + 1
                    Dim d As Date, s = sql.Substring(i + 1, j - i - 2)
                    If Not Date.TryParse(s, inv, DateTimeStyles.None, d) AndAlso Not Date.TryParse(s, d) Then Throw New InvalidOperationException("日付 #" & s & "# の構文エラーです。")
                    sb.Append("'" & d.ToString("yyyy/MM/dd HH:mm:ss", inv) & "'")
                ElseIf c = "?"c Then
                    If values.Count >= pars.Count Then Throw New InvalidOperationException("1 つ以上の必要なパラメーターに値が設定されていません。")
                    sb.Append("@p" & values.Count)
                    values.Add(pars(values.Count).Value)
                ElseIf Char.IsLetterOrDigit(c) OrElse c = "_"c Then
                    While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c OrElse sql(j) = "$"c)
                        j += 1
                    End While
                    Dim w = sql.Substring(i, j - i)
                    Select Case w.ToUpperInvariant()
                        Case "TRUE", "YES" : w = "1"
                        Case "FALSE", "NO" : w = "0"
                    End Select
                    sb.Append(w)
                Else
                    sb.Append(c)
                End If
                i = j
            End While
            sql = conn.Ddl(Regex.Replace(sb.ToString(), "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase))
            Dim r As New OleDbDataReader(conn.Sql(sql, values.ToArray()))
            If x.Success Then
                Dim dir = x.Groups(2).Value.Replace("\", "/").TrimEnd("/"c), file = x.Groups(3).Value.Replace("#", ".").Replace("\", "/")
                Dim path = If(dir = "" OrElse file.Contains("/"), file, dir & "/" & file)
                If IO.File.Exists(path) Then Throw New InvalidOperationException("テーブル '" & file & "' は既に存在します。")
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(path)))
                Using w As New IO.StreamWriter(path, False, Encoding.GetEncoding(932))
                    w.NewLine = ControlChars.CrLf
                    w.WriteLine(String.Join(",", Enumerable.Range(0, r.FieldCount).Select(Function(k) """" & r.GetName(k) & """")))
                    While r.Read()
                        w.WriteLine(String.Join(",", Enumerable.Range(0, r.FieldCount).Select(Function(k) Csv(r.GetValue(k)))))
                        r.Affected = Math.Max(r.Affected, 0) + 1
                    End While
                End Using
            End If
            Return r
        End Function

        Private Shared Function Csv(ByVal v As Object) As String
            If TypeOf v Is String Then Return """" & CStr(v).Replace("""", """""") & """"
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            Return v.ToString()
        End Function

    End Class

    ' Names are ignored: parameters bind to the ? markers in the order they were added.
    Public Class OleDbParameter
        Inherits DbParameter

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
            ParameterName = name
            OleDbType = dataType
        End Sub

        Public Property OleDbType As OleDbType = OleDbType.VarWChar
        ''' <summary>
        ''' DbType is a plain property in this stub, not linked to OleDbType, unlike
        ''' System.Data.OleDb, where setting either one changes the other.
        ''' </summary>
        Public Overrides Property DbType As DbType = DbType.Object
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        ''' <summary>
        ''' ResetDbType does nothing in this stub, unlike System.Data.OleDb, where it makes the type
        ''' be inferred again from the value.
        ''' </summary>
        Public Overrides Sub ResetDbType()
        End Sub

        ' The value as SQLite stores it here: Yes/No as 0/1, dates as 'yyyy/MM/dd HH:mm:ss' (so they compare with dates kept as text), Currency as a double.
        Friend Shared Function ToDb(ByVal v As Object) As Object
            If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf v Is Decimal Then Return CDbl(v)
            If TypeOf v Is Guid OrElse TypeOf v Is Char Then Return v.ToString()
            Return If(v, DBNull.Value)
        End Function

    End Class

    Public Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly list As New List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, oleDbType))
        End Function

        Public Overloads Function Add(ByVal value As OleDbParameter) As OleDbParameter
            ' Nothing is checked in this stub, so null and a parameter already held by a
            ' collection are both accepted, unlike System.Data.OleDb, which throws for either.
            list.Add(value)
            Return value
        End Function

        Public Overloads Overrides Function Add(ByVal value As Object) As Integer
            list.Add(DirectCast(value, OleDbParameter))
            Return list.Count - 1
        End Function

        Default Public Shadows Property Item(ByVal index As Integer) As OleDbParameter
            Get
                Return list(index)
            End Get
            Set(ByVal value As OleDbParameter)
                list(index) = value
            End Set
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return list
            End Get
        End Property

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each v In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            list.Clear()
        End Sub

        Public Overrides Function Contains(ByVal value As Object) As Boolean
            Return list.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            CType(list, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return list.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(ByVal index As Integer) As DbParameter
            Return list(index)
        End Function

        Protected Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
            Return list(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(ByVal value As Object) As Integer
            Return list.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return list.FindIndex(Function(p) p.ParameterName = parameterName)
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            list.Insert(index, DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(ByVal value As Object)
            list.Remove(DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(ByVal index As Integer)
            list.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(ByVal parameterName As String)
            list.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
            list(index) = DirectCast(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
            list(IndexOf(parameterName)) = DirectCast(value, OleDbParameter)
        End Sub

    End Class

End Namespace
