' Stores the current mail message as one new row of MainTableName, using a parameterized INSERT
' built from shared module state. The text in TmpMessage is cut at its first blank line, or for
' multipart messages at the blank line after the first Content-Type header, and the rest becomes
' the body. Each column in schema is matched by name against DBField and fieldData, and its text
' is converted according to the column's ProviderType code and dbFileTypeFlag. Attachment paths go
' into the strAttachField columns when strAttachFolder is set. Each column that ends up holding a
' value adds a name and a "?" placeholder, the body goes last into MessageFldName, and the
' statement runs over OLE DB or ODBC depending on the flag.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Module Module_Main
	'Store Mail Data

    Public Function AddNewMsgData() As Short
        Dim iCount As Integer
        Dim TmpHdr, TmpBdy As String
        Dim ColType As Short
        Dim ColName As String
        Dim i As Integer
        ' 0 is the result for success and also when no insert branch matches. Only the outer Catch
        ' changes it, to -115, so conversion failures swallowed inside the loop never change the
        ' result.
        AddNewMsgData = 0
        Try
            Dim strInsertSQL As String = ""
            Dim tmp_rdr As DataRow

            Dim strInsertFld, strInsertVal As String
            strInsertFld = ""
            strInsertVal = ""
            ' Holds the parameter values in the same order as the "?" markers in strInsertVal. OLE
            ' DB and ODBC bind "?" by position, so the two must grow in step.
            Dim insertValues As New System.Collections.Generic.List(Of Object)

            ' This is the index of the first CR LF CR LF pair, which ends the top-level headers.
            ' It is -1 when the message has no blank line.
            iCount = TmpMessage.IndexOf(vbCrLf & vbCrLf)
            If strHeaderType = "multipart/alternative" Or strHeaderType = "multipart/mixed" Then
                Dim tmp As Integer
                ' For multipart messages the split moves to the blank line after the first
                ' Content-Type. Example: "A: b", CR LF CR LF, "Content-Type: text/plain", CR LF CR
                ' LF, "Hello" gives iCount 4, tmp 8, then iCount 32 and the body "Hello". If no
                ' blank line follows that header, iCount becomes -1 and the body is empty.
                tmp = TmpMessage.IndexOf("Content-Type", iCount + 1)
                If tmp > 0 Then
                    iCount = TmpMessage.IndexOf(vbCrLf & vbCrLf, tmp)
                End If
            End If
            'If there is no empty line then no message body
            If iCount = -1 Then
                TmpHdr = TmpMessage
                TmpBdy = ""
            Else
                TmpHdr = TmpMessage.Substring(0, iCount)
                ' Adding 4 skips the CR LF CR LF separator itself, so the body starts at its first
                ' real character.
                TmpBdy = TmpMessage.Substring(iCount + 4)
            End If
            Dim valCount As Integer


            ' Each schema row describes one column of the target table, and each pass decides
            ' whether that column goes into the INSERT.
            For Each tmp_rdr In schema.Rows
                ColName = tmp_rdr("ColumnName")
                ColType = tmp_rdr("ProviderType")
                ' The loop variable is replaced by a new, empty row of tbl once the name and type
                ' are read. That row holds only this column's converted value, plus attachment
                ' paths, and is read back below.
                tmp_rdr = tbl.NewRow()
                ' This scans the 1-based DBField and fieldData pairs up to fieldNum. Because And
                ' evaluates both sides, each fieldData entry in that range must be non-Nothing
                ' even when its name differs; otherwise the error ends the call with -115. An
                ' empty value is skipped and the cell stays DBNull. If several entries share the
                ' column name, each later successful conversion overwrites the earlier one.
                For i = 1 To fieldNum
                    If DBField(i).name = ColName And fieldData(i).Length > 0 Then
                        ' Each branch wraps its conversion in its own Try with an empty Catch.
                        ' Text that will not convert, such as "abc" for an integer code, leaves
                        ' the cell DBNull, so the column is quietly left out of the INSERT instead
                        ' of failing the message.
                        Select Case ColType
                            Case 1
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i), Long)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 2
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i), Short)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 3 ' 3 adInteger
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i), Integer)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 4 ' 4   adSingle
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i), Single)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 5
                                ' With flags 40 and 50, code 5 is stored as a date; with 40, 6 as Decimal, 11 and
                                ' 12 as text and 14 as Double; for other flags the same codes mean
                                ' Double, currency, Boolean, text and Decimal. The code value
                                ' alone does not fix the type.
                                If dbFileTypeFlag = 40 Or dbFileTypeFlag = 50 Then
                                    Try
                                        tmp_rdr(ColName) = CDate(fieldData(i))
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try
                                Else
                                    Try
                                        tmp_rdr(ColName) = CType(fieldData(i), Double)
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try
                                End If
                            ' For flag 40, code 6 converts straight to Decimal. For any other flag
                            ' the text goes through getCurrency, and whatever that returns is
                            ' stored.
                            Case 6
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        tmp_rdr(ColName) = CType(fieldData(i), Decimal)
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try
                                Else
                                    Try
                                        tmp_rdr(ColName) = getCurrency(fieldData(i))
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try
                                End If
                            Case 7
                                Try 'Date
                                    tmp_rdr(ColName) = CDate(fieldData(i))
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 8
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i), Double)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            ' Code 9 has an empty body, and VB cases do not fall through, so a
                            ' code-9 column is never filled and never reaches the INSERT. The same
                            ' holds for 15, 16, 18, 19, 21, 22 and the codes listed with 128.
                            Case 9
                            Case 10
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i), Integer)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 11
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        ' For flag 40, code 11 is text. If the first line feed is
                                        ' at index 0, one character is dropped; if it is at index
                                        ' 1, two are dropped. So CR LF plus "abc" becomes "abc",
                                        ' and "x", LF, "y" becomes "y". A line feed further in
                                        ' leaves the text unchanged.
                                        If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                            tmp_rdr(ColName) = fieldData(i).Substring(1).ToString
                                        ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            tmp_rdr(ColName) = fieldData(i).Substring(2).ToString
                                        Else
                                            tmp_rdr(ColName) = fieldData(i).ToString
                                        End If
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try
                                Else

                                    Try
                                        ' Other flags treat code 11 as Boolean. "yes" and "no", in
                                        ' any letter case, are first rewritten to the True and
                                        ' False strings. The rewrite is written back into the
                                        ' shared fieldData(i), so later readers of that array see
                                        ' it. Any other text goes straight to the Boolean
                                        ' conversion and is dropped if that fails.
                                        Select Case fieldData(i).ToLower
                                            Case "yes"
                                                fieldData(i) = CType(True, String)
                                            Case "no"
                                                fieldData(i) = CType(False, String)
                                        End Select
                                        tmp_rdr(ColName) = CType(fieldData(i), Boolean)
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try

                                End If
                            Case 12
                                ' Both flag branches of code 12 apply the same line-feed trim.
                                ' Only the way the column name is written into the SQL later
                                ' differs.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                            tmp_rdr(ColName) = fieldData(i).Substring(1).ToString
                                        ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            tmp_rdr(ColName) = fieldData(i).Substring(2).ToString
                                        Else
                                            tmp_rdr(ColName) = fieldData(i).ToString
                                        End If
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try
                                Else
                                    Try
                                        If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                            tmp_rdr(ColName) = fieldData(i).Substring(1).ToString
                                        ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            tmp_rdr(ColName) = fieldData(i).Substring(2).ToString
                                        Else
                                            tmp_rdr(ColName) = fieldData(i).ToString
                                        End If
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try
                                End If
                            Case 13
                                Try
                                    ' Code 13 uses the same leading line-feed trim as the text
                                    ' codes.
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tmp_rdr(ColName) = fieldData(i).ToString
                                    End If
                                    valCount += 1
                                Catch ex As Exception

                                End Try
                            Case 14
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        tmp_rdr(ColName) = CType(fieldData(i), Double)
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try
                                Else
                                    Try
                                        tmp_rdr(ColName) = CType(fieldData(i), Decimal)
                                        valCount += 1
                                    Catch ex As Exception
                                    End Try
                                End If
                            Case 15
                            Case 16
                            Case 17
                                Try
                                    ' A Byte holds 0 to 255, so text such as "300" or "-1" fails
                                    ' and the column stays DBNull.
                                    tmp_rdr(ColName) = CType(fieldData(i), Byte)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 18
                            Case 19
                            Case 20
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i), Long)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 21
                            Case 22
                            Case 23
                                Try
                                    ' CType to Date accepts the same date text as the CDate used
                                    ' for codes 7 and 135.
                                    tmp_rdr(ColName) = CType(fieldData(i), Date)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 24
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i), Date)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            ' Code 72 is stored as the plain string, with no line-feed trim.
                            Case 72
                                Try
                                    tmp_rdr(ColName) = fieldData(i).ToString()
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            ' These codes are listed but store nothing, so such columns never
                            ' reach the INSERT.
                            Case 128, 132, 133, 134, 204, 205
                            ' Codes 200 to 203 drop a leading line feed, or the first two
                            ' characters when the line feed is at index 1, before storing the
                            ' text.
                            Case 200
                                Try
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tmp_rdr(ColName) = fieldData(i).ToString
                                    End If
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 202
                                Try
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tmp_rdr(ColName) = fieldData(i).ToString
                                    End If
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 201
                                Try
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tmp_rdr(ColName) = fieldData(i).ToString
                                    End If
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 203
                                Try
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tmp_rdr(ColName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tmp_rdr(ColName) = fieldData(i).ToString
                                    End If
                                Catch ex As Exception
                                End Try
                            ' Codes 129 and 130 store the text unchanged, without the line-feed
                            ' trim used for 200 to 203.
                            Case 129 'adChar
                                Try
                                    tmp_rdr(ColName) = fieldData(i)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 135 'Date Time
                                Try
                                    tmp_rdr(ColName) = CDate(fieldData(i))
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 131 'adNumeric
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i), Decimal)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 130
                                Try
                                    tmp_rdr(ColName) = fieldData(i)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                            Case 230
                                Try
                                    tmp_rdr(ColName) = CType(fieldData(i).ToString, String)
                                    valCount += 1
                                Catch ex As Exception
                                End Try
                        End Select
                    End If
                Next
                ' Attachment paths are written only when an attachment folder is set. They are
                ' placed in the fresh row on every pass. They reach the INSERT only on the pass
                ' where ColName is one of the strAttachField names, because only ColName's cell is
                ' read below. An empty path is stored as "" rather than DBNull, so that column is
                ' still inserted. One Try covers all five, so an error on one field skips the
                ' fields after it.
                If Not String.IsNullOrEmpty(strAttachFolder) Then
                    Try

                        ' AttachFilePath entries 0 to 4 map in order to attachment fields 1 to 5.
                        If AttachFilePath(0) = "" Then
                            tmp_rdr(strAttachField1) = ""
                        Else
                            tmp_rdr(strAttachField1) = AttachFilePath(0)
                        End If
                        If AttachFilePath(1) = "" Then
                            tmp_rdr(strAttachField2) = ""
                        Else
                            tmp_rdr(strAttachField2) = AttachFilePath(1)
                        End If
                        If AttachFilePath(2) = "" Then
                            tmp_rdr(strAttachField3) = ""
                        Else
                            tmp_rdr(strAttachField3) = AttachFilePath(2)
                        End If
                        If AttachFilePath(3) = "" Then
                            tmp_rdr(strAttachField4) = ""
                        Else
                            tmp_rdr(strAttachField4) = AttachFilePath(3)
                        End If
                        If AttachFilePath(4) = "" Then
                            tmp_rdr(strAttachField5) = ""
                        Else
                            tmp_rdr(strAttachField5) = AttachFilePath(4)
                        End If
                    Catch ex As Exception
                    End Try
                End If
                ' The row is added under tbl's own column rules. An exception here is not caught
                ' locally and ends the call with -115.
                tbl.Rows.Add(tmp_rdr)
                ' Only a column whose cell received a value joins the INSERT. A DBNull column is
                ' left out of the column list entirely.
                If IsDBNull(tmp_rdr(ColName)) = False Then
                    valCount += 1
                    tmp_rdr(ColName) = tmp_rdr(ColName)
                    ' The type code and dbFileTypeFlag decide whether the name is written bare or
                    ' as [name]. Codes 200 to 203 and the date codes 7 and 135 are bare only for
                    ' flag 30. Code 12 and all other codes are bare for flags 40 and 50. Codes 5
                    ' and 13 are always bare. Example: with flag 0, columns Subj (200) and Sent
                    ' (135) give "[Subj],[Sent]" and "?,?".
                    Select Case ColType
                        Case 200, 201, 202, 203
                            If dbFileTypeFlag = 30 Then
                                If strInsertFld = "" Then
                                    strInsertFld = ColName
                                    strInsertVal = "?"
                                Else
                                    strInsertFld = strInsertFld & "," & ColName
                                    strInsertVal = strInsertVal & ",?"
                                End If
                            Else
                                If strInsertFld = "" Then
                                    strInsertFld = "[" & ColName & "]"
                                    strInsertVal = "?"
                                Else
                                    strInsertFld = strInsertFld & ",[" & ColName & "]"
                                    strInsertVal = strInsertVal & ",?"
                                End If
                            End If
                        ' Date codes follow the same quoting as the text codes above.
                        Case 7, 135
                            If dbFileTypeFlag = 30 Then
                                If strInsertFld = "" Then
                                    strInsertFld = ColName
                                    strInsertVal = "?"
                                Else
                                    strInsertFld = strInsertFld & "," & ColName
                                    strInsertVal = strInsertVal & ",?"
                                End If
                            Else
                                If strInsertFld = "" Then
                                    strInsertFld = "[" & ColName & "]"
                                    strInsertVal = "?"
                                Else
                                    strInsertFld = strInsertFld & ",[" & ColName & "]"
                                    strInsertVal = strInsertVal & ",?"
                                End If
                            End If
                        ' Code 12 is bare for flags 40 and 50, matching its text handling for flag
                        ' 40 in the conversion step.
                        Case 12
                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 50 Then
                                If strInsertFld = "" Then
                                    strInsertFld = ColName
                                    strInsertVal = "?"
                                Else
                                    strInsertFld = strInsertFld & "," & ColName
                                    strInsertVal = strInsertVal & ",?"
                                End If
                            Else
                                If strInsertFld = "" Then
                                    strInsertFld = "[" & ColName & "]"
                                    strInsertVal = "?"
                                Else
                                    strInsertFld = strInsertFld & ",[" & ColName & "]"
                                    strInsertVal = strInsertVal & ",?"
                                End If
                            End If
                        ' Codes 5 and 13 are written bare under every flag.
                        Case 5, 13
                            If strInsertFld = "" Then
                                strInsertFld = ColName
                                strInsertVal = "?"
                            Else
                                strInsertFld = strInsertFld & "," & ColName
                                strInsertVal = strInsertVal & ",?"
                            End If
                        ' Any other code is bare for flags 40 and 50 and bracketed for the rest.
                        Case Else
                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 50 Then
                                If strInsertFld = "" Then
                                    strInsertFld = ColName
                                    strInsertVal = "?"
                                Else
                                    strInsertFld = strInsertFld & "," & ColName
                                    strInsertVal = strInsertVal & ",?"
                                End If
                            Else
                                If strInsertFld = "" Then
                                    strInsertFld = "[" & ColName & "]"
                                    strInsertVal = "?"
                                Else
                                    strInsertFld = strInsertFld & ",[" & ColName & "]"
                                    strInsertVal = strInsertVal & ",?"
                                End If
                            End If

                    End Select
                    ' The value is appended right after its "?" so the positions stay aligned.
                    insertValues.Add(tmp_rdr(ColName))
                End If
            Next
            ' Null characters are removed from the body before it is bound as the last parameter.
            TmpBdy = TmpBdy.Replace(vbNullChar, "")

            ' Only the listed flag values run an INSERT. Any other flag passes through this Select
            ' with no database write, and the function still returns 0.
            Select Case dbFileTypeFlag
                ' The body always goes last, bound to the final "?". The message column is
                ' bracketed here, as in the loop's bracketed branches.
                Case 0, 1, 10, 11, 20, 21 'Access DB, Access 2000
                    'Prepare Insert SQL
                    If strInsertFld = "" Then
                        strInsertFld = "[" & MessageFldName & "]"
                        strInsertVal = "?"
                    Else
                        strInsertFld = strInsertFld & ",[" & MessageFldName & "]"
                        strInsertVal = strInsertVal & ",?"
                    End If
                    insertValues.Add(TmpBdy)

                    ' Table and column names are concatenated into the SQL text, while values
                    ' travel only as parameters. Example: one column Subj plus the body gives
                    ' INSERT INTO MainTableName ([Subj],[MessageFldName]) VALUES (?,?).
                    strInsertSQL = "INSERT INTO " & MainTableName & " (" & strInsertFld & ") VALUES (" & strInsertVal & ")"
                    ' A new connection is opened for each message from setConnectionString(). The
                    ' Using blocks dispose the command and the connection even if ExecuteNonQuery
                    ' throws.
                    Using cmd As New System.Data.OleDb.OleDbConnection(setConnectionString())
                    cmd.Open()
                    Using rs As New OleDbCommand(strInsertSQL, cmd)
                    For p As Integer = 0 To insertValues.Count - 1
                        ' The @p names play no part in matching the "?" markers; binding follows
                        ' list order, so insertValues must match strInsertVal one to one.
                        rs.Parameters.AddWithValue("@p" & p, insertValues(p))
                    Next
                    ' The affected-row count is not checked. Any provider error goes to the outer
                    ' Catch.
                    rs.ExecuteNonQuery()
                    End Using
                    cmd.Close()
                    End Using
                ' Flag 30 takes the same OLE DB path but writes the message column bare, matching
                ' the bare names used for flag 30 in the loop.
                Case 30 'OLEDB
                    'Prepare Insert SQL
                    If strInsertFld = "" Then
                        strInsertFld = MessageFldName
                        strInsertVal = "?"
                    Else
                        strInsertFld = strInsertFld & "," & MessageFldName
                        strInsertVal = strInsertVal & ",?"
                    End If
                    insertValues.Add(TmpBdy)
                    strInsertSQL = "INSERT INTO " & MainTableName & " (" & strInsertFld & ") VALUES (" & strInsertVal & ")"
                    Using cmd As New System.Data.OleDb.OleDbConnection(setConnectionString())

                    cmd.Open()
                    Using rs As New OleDbCommand(strInsertSQL, cmd)
                    For p As Integer = 0 To insertValues.Count - 1
                        rs.Parameters.AddWithValue("@p" & p, insertValues(p))
                    Next
                    rs.ExecuteNonQuery()
                    End Using
                    cmd.Close()
                    End Using
                ' Flags 40 and 50 use the ODBC classes, with the message column written bare like
                ' their other columns.
                Case 40, 50
                    'Prepare Insert SQL
                    If strInsertFld = "" Then
                        strInsertFld = MessageFldName
                        strInsertVal = "?"
                    Else
                        strInsertFld = strInsertFld & "," & MessageFldName
                        strInsertVal = strInsertVal & ",?"
                    End If
                    insertValues.Add(TmpBdy)

                    strInsertSQL = "INSERT INTO " & MainTableName & " (" & strInsertFld & ") VALUES (" & strInsertVal & ")"
                    ' Flags 40 and 50 go through ODBC, which also binds "?" by position; the
                    ' column conversions above treat 40 specially, and 50 only for code 5 and bare names.
                    Using cmd As New System.Data.Odbc.OdbcConnection(setConnectionString())
                    cmd.Open()
                    Using rs As New System.Data.Odbc.OdbcCommand(strInsertSQL, cmd)
                    For p As Integer = 0 To insertValues.Count - 1
                        ' As with OLE DB, the order of insertValues, not these names, decides
                        ' which "?" each value fills.
                        rs.Parameters.AddWithValue("@p" & p, insertValues(p))
                    Next
                    rs.ExecuteNonQuery()
                    End Using
                    cmd.Close()
                    End Using
            End Select

        Catch ex As Exception
            ' Any error not swallowed by an inner Try is shown in full to the user. That covers
            ' splitting, row handling, opening the connection and executing. If the failure comes
            ' before ExecuteNonQuery, no row is written.
            System.Windows.Forms.MessageBox.Show(ex.ToString)
            ' -115 tells the caller that this message was not stored.
            AddNewMsgData = -115
        End Try
    End Function

End Module
