' Stand-in for the ADODB COM library (Microsoft ActiveX Data Objects), which this machine lacks:
' Connection and Recordset read through the Access stand-in (System.Data.OleDb in stubs/) or, for
' Provider=MSDASQL, through System.Data.Odbc to the ODBC data source.
Imports System.Data.Common

Namespace Global.ADODB

    ''' <summary>
    ''' CursorType and LockType are ignored in this stub, and every row is loaded at once, unlike
    ''' ADO, which honours the cursor and lock types it is given.
    ''' </summary>
    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection
        Public Property ConnectionString As String = ""
        Friend Connection As DbConnection

        Public ReadOnly Property State As Integer
            Get
                Return If(Connection IsNot Nothing AndAlso Connection.State = ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnectionString As String = Nothing)
            If ConnectionString IsNot Nothing Then Me.ConnectionString = ConnectionString
            Dim builder As New DbConnectionStringBuilder With {.ConnectionString = Me.ConnectionString}
            If builder.ContainsKey("Provider") AndAlso builder("Provider").ToString().StartsWith("MSDASQL", StringComparison.OrdinalIgnoreCase) Then
                builder.Remove("Provider")
                Connection = New System.Data.Odbc.OdbcConnection(builder.ConnectionString)
            Else
                Connection = New System.Data.OleDb.OleDbConnection(Me.ConnectionString)
            End If
            Connection.Open()
        End Sub

        Public Sub Close()
            If Connection IsNot Nothing Then Connection.Close()
        End Sub
    End Class

    Public Class Recordset
        Private rows As New DataTable
        Private current As Integer

        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified)
            Dim command As DbCommand = ActiveConnection.Connection.CreateCommand()
            command.CommandText = Source
            rows = New DataTable
            Using reader As DbDataReader = command.ExecuteReader()
                rows.Load(reader)
            End Using
            current = 0
        End Sub

        Public ReadOnly Property BOF As Boolean
            Get
                Return current < 0 OrElse rows.Rows.Count = 0
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return current >= rows.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Name As String) As Field
            Get
                Return New Field With {.Value = rows.Rows(current)(Name)}
            End Get
        End Property

        Public Sub MoveNext()
            ' Moving past the end raises no error in this stub, unlike ADO, which raises one when
            ' MoveNext is called while EOF is already True.
            current += 1
        End Sub

        Public Sub Close()
            rows.Clear()
        End Sub
    End Class

    Public Class Field
        Public Property Value As Object
    End Class

End Namespace
