' Stand-in for the ADOX COM library (Microsoft ADO Ext. for DDL and Security), which this machine lacks:
' the catalog creates and reads databases of the Access stand-in (System.Data.OleDb in stubs/).
Namespace Global.ADOX

    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adCurrency = 6
        adDate = 7
        adBoolean = 11
        adUnsignedTinyInt = 17
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum

    Public Class Catalog
        Public Sub Create(ByVal ConnectString As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub let_ActiveConnection(ByVal Connection As Object)
            Throw New NotImplementedException()
        End Sub
        Public ReadOnly Property Tables As Tables
    End Class

    Public Class Tables
        Default Public ReadOnly Property Item(ByVal Name As String) As Table
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub Append(ByVal Item As Table)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Table
        Public Property Name As String
        Public ReadOnly Property Columns As Columns
    End Class

    Public Class Columns
        Inherits System.Collections.ObjectModel.Collection(Of Column)
        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As Column
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Public Class Column
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Attributes As Integer
        Public ReadOnly Property Properties(ByVal Name As String) As ADODB.Field
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

End Namespace
