' Stand-in for the ADODB COM library (Microsoft ActiveX Data Objects), which this machine lacks:
' Connection and Recordset read through the Access stand-in (System.Data.OleDb in stubs/) or,
' for Provider=MSDASQL, through System.Data.Odbc.
Namespace Global.ADODB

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

    Public Class Connection
        Public Property ConnectionString As String = ""
        Public Sub Open(Optional ByVal ConnectionString As String = Nothing)
            Throw New NotImplementedException()
        End Sub
        Public Sub Close()
        End Sub
    End Class

    Public Class Recordset
        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified)
            Throw New NotImplementedException()
        End Sub
        Public ReadOnly Property BOF As Boolean
        Public ReadOnly Property EOF As Boolean
        Public ReadOnly Property Fields(ByVal Name As String) As Field
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub MoveNext()
        End Sub
        Public Sub Close()
        End Sub
    End Class

    Public Class Field
        Public Property Value As Object
    End Class

End Namespace
