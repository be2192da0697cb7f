' Splits a text message into repeated records and stores each record as one database row, using a
' label-to-column map read from a definition file. getSubFieldName fills subDBField from schema1
' and sizes subfieldData. getSubExcelFieldName then reads the label and column pairs and copies
' each column's size and type from subDBField, so it has to run after getSubFieldName.
' setSubTableData cuts TmpMessage at each line that starts with the first label. For each piece,
' analysisSubMailStr tags the lines with field numbers, setSubTextStrE and getSubMailStrE copy
' label values into subfieldData, and addSubNewData converts them and inserts them through OLE DB
' or ODBC depending on dbFileTypeFlag.
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.Odbc
Module SubTable1

    ''' <summary>
    ''' When at least one record was found, returns the code of the last record's insert, or of the
    ''' SubTable2 step that followed it, so an earlier record's failure is overwritten by later
    ''' ones. Returns -106 when no record was found or anything threw. Each record is inserted
    ''' before the next is parsed.
    ''' </summary>
    Public Function setSubTableData() As Short
        Dim Pos, StartPos, EndPos As Integer
        Dim rtnCode As Short
        Dim tmpData, subData As String
        Dim tmpRtn As Integer
        Dim subRecNum As Integer

        Try

            tmpData = ""

            '文字列終端子は取り除く
            tmpData = pelvera.StripTerminator(TmpMessage)

            StartPos = 0
            EndPos = 0
            ' StartPos holds the 1-based position of the current record's label, and an InStr
            ' result of 0 ends the loop.
            Pos = InStr(StartPos + 1, tmpData, subExcelField(1).ExcelName)
            StartPos = Pos

            Dim tmpStrLen As Integer = Len(tmpData)
            Do While StartPos > 0
                ' sub2StartPos and sub2EndPos are not locals, so the current record's bounds stay
                ' in shared fields while the calls below run.
                sub2StartPos = StartPos
                sub2EndPos = InStr(sub2StartPos + 1, tmpData, subExcelField(1).ExcelName)
                If sub2EndPos = 0 Then sub2EndPos = Len(tmpData)

                ' A label opens a record only when the two characters before it are CR LF, so the
                ' same text in the middle of a line is skipped, though the loop still advances
                ' past it.
                If Mid(tmpData, StartPos - 2, 2) = vbCrLf Then
                    ' Each record runs from its label up to the next label, and the last runs to
                    ' the end of the message. Labels at 10, 50 and 90 in a 120-character message
                    ' give Mid(10, 40), Mid(50, 40) and Mid(90, 31).
                    subData = Mid(tmpData, StartPos, sub2EndPos - StartPos + If(sub2EndPos = Len(tmpData), 1, 0))
                    ' subData is passed by reference and analysisSubMailStr appends a CR to it.
                    ' The next iteration overwrites it.
                    Call setSubTextData(subData)
                    ' addSubNewData reads the subfieldData that setSubTextData has just filled, so
                    ' these two calls must stay in this order.
                    tmpRtn = addSubNewData()

                    subRecNum = subRecNum + 1

                    ' The second-level step runs only after this record's insert returned 0, which
                    ' is also when addSubNewData has refreshed subLinkVal.
                    If subTableFlag2 = True And tmpRtn = 0 Then
                        tmpRtn = SubTable2.setSubTableData2()
                    End If
                End If

                ' tmpStrLen doubles as the position of the next label. It equals Len(tmpData) on
                ' the first pass and when no further label exists, and then InStr searches again
                ' and returns 0 at the end. Otherwise StartPos jumps to the position found last
                ' time. For labels at 10, 50 and 90 in 120 characters: after the first record
                ' StartPos is 50 and tmpStrLen is 90. The second record takes 90 and tmpStrLen
                ' becomes 120. The third search from 91 returns 0.
                If tmpStrLen = Len(tmpData) Then
                    StartPos = InStr(StartPos + 1, tmpData, subExcelField(1).ExcelName)
                Else
                    StartPos = tmpStrLen
                End If
                tmpStrLen = InStr(StartPos + 1, tmpData, subExcelField(1).ExcelName)
                If tmpStrLen = 0 Then
                    tmpStrLen = Len(tmpData)
                End If
            Loop

            ' subRecNum acts as a Boolean here: any nonzero count is true.
            If subRecNum Then
                setSubTableData = tmpRtn
            Else
                setSubTableData = -106
            End If
        Catch ex As Exception
            setSubTableData = -106
        End Try

    End Function

    ''' <summary>
    ''' Resets the per-record values, then hands each CR-delimited line of tmpData to setSubTextStrE
    ''' in turn. fieldNo carries the next definition index from line to line, so labels are matched
    ''' only in definition order. st carries the line index that getSubMailStrE moves forward
    ''' through ByRef. Exceptions are swallowed, and values set before a failure remain.
    ''' </summary>
    Public Sub setSubTextData(ByRef tmpData As String)
        Dim Pos, EndPos As Integer
        Dim CrPos As String
        Dim tmpStr1, tmpStr2 As String
        Dim tmpStr3 As String
        Dim cnt, st As Integer
        Dim fieldNo As Integer
        'ＤＢとエクセルの関連づけを行う

        Try
            '2001/1/23
            ''メールフィールドの初期化(NULLにする)
            st = 1
            ' subfieldData is indexed like subDBField, so clearing 1 to subfieldNum resets every
            ' column's value before the new record is parsed. Index 0 is not used.
            For cnt = 1 To subfieldNum
                subfieldData(cnt) = ""
            Next
            subfieldMemo = ""

            'メールを行単位に分解し保持
            CrPos = vbCr
            ' Besides building the line arrays, this call appends a CR to tmpData through ByRef,
            ' so the last line is also terminated before the loop below searches for it.
            Call analysisSubMailStr(tmpData)


            cnt = 1
            Pos = 1
            fieldNo = 1
            ' Pos < Len stops the loop before the final character, which is the CR appended by
            ' analysisSubMailStr.
            Do While Pos < Len(tmpData)
                ' The position returned by pelvera.FinedString is used as the CR ending the
                ' current line, and the line text runs from Pos up to it.
                EndPos = pelvera.FinedString(Pos, tmpData, CrPos)
                tmpStr1 = Mid(tmpData, Pos, EndPos - Pos)
                ' tmpStr2 is the rest of the record from this line on, which setSubTextStrE uses
                ' for subfieldMemo. A length of Len - Pos leaves off the final character, the
                ' appended CR.
                tmpStr2 = Mid(tmpData, Pos, Len(tmpData) - Pos)
                fieldNo = setSubTextStrE(st, tmpStr1, tmpStr2, fieldNo)
                ' Adding 2 steps over the CR and the LF that follows it in a CR LF pair.
                Pos = EndPos + 2
            Loop

        Catch ex As Exception
        End Try

    End Sub
    '''''''''''''''''''''''''''''''''''''''''''
    '
    'メール文字列を行単位に分解
    '
    '''''''''''''''''''''''''''''''''''''''''''
    Public Sub analysisSubMailStr(ByRef mailStr As String)
        ' Splits mailStr into subMailText lines and tags each line in subMailNo with the field it
        ' belongs to. The two passes are needed because the arrays are sized from a first count of
        ' CR characters before they are filled. mailStr is changed for the caller: the CR appended
        ' here terminates the last line.
        Dim CrPos As Integer
        Dim StartPos, lenNo As Integer
        Dim tmpNo As Short

        mailStr = mailStr + vbCr
        StartPos = 1
        subMailTextNo = 0
        CrPos = InStr(StartPos, mailStr, vbCr)
        Do While CrPos > 0
            subMailTextNo = subMailTextNo + 1
            StartPos = CrPos + 1
            CrPos = InStr(StartPos, mailStr, vbCr)
        Loop

        '行数をカウントした後設定
        ReDim subMailText(subMailTextNo)
        ReDim subMailNo(subMailTextNo)
        '文字列を切り分け
        StartPos = 1
        subMailTextNo = 0
        CrPos = InStr(StartPos, mailStr, vbCr)
        Do While CrPos > 0
            subMailTextNo = subMailTextNo + 1
            lenNo = CrPos - StartPos
            subMailText(subMailTextNo) = Mid(mailStr, StartPos, lenNo)
            StartPos = CrPos + 1
            ' An LF directly after the CR is skipped so that it does not begin the next line.
            If Mid(mailStr, StartPos, 1) = vbLf Then
                StartPos = StartPos + 1
            End If
            CrPos = InStr(StartPos, mailStr, vbCr)
            ' Moving CrPos one past the CR makes each line after the first keep its trailing CR,
            ' while the first line does not. For AB CR LF CD CR LF plus the appended CR, the lines
            ' are AB, then CD followed by CR, then a lone CR. getSubMailStrE removes that trailing
            ' CR from the values it returns.
            If CrPos > 0 Then CrPos = CrPos + 1
        Loop

        'フィールド名の存在する行のフラグを付加する
        tmpNo = 1
        ' Each line is tested against definitions from tmpNo on, where tmpNo is the last field
        ' found. A label is therefore recognised only if its definition is not earlier than the
        ' previous one, and 0 marks a line without a label.
        For StartPos = 1 To subMailTextNo
            subMailNo(StartPos) = serchSubFieldNameE(subMailText(StartPos), tmpNo)
            If subMailNo(StartPos) > 0 Then tmpNo = subMailNo(StartPos)
        Next
        'フィールド名を持たない行にフラグを付ける
        tmpNo = subMailNo(1)
        ' Unlabelled lines inherit the number of the labelled line above them, so a multi-line
        ' value becomes one run of equal numbers. Lines before the first label keep 0 because
        ' tmpNo stays 0 until a label appears. For example, 0,2,0,0,3,0 becomes 0,2,2,2,3,3.
        For StartPos = 1 To subMailTextNo
            If tmpNo > 0 And subMailNo(StartPos) = 0 Then
                subMailNo(StartPos) = tmpNo
            Else
                tmpNo = subMailNo(StartPos)
            End If
        Next
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''
    '
    'フィールド名を持つ場合そのフィールド番号を返す
    '
    '''''''''''''''''''''''''''''''''''''''''''
    Public Function serchSubFieldNameE(ByRef tmpStr As String, ByRef ExcelCount As Short) As Short
        ' Returns the index of the first definition, from ExcelCount on, whose trimmed label
        ' occurs within the first Len(label) characters of tmpStr, or 0. The limit uses the
        ' untrimmed length, so for the label Tel: (length 4) a match at positions 1 to 4 counts
        ' and one at 5 does not. An empty label never matches, because the limit is then 0.
        Dim Pos As Integer
        Dim cnt As Short

        serchSubFieldNameE = 0
        For cnt = ExcelCount To subExcelFieldNum
            Pos = InStr(1, tmpStr, Trim(subExcelField(cnt).ExcelName))
            If Pos <= Len(subExcelField(cnt).ExcelName) And Pos > 0 Then
                serchSubFieldNameE = cnt
                Exit For
            End If
        Next cnt
    End Function
    '''''''''''''''''''''''''''''''''''''''''''
    '
    'メールデータを該当欄に設定する
    '
    ' 戻り値：Excel定義数（指定行未満）
    '
    '''''''''''''''''''''''''''''''''''''''''''
    Public Function setSubTextStrE(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpStr2 As String, ByRef ExcelCount As Integer) As Short
        ' Looks for a definition, from ExcelCount on, whose label starts the line exactly and
        ' whose column name matches a schema column. On a match it stores the value found by
        ' getSubMailStrE and returns the next definition index, and it fills subfieldMemo when
        ' this is the memo definition. Otherwise ExcelCount comes back unchanged. With Name:,
        ' Tel:, Note: and ExcelCount 1, the line Tel:123 matches index 2 and returns 3, so a later
        ' Name: line is no longer matched.
        Dim cnt1, cnt2 As Integer
        Dim tmpStr1 As String = New String(" "c, Len(tmpStr2))
        Dim chk As Integer

        setSubTextStrE = ExcelCount

        For cnt1 = ExcelCount To subExcelFieldNum
            ' String.IndexOf returns 0 for an empty label, so a definition without a label passes
            ' this test and only the column-name comparison below decides.
            chk = tmpStr.IndexOf(subExcelField(cnt1).ExcelName.ToString())
            If chk = 0 Then
                If chk >= 0 And chk < subExcelField(cnt1).ExcelName.Length Then
                    For cnt2 = 1 To subfieldNum
                        If Trim(subDBField(cnt2).name) = Trim(subExcelField(cnt1).DBName) Then
                            ' getSubMailStrE receives the label, not the line. It searches the
                            ' line arrays itself from startNo and may move startNo over
                            ' continuation lines.
                            If getSubMailStrE(startNo, subExcelField(cnt1).ExcelName, subDBField(cnt2).Type, subDBField(cnt2).Size, tmpStr1) = 0 Then
                                subfieldData(cnt2) = tmpStr1
                            End If
                            setSubTextStrE = cnt1 + 1
                            If subfieldMemoNo = cnt1 Then
                                ' subfieldMemo gets everything in the record after the label,
                                ' including all following lines. tmpStr2 begins with this line,
                                ' whose first characters are the label.
                                subfieldMemo = Mid(tmpStr2, Len(subExcelField(cnt1).ExcelName) + 1)
                            End If
                            Exit Function
                        End If
                    Next cnt2
                End If
            End If
        Next cnt1
    End Function
    '''''''''''''''''''''''''''''''''''''''''''
    '
    'メール行文字列のフィールド番号を返す
    '
    '''''''''''''''''''''''''''''''''''''''''''
    Public Function getSubMailNo(ByRef tmpI As Integer) As String
        ' Returns the text of the lines tagged tmpI, concatenated without separators. When
        ' separate runs carry the number, each run reassigns the result, so a later run replaces
        ' an earlier one. With no match, the result is 0 converted to a string.
        Dim cnt1, i As Integer

        getSubMailNo = 0

        For cnt1 = 1 To subMailTextNo
            If tmpI = subMailNo(cnt1) Then
                getSubMailNo = subMailText(cnt1)
                For i = cnt1 + 1 To subMailTextNo
                    If subMailNo(i) = tmpI Then
                        getSubMailNo = getSubMailNo + subMailText(i)
                    Else
                        ' Setting the outer loop variable makes the scan resume just after the run
                        ' that was consumed.
                        cnt1 = i - 1
                        Exit For
                    End If
                Next
            End If
        Next cnt1
    End Function
    '''''''''''''''''''''''''''''''''''''''''''
    '
    'メールデータより該当欄抽出
    '
    '''''''''''''''''''''''''''''''''''''''''''
    Public Function getSubMailStrE(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef rtnStr As Object) As Short
        ' Finds the first line from startNo that begins with the label and takes the rest of that
        ' line as the value. For some column types it also appends the following lines of the same
        ' field, joined by LF. startNo is updated through ByRef for the next call. The value comes
        ' back in rtnStr with trailing spaces and one trailing CR removed, and it is empty when no
        ' line matches. The return code is always 0.
        Dim actStr As String
        Dim cnt As Integer
        Dim cnt2 As Integer
        Dim MaxNo As Integer
        Dim FNo As Integer
        Dim tmpS1 As String
        Dim tmpS2 As String

        actStr = ""
        For cnt = startNo To subMailTextNo
            '先頭の空白が有る場合は、チェックしない
            If Len(tmpStr) - Len(Trim(tmpStr)) > 0 Then
                tmpS1 = subMailText(cnt)
            Else
                tmpS1 = Trim(subMailText(cnt))
            End If

            Try
                ' Substring throws when the line is shorter than the label, and the empty result
                ' then simply fails the comparison.
                tmpS2 = tmpS1.Substring(0, tmpStr.Length)
            Catch
                tmpS2 = ""
            End Try

            If tmpS2 = tmpStr Then
                FNo = subMailNo(cnt)
                actStr = tmpS1.Substring(tmpStr.Length, tmpS1.Length - tmpStr.Length)
                ' Continuation lines are collected for codes 203 and 201 in every case, for 202
                ' and 13 only when the column size exceeds 255, and for 12 only when
                ' dbFileTypeFlag is 40. Any other column takes just the rest of the label line.
                If tmpType = 203 Or tmpType = 201 Then
                    ' Continuation lines keep their own trailing CR, so joining with LF leaves CR
                    ' LF inside the value. Note:a CR followed by b CR yields a CR LF b once the
                    ' final CR is stripped.
                    For cnt2 = cnt + 1 To subMailTextNo
                        If subMailNo(cnt2) = FNo Then
                            actStr = actStr & vbLf & subMailText(cnt2)
                        Else
                            ' cnt is set to the last line of the run, and startNo then points at
                            ' that line, not past it. If the run reaches the last line, the inner
                            ' loop ends without changing cnt.
                            cnt = cnt2 - 1
                            Exit For
                        End If
                    Next cnt2
                    startNo = cnt
                ElseIf tmpType = 202 Then
                    If tmpSize > 255 Then
                        For cnt2 = cnt + 1 To subMailTextNo
                            If subMailNo(cnt2) = FNo Then
                                actStr = actStr & vbLf & subMailText(cnt2)
                            Else
                                cnt = cnt2 - 1
                                Exit For
                            End If
                        Next cnt2
                        startNo = cnt
                    End If
                ElseIf (tmpType = 12) And dbFileTypeFlag = 40 Then
                    For cnt2 = cnt + 1 To subMailTextNo
                        If subMailNo(cnt2) = FNo Then
                            actStr = actStr & vbLf & subMailText(cnt2)
                        Else
                            cnt = cnt2 - 1
                            Exit For
                        End If
                    Next cnt2
                    startNo = cnt
                ElseIf tmpType = 13 Then
                    If tmpSize > 255 Then
                        For cnt2 = cnt + 1 To subMailTextNo
                            If subMailNo(cnt2) = FNo Then
                                actStr = actStr & vbLf & subMailText(cnt2)
                            Else
                                cnt = cnt2 - 1
                                Exit For
                            End If
                        Next cnt2
                        startNo = cnt
                    End If
                Else
                    ' A single-line value moves startNo one past the matched line.
                    startNo = cnt + 1
                End If
                Exit For
            End If
        Next cnt

        ' VB RTrim removes only spaces, so the CR left on later lines by analysisSubMailStr is
        ' removed explicitly: 123 CR becomes 123.
        If Right(RTrim(actStr), 1) = vbCr Then
            rtnStr = Left(RTrim(actStr), Len(RTrim(actStr)) - 1)
        Else
            rtnStr = RTrim(actStr)
        End If
        getSubMailStrE = 0
    End Function

    ''' <summary>
    ''' Reads the definition file as pairs of delimited values, label then column name, into
    ''' subExcelField. The first pass counts the pairs and sizes the array, and the second pass
    ''' fills it. File number 1 must not already be open. Returns 0, or the negated error number if
    ''' the first pass fails; the handler is switched off before the second pass, so errors there
    ''' reach the caller.
    ''' </summary>
    Public Function getSubExcelFieldName(ByRef tmpFileName As String) As Short
        Dim tmp1, tmp2 As String
        Dim cnt As Short

        tmp1 = ""
        tmp2 = ""

        getSubExcelFieldName = -1
        Err.Clear()
        On Error GoTo h_getFieldName1
        FileOpen(1, Trim(tmpFileName), OpenMode.Input)
        cnt = 0
        Do Until EOF(1)
            Input(1, tmp1)
            Input(1, tmp2)
            cnt = cnt + 1
        Loop

        ' A file holding the pairs "Title:","TitleCol" and "Qty:","QtyCol" gives a count of 2,
        ' filling entries 1 and 2 (index 0 is unused).
        subExcelFieldNum = cnt

        FileClose(1)
        ReDim subExcelField(subExcelFieldNum)

        On Error GoTo 0

        FileOpen(1, Trim(tmpFileName), OpenMode.Input)
        For cnt = 1 To subExcelFieldNum
            Input(1, tmp1)
            Input(1, tmp2)
            If Trim(tmp1) = "" Then
                subExcelField(cnt).ExcelName = ""
            Else
                ' Labels are stored untrimmed, because their padding matters to serchSubFieldNameE
                ' and getSubMailStrE.
                subExcelField(cnt).ExcelName = tmp1
            End If
            If Trim(tmp2) = "" Then
                subExcelField(cnt).DBName = ""
            Else
                subExcelField(cnt).DBName = tmp2
            End If
            ' This relies on subDBField having been filled by getSubFieldName; an unknown column
            ' leaves size and type at 0.
            Call getSubDBInfo(Trim(subExcelField(cnt).DBName), subExcelField(cnt).Size, subExcelField(cnt).Type)
        Next cnt
        FileClose(1)
        getSubExcelFieldName = 0
h_getFieldName1:
        If (Err.Number > 0) Then
            getSubExcelFieldName = -Err.Number
            FileClose(1)
        End If
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Copies the size and type of the schema column whose trimmed name equals FieldName. Returns 0
    ''' when found, otherwise -1 with both outputs 0. The loop does not stop at a match, so with
    ''' duplicate names the last one wins.
    ''' </summary>
    Public Function getSubDBInfo(ByRef FieldName As String, ByRef tmpSize As Integer, ByRef tmpType As Integer) As Short
        Dim cnt As Short

        getSubDBInfo = -1
        tmpSize = 0
        tmpType = 0
        For cnt = 1 To subfieldNum
            If Trim(subDBField(cnt).name) = Trim(FieldName) Then
                tmpSize = subDBField(cnt).Size
                tmpType = subDBField(cnt).Type
                getSubDBInfo = 0
            End If
        Next cnt
    End Function

    ''' <summary>
    ''' Fills subDBField from the ColumnName, ColumnSize and ProviderType columns of schema1 and
    ''' sizes subfieldData to match, both 1-based. subfieldNum is set before the loop, so if a
    ''' conversion throws partway, later entries keep default values while the count still covers
    ''' them.
    ''' </summary>
    Public Sub getSubFieldName(ByRef tmpTableName As String)
        Dim cnt As Integer

        Try
            '変数初期化
            ReDim subDBField(schema1.Rows.Count)
            ReDim subfieldData(schema1.Rows.Count)
            subfieldNum = schema1.Rows.Count

            cnt = 1
            For Each r As DataRow In schema1.Rows
                subDBField(cnt).name = r.Item("ColumnName")
                subDBField(cnt).Size = r.Item("ColumnSize")
                subDBField(cnt).Type = r.Item("ProviderType")
                cnt = cnt + 1
            Next r

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the maximum of subTable2LinkName in tmpTableName. It returns 0 for an empty table
    ''' name, and -1 after a message when flags 0, 1, 10 or 11 are set and tmpFileName does not
    ''' exist.
    ''' </summary>
    Public Function SubLinkNumMax(ByRef tmpServerName As String, ByRef tmpFileName As String, ByRef tmpTableName As String) As Short
        Dim Cn As DbConnection
        Dim Cm As DbCommand
        Dim DR As DbDataReader
        Dim SqlQuery As String
        Dim sqlStr As String

        If Len(tmpTableName) = 0 Then
            SubLinkNumMax = 0
            Exit Function
        End If

        Select Case dbFileTypeFlag
            Case 0, 1, 10, 11
                If System.IO.File.Exists(tmpFileName) = False Then
                    MessageBox.Show("ファイルは存在しません")
                    SubLinkNumMax = -1
                    Exit Function
                End If
            Case Else
        End Select

        Cn = Nothing
        sqlStr = setConnectionString()
        ' dbFileTypeFlag is compared with strings through implicit conversion: 40 and 50 use ODBC,
        ' and all other flags use OLE DB.
        If dbFileTypeFlag = "40" Or dbFileTypeFlag = "50" Then
            Cn = New OdbcConnection(sqlStr)
            Cm = New OdbcCommand
        Else
            Cn = New OleDbConnection(sqlStr)
            Cm = New OleDbCommand
        End If
        Try
            Cm.Connection = Cn
            Cn.Open()
            ' The table and column names are concatenated into the SQL text, so they must be valid
            ' identifiers for the provider.
            SqlQuery = "SELECT MAX(" & Trim(subTable2LinkName) & ") FROM " & tmpTableName
            Cm.CommandText = SqlQuery


            DR = Cm.ExecuteReader

            If DR.Read() Then
                ' Assigning to the Short result converts implicitly. An empty table yields DBNull
                ' and a maximum above 32767 overflows; both throw and end as 0.
                SubLinkNumMax = DR.GetValue(0)
            End If
        Catch ex As Exception
            SubLinkNumMax = 0
        Finally
            If Cn IsNot Nothing Then Cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Converts the current record's values to the column types in schema1 and inserts them into
    ''' SubTable1Name with the main link value. Returns 0, -106 (also when the insert fails), or -109
    ''' when the new link number cannot be read.
    ''' </summary>
    Public Function addSubNewData() As Short
        ' Builds the INSERT in schema1 order. Each converted value becomes a ? placeholder plus an
        ' entry in sqlVals, and columns whose cell is DBNull are omitted. The main link value is
        ' appended last as literal text, not as a parameter. On an OLE DB flag, values for Title
        ' and Qty with mainLinkVal 5 give INSERT INTO t ([Title],[Qty],[L]) VALUES (?,?,5), where
        ' L is mainLinkName, with two parameters.
        Dim cnt1, cnt2 As Short
        Dim tmpStr2 As String
        Dim tmpType As Short

        Dim SqlStr As String
        Dim SqlStr2 As String
        Dim actVal As String
        Dim sqlVals As New List(Of Object)


        addSubNewData = 0

        Try
            SqlStr = ""
            SqlStr2 = ""
            actVal = ""

            For Each r As DataRow In schema1.Rows
                tmpStr2 = r.Item("ColumnName")
                tmpType = r.Item("ProviderType")

                ' The loop variable is replaced by a fresh row of tbl1, so each schema column gets
                ' its own new row in which only the cell named tmpStr2 is set.
                r = tbl1.NewRow

                For cnt2 = 1 To subfieldNum
                    ' Only a non-empty value for this column is converted; otherwise the cell
                    ' stays as NewRow created it. Each conversion has its own empty Catch, so a
                    ' value that fails to convert leaves the cell untouched rather than failing
                    ' the record.
                    If subDBField(cnt2).name = tmpStr2 And subfieldData(cnt2).Length > 0 Then
                        Select Case tmpType
                            Case 200
                                Try
                                    ' A text value built from continuation lines can start with LF
                                    ' (label alone on the first line) or CR LF (label alone on a
                                    ' later line), and one or two leading characters are dropped.
                                    ' Note: CR followed by abc CR gives CR LF abc, so LF is at
                                    ' index 1 and abc is stored.
                                    If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 0 Then
                                        r.Item(tmpStr2) = subfieldData(cnt2).Substring(1).ToString
                                    Else
                                        If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 1 Then
                                            r.Item(tmpStr2) = subfieldData(cnt2).Substring(2).ToString
                                        Else
                                            r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            Case 201
                                Try
                                    If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 0 Then
                                        r.Item(tmpStr2) = subfieldData(cnt2).Substring(1).ToString
                                    Else
                                        If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 1 Then
                                            r.Item(tmpStr2) = subfieldData(cnt2).Substring(2).ToString
                                        Else
                                            r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            Case 203
                                Try
                                    If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 0 Then
                                        r.Item(tmpStr2) = subfieldData(cnt2).Substring(1).ToString
                                    Else
                                        If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 1 Then
                                            r.Item(tmpStr2) = subfieldData(cnt2).Substring(2).ToString
                                        Else
                                            r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            Case 202
                                Try
                                    If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 0 Then
                                        r.Item(tmpStr2) = subfieldData(cnt2).Substring(1).ToString
                                    Else
                                        If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 1 Then
                                            r.Item(tmpStr2) = subfieldData(cnt2).Substring(2).ToString
                                        Else
                                            r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            Case 135
                                Try
                                    r.Item(tmpStr2) = CDate(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 129
                                Try
                                    r.Item(tmpStr2) = subfieldData(cnt2)
                                Catch ex As Exception
                                End Try
                            Case 130
                                Try
                                    r.Item(tmpStr2) = subfieldData(cnt2)
                                Catch ex As Exception

                                End Try
                            Case 131
                                Try
                                    r.Item(tmpStr2) = CDec(subfieldData(cnt2))
                                Catch ex As Exception

                                End Try
                            Case 7
                                Try
                                    r.Item(tmpStr2) = CDate(subfieldData(cnt2))
                                Catch ex As Exception

                                End Try
                            ' Codes 204, 205, 128 and 134 assign nothing, so their cells stay as
                            ' NewRow created them.
                            Case 204
                            Case 205
                            Case 128
                            Case 134
                            Case 11
                                ' Under flag 40, code 11 is stored as text. Otherwise yes and no,
                                ' in any letter case, are turned into True and False before CBool,
                                ' and other text reaches CBool unchanged. The mapped value is
                                ' written back into subfieldData as a string.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 0 Then
                                            r.Item(tmpStr2) = subfieldData(cnt2).Substring(1).ToString
                                        Else
                                            If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 1 Then
                                                r.Item(tmpStr2) = subfieldData(cnt2).Substring(2).ToString
                                            Else
                                                r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try
                                Else
                                    Dim tmpYesNo As String

                                    Try
                                        tmpYesNo = subfieldData(cnt2).ToLower
                                        Select Case tmpYesNo
                                            Case "yes"
                                                subfieldData(cnt2) = True
                                            Case "no"
                                                subfieldData(cnt2) = False
                                            Case Else
                                        End Select

                                        r.Item(tmpStr2) = CBool(subfieldData(cnt2))
                                    Catch ex As Exception
                                    End Try
                                End If
                            Case 12
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 0 Then
                                            r.Item(tmpStr2) = subfieldData(cnt2).Substring(1).ToString
                                        Else
                                            If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 1 Then
                                                r.Item(tmpStr2) = subfieldData(cnt2).Substring(2).ToString
                                            Else
                                                r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Else
                                    Try
                                        If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 0 Then
                                            r.Item(tmpStr2) = subfieldData(cnt2).Substring(1).ToString
                                        Else
                                            If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 1 Then
                                                r.Item(tmpStr2) = subfieldData(cnt2).Substring(2).ToString
                                            Else
                                                r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If

                            Case 6
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        r.Item(tmpStr2) = CDec(subfieldData(cnt2))
                                    Catch ex As Exception
                                    End Try
                                Else
                                    Try
                                        r.Item(tmpStr2) = getCurrency(subfieldData(cnt2))
                                    Catch ex As Exception
                                    End Try
                                End If

                            Case 5
                                ' The same code converts differently per provider. Under flag 40,
                                ' 5 becomes a date and 14 a Double, and 6 a Decimal. Otherwise 5
                                ' becomes a Double, 14 a Decimal, and 6 goes through getCurrency.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        r.Item(tmpStr2) = CDate(subfieldData(cnt2))
                                    Catch ex As Exception
                                    End Try
                                Else
                                    Try
                                        r.Item(tmpStr2) = CDbl(subfieldData(cnt2))
                                    Catch ex As Exception
                                    End Try
                                End If

                            Case 14
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        r.Item(tmpStr2) = CDbl(subfieldData(cnt2))
                                    Catch ex As Exception
                                    End Try
                                Else
                                    Try
                                        r.Item(tmpStr2) = CDec(subfieldData(cnt2))
                                    Catch ex As Exception
                                    End Try
                                End If

                            Case 8
                                Try
                                    r.Item(tmpStr2) = CDbl(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 3
                                Try
                                    r.Item(tmpStr2) = CInt(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 4
                                Try
                                    r.Item(tmpStr2) = CSng(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 2
                                Try
                                    r.Item(tmpStr2) = CShort(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 17
                                Try
                                    r.Item(tmpStr2) = CByte(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 13
                                Try
                                    If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 0 Then
                                        r.Item(tmpStr2) = subfieldData(cnt2).Substring(1).ToString
                                    Else
                                        If subfieldData(cnt2).IndexOf(ControlChars.Lf) = 1 Then
                                            r.Item(tmpStr2) = subfieldData(cnt2).Substring(2).ToString
                                        Else
                                            r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            Case 20
                                Try
                                    r.Item(tmpStr2) = CLng(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 1
                                Try
                                    r.Item(tmpStr2) = CLng(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 10
                                Try
                                    r.Item(tmpStr2) = CInt(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 23
                                Try
                                    r.Item(tmpStr2) = CDate(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 24
                                Try
                                    r.Item(tmpStr2) = CDate(subfieldData(cnt2))
                                Catch ex As Exception
                                End Try
                            Case 72
                                Try
                                    r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                Catch ex As Exception
                                End Try
                            Case 230
                                Try
                                    r.Item(tmpStr2) = subfieldData(cnt2).ToString
                                Catch ex As Exception
                                End Try
                            Case Else
                        End Select
                    End If
                Next
                ' An exception from Rows.Add falls to the outer Catch and makes the whole record
                ' return -106.
                tbl1.Rows.Add(r)

                ' Column names are bracketed for most flags but left bare in three cases: under
                ' flag 30 for every type, under flag 40 for code 12 and the Else types, and for
                ' code 13 under any flag.
                If Not IsDBNull(r.Item(tmpStr2)) Then
                    Select Case tmpType
                        Case 200, 201, 202, 203
                            If dbFileTypeFlag = 30 Then
                                If SqlStr = "" Then
                                    SqlStr = tmpStr2
                                    SqlStr2 = "?"
                                Else
                                    SqlStr = SqlStr & "," & tmpStr2
                                    SqlStr2 = SqlStr2 & ",?"
                                End If
                            Else
                                If SqlStr = "" Then
                                    SqlStr = "[" & tmpStr2 & "]"
                                    SqlStr2 = "?"
                                Else
                                    SqlStr = SqlStr & ",[" & tmpStr2 & "]"
                                    SqlStr2 = SqlStr2 & ",?"
                                End If
                            End If
                        Case 7, 135
                            If dbFileTypeFlag = 30 Then
                                If SqlStr = "" Then
                                    SqlStr = tmpStr2
                                    SqlStr2 = "?"
                                Else
                                    SqlStr = SqlStr & "," & tmpStr2
                                    SqlStr2 = SqlStr2 & ",?"
                                End If
                            Else
                                If SqlStr = "" Then
                                    SqlStr = "[" & tmpStr2 & "]"
                                    SqlStr2 = "?"
                                Else
                                    SqlStr = SqlStr & ",[" & tmpStr2 & "]"
                                    SqlStr2 = SqlStr2 & ",?"
                                End If
                            End If

                        Case 12
                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 30 Then
                                If SqlStr = "" Then
                                    SqlStr = tmpStr2
                                    SqlStr2 = "?"
                                Else
                                    SqlStr = SqlStr & "," & tmpStr2
                                    SqlStr2 = SqlStr2 & ",?"
                                End If
                            Else
                                If SqlStr = "" Then
                                    SqlStr = "[" & tmpStr2 & "]"
                                    SqlStr2 = "?"
                                Else
                                    SqlStr = SqlStr & ",[" & tmpStr2 & "]"
                                    SqlStr2 = SqlStr2 & ",?"
                                End If
                            End If

                        Case 13
                            If SqlStr = "" Then
                                SqlStr = tmpStr2
                                SqlStr2 = "?"
                            Else
                                SqlStr = SqlStr & "," & tmpStr2
                                SqlStr2 = SqlStr2 & ",?"
                            End If
                        Case Else
                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 30 Then
                                If SqlStr = "" Then
                                    SqlStr = tmpStr2
                                    SqlStr2 = "?"
                                Else
                                    SqlStr = SqlStr & "," & tmpStr2
                                    SqlStr2 = SqlStr2 & ",?"
                                End If
                            Else
                                If SqlStr = "" Then
                                    SqlStr = "[" & tmpStr2 & "]"
                                    SqlStr2 = "?"
                                Else
                                    SqlStr = SqlStr & ",[" & tmpStr2 & "]"
                                    SqlStr2 = SqlStr2 & ",?"
                                End If
                            End If
                    End Select
                    sqlVals.Add(r.Item(tmpStr2))
                End If
            Next
            ' If no column received a value, nothing is inserted and the result stays 0.
            If Len(SqlStr2) Then
                If SqlStr.Length > 0 And SqlStr2.Length > 0 Then
                    Select Case dbFileTypeFlag
                        ' Flags not listed in either case insert nothing and still return 0.
                        Case 0, 1, 10, 11, 20, 21, 30
                            SqlStr = SqlStr & ",[" & mainLinkName.Trim() & "]"
                            SqlStr2 = SqlStr2 & "," & mainLinkVal
                            actVal = "INSERT INTO " & SubTable1Name & " (" & SqlStr & ") VALUES (" & SqlStr2 & ")"

                            Using myCn As New OleDbConnection(setConnectionString)
                            Dim myCmd As New OleDbCommand(actVal, myCn)
                            For Each v As Object In sqlVals
                                ' OLE DB and ODBC bind ? placeholders by position, so the
                                ' parameter name does not matter and the order of sqlVals must
                                ' follow the order of SqlStr2.
                                myCmd.Parameters.AddWithValue("?", v)
                            Next
                            myCn.Open()
                            myCmd.ExecuteNonQuery()
                            ' When a second-level table follows, the new maximum of
                            ' subTable2LinkName is read on the same open connection into
                            ' subLinkVal. A failure of the query or of GetInt32 (for example on
                            ' DBNull) returns -109, and the Using block still closes the
                            ' connection on that early exit.
                            If subTableFlag2 = True Then
                                Try
                                    actVal = "SELECT MAX(" & subTable2LinkName.Trim() & ") FROM " & SubTable1Name
                                    Dim odbcmd As OleDbCommand = New OleDbCommand(actVal, myCn)
                                    Dim myReader As OleDbDataReader = odbcmd.ExecuteReader()

                                    'ループ処理
                                    While myReader.Read()
                                        'データの取得
                                        subLinkVal = myReader.GetInt32(0)
                                    End While
                                    'リーダーを閉じる
                                    myReader.Close()
                                Catch ex As Exception
                                    addSubNewData = -109
                                    Exit Function
                                End Try
                            End If
                            myCn.Close()
                            End Using
                            addSubNewData = 0

                        Case 40, 50
                            ' The ODBC path leaves the link column name bare, while the OLE DB
                            ' path brackets it.
                            SqlStr = SqlStr & "," & mainLinkName.Trim()
                            SqlStr2 = SqlStr2 & "," & mainLinkVal
                            actVal = "INSERT INTO " & SubTable1Name & " (" & SqlStr & ") VALUES (" & SqlStr2 & ")"

                            Using myCn As New OdbcConnection(setConnectionString)
                            Dim myCmd As New OdbcCommand(actVal, myCn)
                            For Each v As Object In sqlVals
                                myCmd.Parameters.AddWithValue("?", v)
                            Next
                            myCn.Open()
                            myCmd.ExecuteNonQuery()
                            If subTableFlag2 = True Then
                                Try
                                    actVal = "SELECT MAX(" & subTable2LinkName.Trim() & ") FROM " & SubTable1Name
                                    Dim odbcmd As OdbcCommand = New OdbcCommand(actVal, myCn)
                                    Dim myReader As OdbcDataReader = odbcmd.ExecuteReader()

                                    'ループ処理
                                    While myReader.Read()
                                        'データの取得
                                        subLinkVal = myReader.GetInt32(0)
                                    End While
                                    'リーダーを閉じる
                                    myReader.Close()
                                Catch ex As Exception
                                    addSubNewData = -109
                                    Exit Function
                                End Try
                            End If
                            myCn.Close()
                            End Using
                            addSubNewData = 0

                        Case Else
                    End Select
                Else
                    addSubNewData = -106
                End If
            End If

        Catch ex As Exception
            addSubNewData = -106
        End Try
    End Function
End Module
