' Stand-in for the ADOX COM library (Microsoft ADO Ext. for DDL and Security), which this machine lacks:
' the catalog creates databases of the Access stand-in (System.Data.OleDb in stubs/) and reads and
' appends their tables through it.
Imports System.Data.OleDb

Namespace Global.ADOX

    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBoolean = 11
        adUnsignedTinyInt = 17
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum

    Public Class Catalog
        Private connection As OleDbConnection
        Public ReadOnly Property Tables As New Tables(Me)

        ' Makes a new, empty database at the Data Source of the string; an existing file is refused.
        Public Sub Create(ByVal ConnectString As String)
            Dim path As String = CStr(New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectString}("Data Source"))
            If IO.File.Exists(path) Then Throw New IO.IOException("データベースは既に存在します。" & path)
            IO.File.WriteAllBytes(path, New Byte() {})
            let_ActiveConnection(ConnectString)
        End Sub

        Public Sub let_ActiveConnection(ByVal Connection As Object)
            If TypeOf Connection Is ADODB.Connection Then Connection = CType(Connection, ADODB.Connection).ConnectionString
            ' A connection set before is let go, as ADOX releases it.
            If Me.connection IsNot Nothing Then Me.connection.Close()
            Me.connection = New OleDbConnection(CStr(Connection))
            Me.connection.Open()
        End Sub

        ' The connection the catalog works through; its Close releases the file.
        Public ReadOnly Property ActiveConnection As Object
            Get
                Return connection
            End Get
        End Property

        Friend Function Execute(ByVal sql As String) As OleDbCommand
            Return New OleDbCommand(sql, connection)
        End Function
    End Class

    Public Class Tables
        Private ReadOnly catalog As Catalog

        Friend Sub New(ByVal catalog As Catalog)
            Me.catalog = catalog
        End Sub

        Default Public ReadOnly Property Item(ByVal Name As String) As Table
            Get
                Dim tbl As New Table With {.Name = Name}
                Using reader As OleDbDataReader = catalog.Execute("SELECT * FROM [" & Name & "] WHERE 1=0").ExecuteReader(CommandBehavior.KeyInfo)
                    For Each info As DataRow In reader.GetSchemaTable().Rows
                        tbl.Columns.Add(New Column With {.Name = CStr(info("ColumnName")), .Type = CType(info("ProviderType"), DataTypeEnum),
                                        .Attributes = If(CBool(info("AllowDBNull")), 2, 0)})
                    Next
                End Using
                Return tbl
            End Get
        End Property

        Public Sub Append(ByVal Item As Table)
            catalog.Execute("CREATE TABLE [" & Item.Name & "]").ExecuteNonQuery()
        End Sub
    End Class

    Public Class Table
        Public Property Name As String
        Public ReadOnly Property Columns As New Columns
    End Class

    Public Class Columns
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, Column)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As Column) As String
            Return item.Name
        End Function
    End Class

    Public Class Column
        Public Property Name As String
        Public Property Type As DataTypeEnum
        ' 2 is adColNullable.
        Public Property Attributes As Integer
        Private ReadOnly propertyValues As New Dictionary(Of String, ADODB.Field)

        ' Jet's provider properties such as "Jet OLEDB:Allow Zero Length"; the stand-in stores every
        ' text as given, so they are kept only on the column object.
        Public ReadOnly Property Properties(ByVal Name As String) As ADODB.Field
            Get
                If Not propertyValues.ContainsKey(Name) Then propertyValues(Name) = New ADODB.Field
                Return propertyValues(Name)
            End Get
        End Property
    End Class

End Namespace
