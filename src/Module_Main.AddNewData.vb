' Inserts one record of imported field values into MainTableName through OLE DB or ODBC, chooses
' the provider by dbFileTypeFlag, and returns a status code. For each column in schema it finds
' the matching entry in DBField and fieldData and converts the text by the column's ProviderType
' into a fresh row of tbl. It then overlays the attachment paths and, when the cell is not DBNull,
' appends a column name, a ? placeholder and the value to three lists that are kept in step. The
' lists become one parameterised INSERT. When subTableFlag is -1, the table-wide MAX of
' subLinkName is then read back into mainLinkVal. A failed conversion does not stop the insert,
' but it turns a success into -103.
Imports System.Data.OleDb
Imports System.Data.Odbc
Partial Module Module_Main
    ''' <summary>
    ''' db登録処理関数
    ''' </summary>
    ''' <returns>0:登録成功,-1:一般エラー,-105:データのINSERT文字列作成未対応ファイル,-108:MAX取得時エラー,-200:255文字超エラー</returns>
    ''' <remarks></remarks>
    Public Function addNewData() As Short
        ' Besides the codes in the summary, the function also returns -103 after a successful
        ' insert in which at least one value failed to convert, and -202 when the INSERT itself
        ' fails. -200 is reachable only for flags 10 and 11.
        Dim intCou As Integer
        Dim intRecCount As Integer
        Dim strSql As String
        ' strLabel collects the column list and strLabel2 collects the matching "?" list. Both
        ' grow in the same step so the placeholders always line up with the names.
        Dim strLabel As String
        Dim strLabel2 As String
        Dim strwhere As String
        Dim fieldName As String
        Dim DBType As Short
        Dim drow As DataRow
        ' Set by any failed per-column conversion. It is only examined after the INSERT has run,
        ' so the record is still written without those columns.
        Dim blErr As Boolean = False
        ' Holds one value per entry in strLabel, in the same order. The OLE DB and ODBC "?"
        ' placeholders are bound by position, so that order must be kept.
        Dim paramValues As New List(Of Object)
        Try
            strSql = ""
            strLabel = ""
            strLabel2 = ""
            ' The order of schema.Rows decides the column order in the INSERT and the order of
            ' paramValues.
            For Each schemaRow As DataRow In schema.Rows '項目数分繰り返し
                fieldName = schemaRow.Item("ColumnName")
                ' DBType is a plain Short that the Select below compares against members of both
                ' OleDbType and OdbcType.
                DBType = schemaRow.Item("ProviderType")
                ' A new row is created for every schema column. Only its fieldName cell is read
                ' for the INSERT, but the row itself is still added to tbl further down.
                drow = tbl.NewRow()

                ' VB's And evaluates both operands. This branch applies to a sub table whose link
                ' column is not auto-numbered. Each matching link column bumps the shared
                ' lngLinkNumMax by one, e.g. 41 becomes 42 and strwhere becomes "WHERE LinkId =
                ' 42".
                If subTableFlag = -1 And intAutoNumFlag = 0 Then
                    If fieldName.Trim() = subLinkName.ToString().Trim() Then
                        lngLinkNumMax += 1
                        strwhere = "WHERE " & fieldName.Trim() & " = " & lngLinkNumMax
                    End If
                End If
                ' DBField and fieldData are 1-based up to fieldNum. Because And does not
                ' short-circuit, every fieldData entry must be a non-Nothing string, otherwise the
                ' NullReferenceException reaches the outer Catch and the result is -1. Empty text
                ' skips the column, leaving it DBNull so it is left out of the INSERT. If two
                ' DBField entries carry the same name, the later one's value wins.
                For intCou = 1 To fieldNum 'for all Access fields
                    If DBField(intCou).name = fieldName And fieldData(intCou).Length > 0 Then 'if the fields are matched..
                        ' The first Case whose value equals DBType is taken. Where an OleDbType
                        ' and an OdbcType member share a number, the one listed first decides.
                        ' Each branch converts inside its own Try. On failure blErr is set and the
                        ' cell keeps its DBNull default.
                        Select Case DBType
                            Case OleDbType.BigInt
                                Try
                                    drow(fieldName) = CLng(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.Boolean
                                ' For flag 40 the Boolean column receives the text itself, with
                                ' any leading line feed removed, instead of a converted Boolean.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        ' A line feed at index 0 drops one character and one at
                                        ' index 1 (a CR LF prefix) drops two. For example, CR LF
                                        ' followed by "abc" stores "abc". A line feed found any
                                        ' later is left in place.
                                        If fieldData(intCou).IndexOf(Chr(10)) = 0 Then
                                            drow(fieldName) = fieldData(intCou).Substring(1).ToString
                                        ElseIf fieldData(intCou).IndexOf(Chr(10)) = 1 Then
                                            drow(fieldName) = fieldData(intCou).Substring(2).ToString
                                        Else
                                            drow(fieldName) = fieldData(intCou).ToString
                                        End If
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                Else
                                    Try
                                        ' "yes" and "no" are matched case-insensitively and
                                        ' written back into fieldData as "True" or "False" before
                                        ' CBool runs. For example, "YES" becomes "True", which
                                        ' converts to True. Any other text goes to CBool
                                        ' unchanged, and text CBool cannot parse sets blErr.
                                        Select Case fieldData(intCou).ToLower()
                                            Case "yes"
                                                fieldData(intCou) = True
                                            Case "no"
                                                fieldData(intCou) = False
                                        End Select
                                        drow(fieldName) = CBool(fieldData(intCou))
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                End If
                            Case OleDbType.Currency
                                ' For flag 40 the currency text is parsed with CDec. For every
                                ' other flag it is handed to getCurrency, and any exception from
                                ' that call is treated as a conversion failure.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        drow(fieldName) = CDec(fieldData(intCou))
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                Else
                                    Try
                                        drow(fieldName) = getCurrency(fieldData(intCou))
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                End If
                            Case OleDbType.Date
                                Try
                                    drow(fieldName) = CDate(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.Decimal
                                ' For flag 40 a Decimal column receives a Double, while the other
                                ' flags receive a Decimal.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        drow(fieldName) = CDbl(fieldData(intCou))
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                Else
                                    Try
                                        drow(fieldName) = CDec(fieldData(intCou))
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                End If
                            Case OleDbType.Double
                                ' For flags 40 and 50 a Double column is parsed with CDate and
                                ' stored as a date. Other flags parse it as a Double.
                                If dbFileTypeFlag = 40 Or dbFileTypeFlag = 50 Then
                                    Try
                                        drow(fieldName) = CDate(fieldData(intCou))
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                Else
                                    Try
                                        drow(fieldName) = CDbl(fieldData(intCou))
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                End If
                            Case OleDbType.Guid
                                Try
                                    drow(fieldName) = fieldData(intCou).ToString
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.Integer
                                Try
                                    drow(fieldName) = CInt(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.Single
                                Try
                                    drow(fieldName) = CSng(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.SmallInt
                                Try
                                    drow(fieldName) = CShort(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.UnsignedTinyInt
                                Try
                                    drow(fieldName) = CByte(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.Variant
                                ' Variant text is stored as a string with the same leading
                                ' line-feed removal, whatever the flag.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If fieldData(intCou).IndexOf(Chr(10)) = 0 Then
                                            drow(fieldName) = fieldData(intCou).Substring(1).ToString
                                        ElseIf fieldData(intCou).IndexOf(Chr(10)) = 1 Then
                                            drow(fieldName) = fieldData(intCou).Substring(2).ToString
                                        Else
                                            drow(fieldName) = fieldData(intCou).ToString
                                        End If
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                Else
                                    Try
                                        If fieldData(intCou).IndexOf(Chr(10)) = 0 Then
                                            drow(fieldName) = fieldData(intCou).Substring(1).ToString
                                        ElseIf fieldData(intCou).IndexOf(Chr(10)) = 1 Then
                                            drow(fieldName) = fieldData(intCou).Substring(2).ToString
                                        Else
                                            drow(fieldName) = fieldData(intCou).ToString
                                        End If
                                        intRecCount += 1
                                    Catch err As Exception
                                        blErr = True
                                    End Try
                                End If
                            ' ODBC NVarChar values are stored as text after the leading line-feed
                            ' removal.
                            Case OdbcType.NVarChar
                                Try
                                    If fieldData(intCou).IndexOf(Chr(10)) = 0 Then
                                        drow(fieldName) = fieldData(intCou).Substring(1).ToString
                                    ElseIf fieldData(intCou).IndexOf(Chr(10)) = 1 Then
                                        drow(fieldName) = fieldData(intCou).Substring(2).ToString
                                    Else
                                        drow(fieldName) = fieldData(intCou).ToString
                                    End If
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OdbcType.BigInt
                                Try
                                    drow(fieldName) = CLng(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OdbcType.Double
                                Try
                                    drow(fieldName) = CDbl(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OdbcType.Int
                                Try
                                    drow(fieldName) = CInt(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OdbcType.Date
                                Try
                                    drow(fieldName) = CDate(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OdbcType.Time
                                Try
                                    drow(fieldName) = CDate(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            ' The four OLE DB text types below use the same rule: drop a line feed
                            ' at index 0 or 1 and store the rest as text.
                            Case OleDbType.VarChar
                                Try
                                    If fieldData(intCou).IndexOf(Chr(10)) = 0 Then
                                        drow(fieldName) = fieldData(intCou).Substring(1).ToString
                                    ElseIf fieldData(intCou).IndexOf(Chr(10)) = 1 Then
                                        drow(fieldName) = fieldData(intCou).Substring(2).ToString
                                    Else
                                        drow(fieldName) = fieldData(intCou).ToString
                                    End If
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.VarWChar
                                Try
                                    If fieldData(intCou).IndexOf(Chr(10)) = 0 Then
                                        drow(fieldName) = fieldData(intCou).Substring(1).ToString
                                    ElseIf fieldData(intCou).IndexOf(Chr(10)) = 1 Then
                                        drow(fieldName) = fieldData(intCou).Substring(2).ToString
                                    Else
                                        drow(fieldName) = fieldData(intCou).ToString
                                    End If
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.LongVarChar
                                Try
                                    If fieldData(intCou).IndexOf(Chr(10)) = 0 Then
                                        drow(fieldName) = fieldData(intCou).Substring(1).ToString
                                    ElseIf fieldData(intCou).IndexOf(Chr(10)) = 1 Then
                                        drow(fieldName) = fieldData(intCou).Substring(2).ToString
                                    Else
                                        drow(fieldName) = fieldData(intCou).ToString
                                    End If
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            ' Stored with the same line-feed removal, but unlike the other text
                            ' branches this one does not bump intRecCount.
                            Case OleDbType.LongVarWChar
                                Try
                                    If fieldData(intCou).IndexOf(Chr(10)) = 0 Then
                                        drow(fieldName) = fieldData(intCou).Substring(1).ToString
                                    ElseIf fieldData(intCou).IndexOf(Chr(10)) = 1 Then
                                        drow(fieldName) = fieldData(intCou).Substring(2).ToString
                                    Else
                                        drow(fieldName) = fieldData(intCou).ToString
                                    End If
                                Catch err As Exception
                                    blErr = True
                                End Try
                            ' Fixed-length Char and WChar values are stored exactly as read, with
                            ' no line-feed removal.
                            Case OleDbType.Char
                                Try
                                    drow(fieldName) = fieldData(intCou)
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.DBTimeStamp
                                Try
                                    drow(fieldName) = CDate(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.Numeric
                                Try
                                    drow(fieldName) = CDec(fieldData(intCou))
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            Case OleDbType.WChar
                                Try
                                    drow(fieldName) = fieldData(intCou)
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            ' Provider type 230 is stored as plain text.
                            Case 230
                                Try
                                    drow(fieldName) = fieldData(intCou).ToString
                                    intRecCount += 1
                                Catch err As Exception
                                    blErr = True
                                End Try
                            ' The types listed in these two Cases are matched but given no value,
                            ' so their cells stay DBNull and are left out of the INSERT. A
                            ' ProviderType that matches no Case at all behaves the same way.
                            Case OleDbType.IDispatch, OdbcType.UniqueIdentifier, OleDbType.TinyInt, OleDbType.UnsignedSmallInt, OleDbType.UnsignedInt, OleDbType.UnsignedBigInt, OdbcType.VarChar
                            Case OleDbType.Binary, 132, OleDbType.DBDate, OleDbType.DBTime, OleDbType.VarBinary, OleDbType.LongVarBinary
                        End Select
                    End If
                Next intCou

                'insert file path
                If (Not (String.IsNullOrEmpty(strAttachFolder))) Then
                    ' These assignments run after the field loop for every schema column, so they
                    ' overwrite any fieldData value for the five attachment columns. An empty path
                    ' is written as "" rather than DBNull, so the column still appears in the
                    ' INSERT when its own schema row is processed. Any exception stops the
                    ' remaining assignments silently, while the earlier ones stay set.
                    Try

                        If AttachFilePath(0) = "" Then
                            drow(strAttachField1) = ""
                        Else
                            drow(strAttachField1) = AttachFilePath(0)
                        End If

                        If AttachFilePath(1) = "" Then
                            drow(strAttachField2) = ""
                        Else
                            drow(strAttachField2) = AttachFilePath(1)
                        End If

                        If AttachFilePath(2) = "" Then
                            drow(strAttachField3) = ""
                        Else
                            drow(strAttachField3) = AttachFilePath(2)
                        End If

                        If AttachFilePath(3) = "" Then
                            drow(strAttachField4) = ""
                        Else
                            drow(strAttachField4) = AttachFilePath(3)
                        End If

                        If AttachFilePath(4) = "" Then
                            drow(strAttachField5) = ""
                        Else
                            drow(strAttachField5) = AttachFilePath(4)
                        End If

                    Catch err As Exception
                        'end without setting value
                    End Try
                End If

                ' The row joins tbl whether or not its conversion succeeded.
                tbl.Rows.Add(drow)
                'make string
                If Not IsDBNull(drow(fieldName)) Then
                    ' intRecCount is counted again here for each non-null cell.
                    intRecCount = intRecCount + 1
                    ' The value is appended in the same step as its name and "?", which keeps the
                    ' positional parameters aligned with the column list.
                    paramValues.Add(drow(fieldName))
                    ' The second Select only decides how the column name is written. Every column
                    ' gets exactly one "?" placeholder.
                    Select Case DBType
                        Case OleDbType.VarChar, OleDbType.LongVarChar, OleDbType.VarWChar, OleDbType.LongVarWChar
                            ' Flag 30 writes bare names for text columns. Every other flag wraps
                            ' them in square brackets.
                            If dbFileTypeFlag = 30 Then
                                If strLabel = "" Then
                                    strLabel = fieldName
                                    strLabel2 = "?"
                                Else
                                    strLabel = strLabel & "," & fieldName
                                    strLabel2 = strLabel2 & "," & "?"
                                End If
                            Else
                                ' For example, with flag 0, a VarChar column Name followed by an
                                ' Integer column Age builds "[Name],[Age]" and "?,?". The first
                                ' name written has no leading comma.
                                If strLabel = "" Then
                                    strLabel = "[" & fieldName & "]"
                                    strLabel2 = "?"
                                Else
                                    strLabel = strLabel & "," & "[" & fieldName & "]"
                                    strLabel2 = strLabel2 & "," & "?"
                                End If
                            End If
                        Case OleDbType.Date, OleDbType.DBTimeStamp
                            ' Dates follow the same rule as text: bare for flag 30 and bracketed
                            ' otherwise.
                            If dbFileTypeFlag = 30 Then
                                If strLabel = "" Then
                                    strLabel = fieldName
                                    strLabel2 = "?"
                                Else
                                    strLabel = strLabel & "," & fieldName
                                    strLabel2 = strLabel2 & "," & "?"
                                End If
                            Else

                                If strLabel = "" Then
                                    strLabel = "[" & fieldName & "]"
                                    strLabel2 = "?"
                                Else
                                    strLabel = strLabel & "," & "[" & fieldName & "]"
                                    strLabel2 = strLabel2 & "," & "?"
                                End If
                            End If
                        ' Flags 30, 40 and 50 use bare names here, and all others use brackets.
                        Case OdbcType.NText 'ntext
                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 50 Or dbFileTypeFlag = 30 Then
                                If strLabel = "" Then
                                    strLabel = fieldName
                                    strLabel2 = "?"
                                Else
                                    strLabel = strLabel & "," & fieldName
                                    strLabel2 = strLabel2 & "," & "?"
                                End If
                            Else
                                If strLabel = "" Then
                                    strLabel = "[" & fieldName & "]"
                                    strLabel2 = "?"
                                Else
                                    strLabel = strLabel & ",[" & fieldName & "]"
                                    strLabel2 = strLabel2 & "," & "?"
                                End If
                            End If
                        ' ODBC DateTime and NVarChar names are always written bare, whatever the
                        ' flag.
                        Case OdbcType.DateTime, OdbcType.NVarChar
                            If strLabel = "" Then
                                strLabel = fieldName
                                strLabel2 = "?"
                            Else
                                strLabel = strLabel & "," & fieldName
                                strLabel2 = strLabel2 & "," & "?"
                            End If
                        ' Flags 30, 40 and 50 use bare names, and all others use brackets.
                        Case Else
                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 50 Or dbFileTypeFlag = 30 Then
                                If strLabel = "" Then
                                    strLabel = fieldName
                                    strLabel2 = "?"
                                Else
                                    strLabel = strLabel & "," & fieldName
                                    strLabel2 = strLabel2 & "," & "?"
                                End If
                            Else
                                ' Bracketed names in this branch are joined with ",[" directly,
                                ' which gives the same result as the text branches.
                                If strLabel = "" Then
                                    strLabel = "[" & fieldName & "]"
                                    strLabel2 = "?"
                                Else
                                    strLabel = strLabel & ",[" & fieldName & "]"
                                    strLabel2 = strLabel2 & "," & "?"
                                End If
                            End If
                    End Select
                End If
            Next

            ' Both lists are empty only when every cell ended up DBNull. In that case no statement
            ' is run and the function falls through to -105.
            If strLabel.Length > 0 And strLabel2.Length > 0 Then
                ' MainTableName and the names are inserted into the SQL text as they are, while
                ' the values travel only as parameters.
                strSql = "INSERT INTO " & MainTableName & " (" & strLabel & ") VALUES (" & strLabel2 & ")"
                ' Flags 0, 1, 20, 21 and 30 use OLE DB, flags 10 and 11 use OLE DB with the extra
                ' Cut255 check, and flags 40 and 50 use ODBC. Any other flag returns -105.
                Select Case dbFileTypeFlag
                    Case 0, 1, 20, 21, 30
                        ' setConnectionString supplies the connection string for the current flag.
                        ' Opening the connection is outside the inner Try, so a failure here
                        ' reaches the outer Catch and returns -1.
                        Dim acoConnection = New OleDbConnection(setConnectionString())
                        acoConnection.Open()
                        Dim acomCommand As New OleDbCommand(strSql, acoConnection)
                        For Each paramValue As Object In paramValues
                            ' Each parameter is named "?" because the placeholders are bound by
                            ' position, following the paramValues order.
                            acomCommand.Parameters.AddWithValue("?", paramValue)
                        Next
                        Try
                            ' If the INSERT throws, the connection is closed and -202 is returned
                            ' before any link value is read.
                            acomCommand.ExecuteNonQuery()
                        Catch err As Exception
                            acoConnection.Close()
                            Return -202
                        End Try

                        ' For a sub-table import, the link value is read back after the insert as
                        ' the maximum of subLinkName over the whole table.
                        If subTableFlag = -1 Then
                            strSql = "SELECT MAX(" & Trim(subLinkName) & ") FROM " & MainTableName & ""
                            acomCommand = New OleDbCommand(strSql, acoConnection)
                            Try
                                Dim acomDataReader As OleDbDataReader = acomCommand.ExecuteReader()
                                While acomDataReader.Read()

                                    ' MAX yields a single row. A NULL result makes GetInt32 throw,
                                    ' which is caught and returned as -108. The new record has
                                    ' already been inserted by then.
                                    mainLinkVal = (acomDataReader.GetInt32(0))


                                End While
                                acomDataReader.Close()
                            Catch err As Exception
                                acoConnection.Close()
                                Return -108
                            End Try
                        End If
                        acoConnection.Close()
                        ' A conversion error is reported only after the insert has succeeded. The
                        ' columns that failed were simply omitted from the record.
                        If (blErr) Then Return -103
                        Return 0
                    ' Same flow as the branch above, with one extra length check at the end.
                    Case 10, 11
                        Dim acoConnection = New OleDbConnection(setConnectionString())
                        acoConnection.Open()
                        Dim acomCommand As New OleDbCommand(strSql, acoConnection)
                        For Each paramValue As Object In paramValues
                            acomCommand.Parameters.AddWithValue("?", paramValue)
                        Next
                        Try
                            acomCommand.ExecuteNonQuery()
                        Catch err As Exception
                            acoConnection.Close()
                            Return -202
                        End Try

                        If subTableFlag = -1 Then
                            strSql = "SELECT MAX(" & Trim(subLinkName) & ") FROM " & MainTableName & ""
                            acomCommand = New OleDbCommand(strSql, acoConnection)
                            Try
                                Dim acomDataReader As OleDbDataReader = acomCommand.ExecuteReader()
                                While acomDataReader.Read()

                                    mainLinkVal = (acomDataReader.GetInt32(0))


                                End While
                                acomDataReader.Close()
                            Catch err As Exception
                                acoConnection.Close()
                                Return -108
                            End Try
                        End If

                        acoConnection.Close()
                        If blErr Then Return -103 'type conversion error
                        ' Cut255 is set outside this function. Because blErr is tested first, a
                        ' record with both a conversion error and a length problem returns -103,
                        ' not -200.
                        If Cut255 = 1 Then Return -200 'length limit error
                        Return 0
                    Case 40, 50
                        ' Flags 40 and 50 follow the same flow through the ODBC classes, using the
                        ' same positional "?" parameters.
                        Dim acoConnection = New OdbcConnection(setConnectionString())
                        acoConnection.Open()

                        Dim acomCommand As New OdbcCommand(strSql, acoConnection)
                        For Each paramValue As Object In paramValues
                            acomCommand.Parameters.AddWithValue("?", paramValue)
                        Next
                        Try
                            acomCommand.ExecuteNonQuery()
                        Catch err As Exception
                            acoConnection.Close()
                            Return -202 'failed to register dbdate.
                        End Try

                        If subTableFlag = -1 Then
                            strSql = "SELECT MAX(" & Trim(subLinkName) & ") FROM " & MainTableName & ""
                            acomCommand = New OdbcCommand(strSql, acoConnection)
                            Try
                                Dim acomDataReader As OdbcDataReader = acomCommand.ExecuteReader()
                                While acomDataReader.Read()

                                    mainLinkVal = (acomDataReader.GetInt32(0))


                                End While
                                acomDataReader.Close()
                            Catch err As Exception
                                acoConnection.Close()
                                Return -108
                            End Try
                        End If

                        acoConnection.Close()
                        If blErr Then Return -103 'type conversion error
                        Return 0
                    Case Else
                        ' Reached when the flag has no matching provider, even though the SQL text
                        ' was already built.
                        Return -105 'a file that can not make character string for data insert
                End Select

            End If
            ' Reached only when no column produced a value, so there was nothing to insert.
            Return -105 'a file that can not make character string for data insert
        Catch err As Exception
            ' This handles any exception not caught by an inner Try, such as a connection that
            ' fails to open or a Nothing entry in fieldData. It shows the full exception text,
            ' then a generic message saying that an error occurred while adding data, captioned
            ' with _AssemblyName, and returns -1.
            MessageBox.Show(err.ToString)
            MessageBox.Show("データの追加処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End Try
    End Function

End Module
