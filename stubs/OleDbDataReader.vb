' Stands in for System.Data.OleDb.OleDbDataReader (Jet/ACE OLE DB providers) over SQLite: the rows are read at once
' and come back Jet-typed (Boolean, Int32, Int16, Byte, DateTime, Decimal, Double, Single, String) with OleDbType codes
' as ProviderType in GetSchemaTable. Names are looked up case-insensitively.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly schema As DataTable
        Private ReadOnly names As New List(Of String)
        Private ReadOnly types As New List(Of Type)
        Private ReadOnly rows As New List(Of Object())
        Private pos As Integer = -1
        Private closed As Boolean
        Friend Affected As Integer

        Friend Sub New(ByVal r As SqliteDataReader)
            Using r
                Dim raw As New List(Of Object()), keep As New List(Of Integer)
                schema = If(r.FieldCount > 0, r.GetSchemaTable(), New DataTable("SchemaTable"))
                While r.Read()
                    Dim a(r.FieldCount - 1) As Object
                    For i = 0 To a.Length - 1
                        Try
                            a(i) = r.GetValue(i)
                        Catch
                            a(i) = r.GetString(i)
                        End Try
                    Next
                    raw.Add(a)
                End While
                For i = 0 To r.FieldCount - 1
                    If r.GetName(i) = OleDbConnection.Empty Then Continue For
                    Dim k = i, decl = r.GetDataTypeName(i), row = schema.Rows(i)
                    Dim first = raw.Select(Function(a) a(k)).FirstOrDefault(Function(v) v IsNot DBNull.Value)
                    Dim code = If(decl <> "", TypeCode(decl), If(TypeOf first Is Long, 3, If(TypeOf first Is Double, 5, If(TypeOf first Is Byte(), 205, 202))))
                    row("DataType") = NetType(code)
                    row("ProviderType") = code
                    row("ColumnSize") = Size(code, decl)
                    row("IsLong") = code >= 203
                    row("ColumnOrdinal") = keep.Count
                    keep.Add(i)
                    names.Add(r.GetName(i))
                    types.Add(NetType(code))
                Next
                For i = schema.Rows.Count - 1 To 0 Step -1
                    If Not keep.Contains(i) Then schema.Rows.RemoveAt(i)
                Next
                For Each a In raw
                    rows.Add(keep.Select(Function(k, n) ToJet(a(k), types(n))).ToArray())
                Next
                r.Close()
                Affected = r.RecordsAffected
            End Using
        End Sub

        ' OleDbType code of a stored SQLite declared type (the vocabulary the DDL translation writes).
        Friend Shared Function TypeCode(ByVal decl As String) As Integer
            Select Case Regex.Match(decl, "^\s*(\w*)").Groups(1).Value.ToUpperInvariant()
                Case "INTEGER", "LONG", "INT", "COUNTER" : Return 3
                Case "SHORT", "SMALLINT" : Return 2
                Case "BYTE", "TINYINT" : Return 17
                Case "BIT", "BOOLEAN", "YESNO" : Return 11
                Case "DATETIME", "DATE" : Return 7
                Case "CURRENCY", "MONEY" : Return 6
                Case "DOUBLE", "FLOAT", "REAL" : Return 5
                Case "SINGLE" : Return 4
                Case "DECIMAL", "NUMERIC" : Return 131
                Case "MEMO", "LONGTEXT", "NTEXT", "CLOB" : Return 203
                Case "TEXT" : Return If(decl.Contains("("), 202, 203)
                Case "BLOB", "LONGBINARY", "IMAGE" : Return 205
                Case Else : Return 202
            End Select
        End Function

        Friend Shared Function NetType(ByVal code As Integer) As Type
            Select Case code
                Case 3 : Return GetType(Integer)
                Case 2 : Return GetType(Short)
                Case 17 : Return GetType(Byte)
                Case 11 : Return GetType(Boolean)
                Case 7 : Return GetType(Date)
                Case 6, 131 : Return GetType(Decimal)
                Case 5 : Return GetType(Double)
                Case 4 : Return GetType(Single)
                Case 205 : Return GetType(Byte())
                Case Else : Return GetType(String)
            End Select
        End Function

        ' ColumnSize as Jet reports it: n for Text(n), 536870910 for Memo.
        Friend Shared Function Size(ByVal code As Integer, ByVal decl As String) As Integer
            Select Case code
                Case 202 : Dim m = Regex.Match(decl, "\(\s*(\d+)") : Return If(m.Success, CInt(m.Groups(1).Value), 255)
                Case 203, 205 : Return 536870910
                Case 3, 4 : Return 4
                Case 2, 11 : Return 2
                Case 17 : Return 1
                Case 131 : Return 19
                Case Else : Return 8
            End Select
        End Function

        Friend Shared Function ToJet(ByVal v As Object, ByVal t As Type) As Object
            If v Is Nothing OrElse v Is DBNull.Value OrElse v.GetType() Is t Then Return If(v, DBNull.Value)
            Try
                If t Is GetType(Boolean) AndAlso TypeOf v Is String Then Return CBool(v)
                If t Is GetType(Date) Then Return If(TypeOf v Is String, Date.Parse(CStr(v), CultureInfo.InvariantCulture), Date.FromOADate(CDbl(v)))
                Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
            Catch
                Return DBNull.Value
            End Try
        End Function

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return names.Count
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return rows.Count > 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return closed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return Affected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            pos += 1
            Return pos < rows.Count
        End Function

        Public Overrides Function NextResult() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Only sets the flag. Read and the getters go on working after Close, where the real
        ''' reader throws InvalidOperationException.
        ''' </summary>
        Public Overrides Sub Close()
            closed = True
        End Sub

        Public Overrides Function GetSchemaTable() As DataTable
            Return schema
        End Function

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return names(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Dim i = names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException(name)
            Return i
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return types(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            ' Gives the .NET type name, such as Int32, where the real reader returns the provider
            ' type name, such as DBTYPE_I4.
            Return types(ordinal).Name
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            If pos < 0 OrElse pos >= rows.Count Then Throw New InvalidOperationException("行/列にデータが存在しません。")
            Return rows(pos)(ordinal)
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Dim n = Math.Min(values.Length, FieldCount)
            For i = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return GetValue(ordinal) Is DBNull.Value
        End Function

        ''' <summary>
        ''' These getters convert with Convert, so GetInt32 on a Double column rounds the value. The
        ''' real reader does no conversion and throws InvalidCastException when the stored type
        ''' differs.
        ''' </summary>
        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return New Guid(GetValue(ordinal).ToString())
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return DirectCast(GetValue(ordinal), String)
        End Function

        ''' <summary>
        ''' Always throws, unlike the real reader, which copies a range of bytes or characters from
        ''' the column into the buffer.
        ''' </summary>
        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

    End Class

End Namespace
