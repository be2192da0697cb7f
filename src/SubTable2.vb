''' <summary>
''' Splits a message into blocks that each start with the first configured label, breaks each block
''' into labelled lines, and tries one INSERT per block into the table named by SubTable2Name.
''' getSubFieldName2 fills subDBField2 from schema2. getSubExcelFieldName2 then reads label/column
''' pairs into subExcelField2 and looks up each column's size and type, so it must run after
''' getSubFieldName2 and before any data is processed. setSubTableData2 drives the rest: for each
''' block, setSubTextData2 has analysisSubMailStr2 split the block into subMailText2 with a label
''' number per line in subMailNo2, setSubTextStrE2 and getSubMailStrE2 fill subfieldData2 from those
''' arrays, and addSubNewData2 converts the values and runs a parameterized INSERT. All of these
''' share module-level arrays and counters, so each block overwrites the state left by the previous
''' one.
''' </summary>
Module SubTable2
    '機能:取出した情報をデータテーブルに書き込み(Line-1)
    '返り値: 0 - 成功
    '        負の値 - 失敗
    Public Function setSubTableData2() As Short

        ' Pos is not assigned before the first search below, so it holds 0 and that search starts
        ' at position 1.
        Dim Pos As Integer
        Dim tmpPos As Integer
        Dim cnt As Integer
        Dim tmpDEF As String ''区切り文字
        Dim tmpDEFFlag As Boolean ''区切り文字が最后の文字が判断
        Dim tmpStr As String ''一时文字列

        Dim tmpJ As Integer
        Dim tmpData As String
        Dim FNo As Integer
        Dim tmpText As String
        Dim tmpSL As Short
        Dim tmpStart As Integer
        Dim tmpFName As String
        Dim TmpMailNo As Integer
        Dim tmpI As Integer
        Dim fFlag As Boolean
        Dim TmpName As String
        Dim tmpS As Short


        Dim ret As Integer
        Dim tmpNo As Integer

        tmpNo = 0


        cnt = 0

        tmpStr = ""

        tmpData = ""


        Try

            ' tmpStr is still empty here, so tmpData is just the stripped message; all positions
            ' below are 1-based, as InStr and Mid use.
            tmpData = StripTerminator(TmpMessage) & tmpStr
            tmpText = ""

            FNo = 0


            ''配列格纳(--------)
            ''配列格纳(--------)   「tmpData」の一时保管から「Fields(1)」の切り
            tmpPos = InStr(Pos + 1, tmpData, subExcelField2(1).ExcelName)
            ' Pos is the start of the current block, or 0 when the first label is absent, which
            ' skips the loop and returns -107; tmpPos is the next occurrence of the same label, or
            ' Len(tmpData) when there is none, so it always marks where the block may end.
            Pos = tmpPos
            tmpPos = InStr(Pos + 1, tmpData, subExcelField2(1).ExcelName)
            If tmpPos = 0 Then tmpPos = Len(tmpData)
            ' Example: label at 7 and 17, sub2StartPos 5, sub2EndPos 20, text length 26: the first
            ' block is Mid(7, 10), characters 7 to 16; then Pos is 17 and tmpPos falls back to 26,
            ' so the second block is Mid(17, 3), cut at sub2EndPos; the next search from 18
            ' returns 0 and the loop ends.
            Do While Pos > 0
                ' Only blocks whose label lies strictly between sub2StartPos and sub2EndPos are
                ' stored; blocks outside are skipped but the scan still advances.
                If sub2EndPos > Pos And Pos > sub2StartPos Then
                    ' While sub2EndPos is not the end of the text it is a fixed limit; when it
                    ' equals Len(tmpData), the Else branch first tries to move it to where the
                    ' next section begins.
                    If sub2EndPos <> Len(tmpData) Then
                        ' A label counts only when CR LF sits just before it, that is, when it
                        ' starts a line; a label in mid-line is not a block start.
                        If Mid(tmpData, Pos - 2, 2) = Chr(13) & Chr(10) Then
                            ' The block runs from this label up to the next occurrence of the label,
                            ' or up to sub2EndPos when that comes first.
                            tmpText = Mid(tmpData, Pos, Math.Min(tmpPos, sub2EndPos) - Pos) ''一个邮件区域的数据
                            ' setSubTextData2 fills the shared subfieldData2 array that
                            ' addSubNewData2 reads right after, so these two calls must stay
                            ' paired and in this order.
                            Call setSubTextData2(tmpText) ''邮件区域的各区内容的设置
                            ' Only the last insert's code is kept in ret; cnt counts blocks handed
                            ' on, whether or not their insert succeeded.
                            ret = addSubNewData2()
                            cnt = cnt + 1
                        End If
                    Else
                        ' Sets sub2EndPos to the first subExcelField label, from index 2 onward,
                        ' found after Pos; once it is moved, later blocks take the first branch
                        ' with this new limit.
                        For tmpS = 2 To subExcelFieldNum
                            tmpI = InStr(Pos + 1, tmpData, subExcelField(tmpS).ExcelName)
                            If tmpI > 0 Then

                                sub2EndPos = tmpI
                                Exit For

                            End If
                        Next tmpS
                        If Mid(tmpData, Pos - 2, 2) = Chr(13) & Chr(10) Then
                            ' When the block reaches the very end of the text, one is added to the
                            ' length so the last character is kept; otherwise the length stops
                            ' before the next label, as in the first branch.
                            tmpText = Mid(tmpData, Pos, Math.Min(tmpPos, sub2EndPos) - Pos + If(Math.Min(tmpPos, sub2EndPos) = Len(tmpData), 1, 0)) ''一个邮件区域的数据
                            Call setSubTextData2(tmpText) ''邮件区域的各区内容的设置


                            ret = addSubNewData2()
                            cnt = cnt + 1
                        End If
                    End If
                End If

                ' When tmpPos is only the end-of-text fallback, a fresh search is made, which
                ' normally returns 0 and ends the loop; otherwise the next block starts at the
                ' label already found.
                If tmpPos = Len(tmpData) Then
                    Pos = InStr(Pos + 1, tmpData, subExcelField2(1).ExcelName)
                Else
                    Pos = tmpPos
                End If

                tmpPos = InStr(Pos + 1, tmpData, subExcelField2(1).ExcelName)
                If tmpPos = 0 Then
                    tmpPos = Len(tmpData)
                End If
            Loop

            ' No stored block means -107; otherwise the result is the code from the last
            ' addSubNewData2 call, so an earlier failed insert does not show if a later one
            ' succeeds.
            If cnt = 0 Then
                setSubTableData2 = -107
                Exit Function
            End If

            setSubTableData2 = CShort(ret)

        Catch ex As Exception
            ' Any exception in the scan or in the calls it makes gives -107, the same code as
            ' finding no block.
            setSubTableData2 = -107

        End Try

    End Function

    '機能:邮件区域情報区分け(-----)
    '入力值: tmpData - Mail区域
    '
    '返って值: 无
    Public Sub setSubTextData2(ByRef tmpData As String)
        Dim tmpI As Integer
        Dim tmpPos As Integer
        Dim tmpTxt As String
        Dim tmpType As String
        Dim tmpName As String
        Dim tmpNo As Integer
        Dim ret As Short
        Dim strNo As Integer
        Dim tmpI2 As Integer
        Dim tmpSEnd As Integer

        ' Clears every field value left by the previous block, so fields absent from this block
        ' stay empty and addSubNewData2 skips them.
        For tmpI = 1 To subfield2Num
            subfieldData2(tmpI) = ""
        Next tmpI
        subfieldMemo = ""


        tmpType = Chr(13)

        ' tmpData is passed ByRef, so after this call it ends with an extra CR, which gives the
        ' last line an end for the loop below; the call also rebuilds subMailText2 and subMailNo2
        ' for this block.
        Call analysisSubMailStr2(tmpData)

        ' strNo goes ByRef through setSubTextStrE2 into getSubMailStrE2, which moves it to the
        ' line where its search stopped, so later searches in subMailText2 start there. tmpI2 is
        ' the subExcelField2 index where the next label search begins; setSubTextStrE2 returns one
        ' past the last matched label.
        strNo = 1
        tmpI = 1
        tmpI2 = 1

        While tmpI < Len(tmpData)

            ' FinedString's result is used as the end of the current line: the name is cut up to
            ' it and the next scan starts two characters on, past a CR LF pair.
            tmpPos = FinedString(tmpI, tmpData, tmpType)

            tmpName = Mid(tmpData, tmpI, tmpPos - tmpI) ''「tmpData」の字段名
            ' tmpTxt runs from the line start to one character before the end of the block,
            ' dropping the CR appended above; setSubTextStrE2 uses it only to size a buffer and
            ' for the memo field.
            tmpTxt = Mid(tmpData, tmpI, Len(tmpData) - tmpI) ''「tmpData」の內容

            tmpI2 = setSubTextStrE2(strNo, tmpName, tmpTxt, tmpI2)
            tmpI = tmpPos + 2

        End While

    End Sub

    'D機能:邮件区域情報区分け(mailStr用)
    '入力值: 商品ファイルデータ
    '返り 值:無
    Public Sub analysisSubMailStr2(ByRef mailStr As String)


        ' Appending CR changes the caller's string too, since it is ByRef, and gives the last line
        ' a CR end like the others.
        mailStr = mailStr & Chr(13)
        Dim cnt As Integer
        Dim tmpI As Short
        Dim tmpPos As Integer
        Dim posC As Integer

        cnt = 1
        subMailText2No = 0

        ' The first pass only counts CR characters, to size the arrays.
        tmpPos = InStr(cnt, mailStr, Chr(13), vbBinaryCompare)

        While (tmpPos > 0)

            subMailText2No = subMailText2No + 1 ''Mail字段的个数
            cnt = tmpPos + 1 ''下一个「商品回车符号」的位置
            tmpPos = InStr(cnt, mailStr, Chr(13))
        End While

        ' Indices 1 to subMailText2No hold the lines; element 0 stays unused.
        ReDim subMailText2(subMailText2No)
        ReDim subMailNo2(subMailText2No)
        cnt = 1
        subMailText2No = 0


        ' Example: "A:1" CR LF "B:2" becomes "A:1" CR LF "B:2" CR; the first line is Mid(1, 3) =
        ' "A:1", cnt skips CR and LF to 6, the next CR at 9 is moved to 10, so the second line is
        ' Mid(6, 4), "B:2" with its CR. Each line after the first thus keeps its trailing CR,
        ' which getSubMailStrE2 removes at the end.
        tmpPos = InStr(cnt, mailStr, Chr(13), vbBinaryCompare)

        Do While Not tmpPos <= 0

            subMailText2No = subMailText2No + 1
            posC = tmpPos - cnt ''字段的长

            subMailText2(subMailText2No) = Mid(mailStr, cnt, posC) ''字段的取出,保存起来

            cnt = tmpPos + 1

            ' An LF right after the CR is skipped so the next line starts at its first real
            ' character; a CR with no LF also ends a line.
            If Mid(mailStr, cnt, 1) = Chr(10) Then
                cnt = cnt + 1
            End If
            tmpPos = InStr(cnt, mailStr, Chr(13))

            If tmpPos > 0 Then
                tmpPos = tmpPos + 1
            End If

        Loop
        ' Each line gets the number of the first subExcelField2 label, at or after tmpI, found
        ' near its start; tmpI moves to each match, so labels are matched in configured order and
        ' never before the last one found. 0 means no label.
        tmpI = 1
        For tmpPos = 1 To subMailText2No

            subMailNo2(tmpPos) = serchSubFieldNameE2(subMailText2(tmpPos), tmpI)
            If subMailNo2(tmpPos) > 0 Then
                tmpI = subMailNo2(tmpPos)
            End If


        Next tmpPos

        ' Unlabelled lines take the number of the nearest labelled line above them, so
        ' continuation lines belong to that field; lines before the first label stay 0. Example:
        ' 0, 3, 0, 0, 5 becomes 0, 3, 3, 3, 5.
        cnt = subMailNo2(1)


        For tmpPos = 1 To subMailText2No
            If cnt > 0 And subMailNo2(tmpPos) = 0 Then
                subMailNo2(tmpPos) = cnt
            Else
                cnt = subMailNo2(tmpPos)
            End If

        Next
    End Sub
    ''' <summary>
    ''' Returns the index of the first subExcelField2 entry from ExcelCount on whose trimmed label
    ''' occurs in tmpStr no later than the untrimmed label length, or 0. Example: label "Name:" (5
    ''' characters) matches " Name: x" at position 2, but not a line where it first occurs at
    ''' position 9.
    ''' </summary>
    Public Function serchSubFieldNameE2(ByRef tmpStr As String, ByRef ExcelCount As Short) As Short
        Dim tmp As Short
        Dim cnt As Short
        Dim tmpPos As Integer

        tmp = 0

        For cnt = ExcelCount To subExcelField2Num
            tmpPos = InStr(1, tmpStr, Trim(subExcelField2(cnt).ExcelName), vbBinaryCompare)


            If tmpPos <= Len(subExcelField2(cnt).ExcelName) And tmpPos > 0 Then
                tmp = cnt
                Exit For
            End If

        Next

        serchSubFieldNameE2 = tmp

    End Function
    ''' <summary>
    ''' Finds the first label from ExcelCount onward that tmpStr starts with and that maps to a
    ''' subDBField2 column, stores that column's value through getSubMailStrE2 and returns the label
    ''' index plus one; if nothing matches it returns ExcelCount, so the next line searches from the
    ''' same place.
    ''' </summary>
    Public Function setSubTextStrE2(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpStr2 As String, ByRef ExcelCount As Integer) As Short
        Dim tmpStr3 As String
        Dim Field As Integer
        Dim cnt As Integer
        Dim tmpPos As Integer


        ' tmpStr3 is only a holder for getSubMailStrE2's output, which replaces it, so its length
        ' does not limit the value.
        tmpStr3 = Space(Len(tmpStr2))

        setSubTextStrE2 = ExcelCount

        ' Starting at ExcelCount means labels are expected in configured order; a label already
        ' passed in this block will not match again.
        For cnt = ExcelCount To subExcelField2Num
            tmpPos = tmpStr.IndexOf(subExcelField2(cnt).ExcelName.ToString)

            ' Only a match at index 0 counts, so the line must start with the label exactly; the
            ' other two tests follow from that one.
            If tmpPos = 0 AndAlso tmpPos >= 0 And tmpPos < subExcelField2(cnt).ExcelName.Length Then

                For Field = 1 To subfield2Num
                    ' A label whose DBName matches no subDBField2 column is passed over and the
                    ' search goes on with the next label.
                    If Trim(subDBField2(Field).name) = Trim(subExcelField2(cnt).DBName) Then
                        ' getSubMailStrE2 returns 0 whenever it completes, so the value is stored,
                        ' "" when no line matched; the call also moves startNo on.
                        If getSubMailStrE2(startNo, subExcelField2(cnt).ExcelName, subDBField2(Field).Type, subDBField2(Field).Size, tmpStr3) = 0 Then
                            subfieldData2(Field) = tmpStr3
                        End If
                        setSubTextStrE2 = cnt + 1
                        ' For the label numbered subfieldMemo2No, all the text after the label to
                        ' the end of the block, not just this line, is also kept in subfieldMemo2.
                        If subfieldMemo2No <> cnt Then Exit Function
                        subfieldMemo2 = Mid(tmpStr2, Len(subExcelField2(cnt).ExcelName) + 1)
                        Exit Function
                    End If
                Next Field
            End If

        Next cnt

    End Function

    '機能:邮件区域情报返し
    '入力值: tmpI - 对象番号
    '返り值:邮件区域情报
    Public Function getSubMailNo2(ByRef tmpI As Integer) As String
        ' Returns the lines whose label number equals tmpI, joined without a separator; "" when
        ' none match or on an exception.
        Dim tmpNo1 As Integer
        Dim tmpNo2 As Integer

        Try

            getSubMailNo2 = ""
            For tmpNo1 = 1 To subMailText2No
                ' Changing tmpNo1 inside the loop makes the outer Next continue at the line after
                ' a run that ends before the last line, and setting tmpNo2 to subMailText2No stops
                ' the inner loop.
                If tmpI = subMailNo2(tmpNo1) Then
                    getSubMailNo2 = subMailText2(tmpNo1)
                    For tmpNo2 = tmpNo1 + 1 To subMailText2No
                        If subMailNo2(tmpNo2) = tmpI Then
                            getSubMailNo2 = getSubMailNo2 & subMailText2(tmpNo2)
                        Else
                            tmpNo1 = tmpNo2 - 1
                            tmpNo2 = subMailText2No
                        End If
                    Next tmpNo2
                End If
            Next tmpNo1

            Exit Function

        Catch ex As Exception
            getSubMailNo2 = ""
            Exit Function

        End Try

    End Function

    '機能:スペースを取る
    '入力值: tmpStr - 対象文字列
    Public Function getSubMailStrE2(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef rtnStr As Object) As Short
        Dim idx As Integer
        Dim idx2 As Integer
        Dim Pos As Integer
        Dim tmpStr2 As String
        Dim tmpStr3 As String
        Dim tmpStr4 As String
        Dim tmpNo As Integer

        tmpStr2 = ""

        For idx = startNo To subMailText2No

            ' A label with leading or trailing spaces is compared against the raw line, so those
            ' spaces must match; otherwise the line is trimmed first.
            If Len(tmpStr) - Len(Trim(tmpStr)) > 0 Then
                tmpStr3 = subMailText2(idx)
            Else
                tmpStr3 = Trim(subMailText2(idx))

            End If

            ' A line shorter than the label cannot match.
            If tmpStr3.Length < tmpStr.Length Then
                tmpStr4 = ""
            Else
                Try
                    tmpStr4 = tmpStr3.Substring(0, tmpStr.Length)
                Catch ex As Exception
                    tmpStr4 = ""
                End Try


            End If

            If tmpStr4 = tmpStr Then

                Pos = subMailNo2(idx)
                ' The value is the rest of the line after the label; lines after the first still
                ' carry their CR here.
                tmpStr2 = tmpStr3.Substring(tmpStr.Length, tmpStr3.Length - tmpStr.Length)
                ' Codes 201 and 203 always take continuation lines; 202 and 13 take them only when
                ' the size is over 255; 12 only when dbFileTypeFlag is 40; any other code keeps
                ' just this line.
                If tmpType = 203 Or tmpType = 201 Then

                    ' Example: matched line "Note:ab" CR followed by "cd" CR with the same number
                    ' gives "ab" CR LF "cd" CR, which the trimming below turns into "ab" CR LF
                    ' "cd"; if the match is the first line it has no CR, giving "ab" LF "cd".
                    For idx2 = idx + 1 To subMailText2No
                        If subMailNo2(idx2) = Pos Then
                            tmpStr2 = tmpStr2 & Chr(10) & subMailText2(idx2)
                        Else
                            idx = idx2 - 1
                            idx2 = subMailText2No
                        End If
                    Next

                    ' The next search starts at idx, the last line used, not after it.
                    startNo = idx

                    Exit For


                ElseIf tmpType = 202 Then
                    ' For code 202 with size up to 255, only this line is used and startNo is left
                    ' as it was.
                    If Not tmpSize > 255 Then
                        Exit For
                    End If
                    For idx2 = idx + 1 To subMailText2No
                        If subMailNo2(idx2) = Pos Then
                            tmpStr2 = tmpStr2 & Chr(10) & subMailText2(idx2)
                        Else
                            idx = idx2 - 1
                            idx2 = subMailText2No
                        End If
                    Next

                    startNo = idx

                    Exit For

                ElseIf tmpType = 12 And dbFileTypeFlag = 40 Then
                    For idx2 = idx + 1 To subMailText2No
                        If subMailNo2(idx2) = Pos Then
                            tmpStr2 = tmpStr2 & Chr(10) & subMailText2(idx2)
                        Else
                            idx = idx2 - 1
                            idx2 = subMailText2No
                        End If
                    Next


                    startNo = idx

                    Exit For

                ElseIf tmpType = 13 Then
                    If Not tmpSize > 255 Then
                        Exit For
                    End If

                    For idx2 = idx + 1 To subMailText2No
                        If subMailNo2(idx2) = Pos Then
                            tmpStr2 = tmpStr2 & Chr(10) & subMailText2(idx2)
                        Else
                            idx = idx2 - 1
                            idx2 = subMailText2No
                        End If
                    Next

                    startNo = idx

                    Exit For

                Else
                    ' Codes without continuation move startNo to the line after the match.
                    startNo = idx + 1

                    Exit For

                End If
            End If

        Next idx

        ' RTrim removes spaces only, so the trailing CR that lines after the first carry is
        ' dropped here explicitly.
        If Right(RTrim(tmpStr2), 1) = Chr(13) Then
            rtnStr = Left(RTrim(tmpStr2), Len(RTrim(tmpStr2)) - 1)
        Else
            rtnStr = RTrim(tmpStr2)

        End If

        getSubMailStrE2 = 0

    End Function

    ''' <summary>
    ''' Reads a file of label/column-name pairs on file number 1 twice, first to count pairs and
    ''' size subExcelField2, then to fill it. Size and Type come from getSubDBInfo2, so subDBField2
    ''' must already be filled by getSubFieldName2 or they stay 0. Returns 0, or the negated error
    ''' number.
    ''' </summary>
    Function getSubExcelFieldName2(ByRef tmpFileName As String) As Short

        Dim tmpStr1 As String
        Dim tmpStr2 As String
        Dim tmpCount As Short
        Dim tmpMaxCount As Short

        tmpStr1 = ""
        tmpStr2 = ""

        getSubExcelFieldName2 = -1
        Err.Clear()

        On Error GoTo catchError

        FileOpen(1, Trim(tmpFileName), OpenMode.Input)
        tmpMaxCount = 0

        ' Each pass reads two fields; a file with an odd number of fields raises an error here,
        ' which the handler turns into a negative result.
        Do While Not EOF(1)

            Input(1, tmpStr1)
            Input(1, tmpStr2)

            tmpMaxCount = tmpMaxCount + 1

        Loop

        subExcelField2Num = tmpMaxCount

        FileClose(1)

        ReDim subExcelField2(subExcelField2Num)

        ' Error trapping is off from here, so errors in the second pass reach the caller instead
        ' of the catchError handler.
        On Error GoTo 0

        FileOpen(1, Trim(tmpFileName), OpenMode.Input)

        For tmpCount = 1 To subExcelField2Num

            Input(1, tmpStr1)
            Input(1, tmpStr2)

            ' Whitespace-only names become empty; others are kept untrimmed, which matters because
            ' the label tests use the raw label in some places and the trimmed one in others.
            If Trim(tmpStr1) = "" Then
                subExcelField2(tmpCount).ExcelName = ""
            Else

                subExcelField2(tmpCount).ExcelName = tmpStr1

            End If

            If Trim(tmpStr2) = "" Then
                subExcelField2(tmpCount).DBName = ""
            Else
                subExcelField2(tmpCount).DBName = tmpStr2
            End If

            Call getSubDBInfo2(Trim(subExcelField2(tmpCount).DBName), subExcelField2(tmpCount).Size, subExcelField2(tmpCount).Type)

        Next tmpCount

        FileClose(1)

        getSubExcelFieldName2 = 0

' The success path also falls through to this label; Err.Number is then 0, so the 0 result stands.
catchError:
        If Err.Number > 0 Then
            getSubExcelFieldName2 = -Err.Number
            FileClose(1)
        End If

        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Looks up FieldName among subDBField2 by trimmed name and returns its size and type; the loop
    ''' does not stop, so with duplicate names the last one wins. With no match it returns -1 with
    ''' both outputs 0.
    ''' </summary>
    Public Function getSubDBInfo2(ByRef FieldName As String, ByRef tmpSize As Integer, ByRef tmpType As Integer) As Short
        Dim Field As Short

        getSubDBInfo2 = -1
        tmpSize = 0
        tmpType = 0

        For Field = 1 To subfield2Num

            If Trim(subDBField2(Field).name) = Trim(FieldName) Then

                tmpSize = subDBField2(Field).Size
                tmpType = subDBField2(Field).Type
                getSubDBInfo2 = 0

            End If
        Next

    End Function


    ''' <summary>
    ''' Copies name, size and type from each schema2 row, storing them from index 1 upward.
    ''' tmpTableName is checked only for being empty.
    ''' </summary>
    Public Function getSubFieldName2(ByRef tmpTableName As String) As Short

        Dim type As Integer
        Dim idx As Integer

        If Len(tmpTableName) = 0 Then
            getSubFieldName2 = -1
            Exit Function
        End If



        Try

            ' Both arrays have Rows.Count + 1 elements so index i lines up with the i-th schema
            ' row; setSubTextData2 and addSubNewData2 index subfieldData2 by that same i.
            ReDim subDBField2(schema2.Rows.Count)
            ReDim subfieldData2(schema2.Rows.Count)
            'subfieldNumにテーブル項目数格納
            subfield2Num = schema2.Rows.Count

            idx = 1
            For Each row As System.Data.DataRow In schema2.Rows

                'subDBField[n].name項目名
                subDBField2(idx).name = row("ColumnName")

                'subDBField[n].Sizeのサイズ
                subDBField2(idx).Size = row("ColumnSize")

                'subDBField[n].Type 項目タイプ
                subDBField2(idx).Type = row("ProviderType")

                idx = idx + 1

            Next row

            getSubFieldName2 = 0

        Catch ex As Exception

            ' Any failure, such as a missing schema column, returns -1, and the arrays may then be
            ' only partly filled.
            getSubFieldName2 = -1

        End Try


    End Function

    ''' <summary>
    ''' Builds an INSERT for SubTable2Name: for each schema2 column the matching subfieldData2 value
    ''' is converted by ProviderType into a new tbl2 row, and each non-DBNull result adds a name, a
    ''' "?" and a parameter together. Returns 0 when the insert step completes, -107 with no values,
    ''' -109 when the database call fails and -1 on other errors.
    ''' </summary>
    Public Function addSubNewData2() As Short
        Dim columnname As String
        Dim type As Short
        Dim i As Integer
        Dim fld As String
        Dim flds As String
        Dim vals As String
        Dim paramVals As List(Of Object)
        Dim sql As String
        Dim column As String

        Try

            fld = ""
            flds = ""
            vals = ""
            paramVals = New List(Of Object)

            For Each row As System.Data.DataRow In schema2.Rows
                columnname = row("ColumnName")
                type = row("ProviderType")

                ' From here row is a fresh tbl2 row rather than the schema row; one tbl2 row is
                ' made and added per schema column, holding only that column's value, which is
                ' read back after the inner loop.
                row = tbl2.NewRow()

                ' Every subDBField2 entry is checked, not just the first match; subDBField2 and
                ' subfieldData2 share indexes set in getSubFieldName2.
                For i = 1 To subfield2Num

                    'subDBField[i].nameの項目名と列名比較

                    If subDBField2(i).name = columnname And subfieldData2(i).Length > 0 Then

                        ' Each code jumps to a conversion block below, stores the value inline, or
                        ' exits the Select leaving the column DBNull. Conversion errors are caught
                        ' and ignored throughout, so a value that fails to convert drops out of
                        ' the INSERT instead of failing it.
                        Select Case type

                            Case Is = 1
                                GoTo bool
                                Exit Select
                            Case Is = 2
                                GoTo ui2
                                Exit Select
                            Case Is = 3
                                GoTo idnt
                                Exit Select
                            Case Is = 4
                                GoTo dec
                                Exit Select
                            Case Is = 5
                                GoTo currency
                                Exit Select
                            Case Is = 6
                                GoTo int
                                Exit Select
                            Case Is = 7
                                GoTo [single]
                                Exit Select
                            Case Is = 8
                                GoTo pad
                                Exit Select
                            Case Is = 9
                                Exit Select
                            Case Is = 10
                                GoTo guid
                                Exit Select
                            Case Is = 11
                                GoTo smallint
                                Exit Select
                            Case Is = 12
                                GoTo memo
                                Exit Select
                            Case Is = 13
                                GoTo OLEobj
                                Exit Select
                            Case Is = 14
                                GoTo [double]
                            Case Is = 15
                                Exit Select
                            Case Is = 16
                                Exit Select
                            Case Is = 17
                                GoTo ui1
                                Exit Select
                            Case Is = 18
                                Exit Select
                            Case Is = 19
                                Exit Select
                            Case Is = 20
                                GoTo numeric
                                Exit Select
                            Case Is = 21
                                Exit Select
                            Case Is = 22
                                Exit Select
                            Case Is = 23
                                GoTo var
                                Exit Select
                            Case Is = 24
                                GoTo ptr
                                Exit Select
                            Case Is = 72
                                GoTo bstr
                                Exit Select
                            Case Is = &H80
                                Exit Select
                            Case Is = &H84
                                Exit Select
                            Case Is = &H85
                                Exit Select
                            Case Is = &H86
                                Exit Select
                            Case Is = &HCC
                                Exit Select
                            Case Is = &HCD
                                Exit Select
                            Case Is = 200
                                Try
                                    ' An LF at index 0 drops one character and an LF at index 1,
                                    ' as after a CR, drops two; an LF anywhere else leaves the
                                    ' text whole.
                                    If subfieldData2(i).IndexOf(Chr(10)) = 0 Then
                                        row(columnname) = subfieldData2(i).Substring(1).ToString
                                    ElseIf subfieldData2(i).IndexOf(Chr(10)) = 1 Then
                                        row(columnname) = subfieldData2(i).Substring(2).ToString
                                    Else

                                        row(columnname) = subfieldData2(i).ToString

                                    End If

                                Catch ex As Exception

                                End Try

                            Case Is = 202
                                Try
                                    If subfieldData2(i).IndexOf(Chr(10)) = 0 Then
                                        row(columnname) = subfieldData2(i).Substring(1).ToString
                                    ElseIf subfieldData2(i).IndexOf(Chr(10)) = 1 Then
                                        row(columnname) = subfieldData2(i).Substring(2).ToString
                                    Else

                                        row(columnname) = subfieldData2(i).ToString

                                    End If

                                Catch ex As Exception

                                End Try
                            Case Is = 201
                                Try
                                    If subfieldData2(i).IndexOf(Chr(10)) = 0 Then
                                        row(columnname) = subfieldData2(i).Substring(1).ToString
                                    ElseIf subfieldData2(i).IndexOf(Chr(10)) = 1 Then
                                        row(columnname) = subfieldData2(i).Substring(2).ToString
                                    Else

                                        row(columnname) = subfieldData2(i).ToString

                                    End If

                                Catch ex As Exception

                                End Try
                            Case Is = 203
                                Try
                                    If subfieldData2(i).IndexOf(Chr(10)) = 0 Then
                                        row(columnname) = subfieldData2(i).Substring(1).ToString
                                    ElseIf subfieldData2(i).IndexOf(Chr(10)) = 1 Then
                                        row(columnname) = subfieldData2(i).Substring(2).ToString
                                    Else

                                        row(columnname) = subfieldData2(i).ToString

                                    End If

                                Catch ex As Exception

                                End Try

                            ' Codes 129, 130 and 230 store the text as is; 135 goes through CDate
                            ' and 131 through CDec.
                            Case Is = 129
                                Try
                                    row(columnname) = subfieldData2(i)
                                Catch ex As Exception

                                End Try

                            Case Is = 135
                                Try
                                    row(columnname) = CDate(subfieldData2(i))
                                Catch ex As Exception

                                End Try
                            Case Is = 131

                                Try
                                    row(columnname) = CDec(subfieldData2(i))
                                Catch ex As Exception

                                End Try

                            Case Is = 130

                                Try
                                    row(columnname) = subfieldData2(i)
                                Catch ex As Exception

                                End Try

                            Case Is = 230
                                Try
                                    row(columnname) = subfieldData2(i).ToString
                                Catch ex As Exception

                                End Try

                            Case Else

                        End Select

                        ' The labelled blocks below are entered only through GoTo, and each ends
                        ' with its own Continue For back to the next i.
                        Continue For

numeric:
                        Try
                            row(columnname) = CLng(subfieldData2(i))
                        Catch ex As Exception

                        End Try

                        Continue For
smallint:
                        ' With dbFileTypeFlag 40 the text is stored with the same LF stripping as
                        ' above; otherwise "yes" and "no" in any case become True and False before
                        ' CBool.
                        If dbFileTypeFlag = 40 Then
                            Try
                                If subfieldData2(i).IndexOf(Chr(10)) = 0 Then
                                    row(columnname) = subfieldData2(i).Substring(1).ToString
                                ElseIf subfieldData2(i).IndexOf(Chr(10)) = 1 Then
                                    row(columnname) = subfieldData2(i).Substring(2).ToString
                                Else

                                    row(columnname) = subfieldData2(i).ToString

                                End If

                            Catch ex As Exception

                            End Try

                        Else


                            Try

                                Select Case subfieldData2(i).ToLower
                                    Case Is = "yes"

                                        subfieldData2(i) = True


                                    Case Is = "no"

                                        subfieldData2(i) = False

                                End Select

                                row(columnname) = CBool(subfieldData2(i))

                            Catch ex As Exception

                            End Try

                        End If

                        Continue For

int:

                        ' With dbFileTypeFlag 40 the text becomes Decimal; otherwise getCurrency
                        ' converts it.
                        If dbFileTypeFlag = 40 Then

                            Try
                                row(columnname) = CDec(subfieldData2(i))
                            Catch ex As Exception

                            End Try

                        Else

                            Try
                                '■修改20080612
                                row(columnname) = getCurrency(subfieldData2(i))
                            Catch ex As Exception

                            End Try

                        End If

                        Continue For


[single]:
                        Try
                            row(columnname) = CDate(subfieldData2(i))
                        Catch ex As Exception

                        End Try

                        Continue For

[double]:
                        ' The conversion depends on dbFileTypeFlag: Double for 40, Decimal
                        ' otherwise.
                        If dbFileTypeFlag = 40 Then
                            Try
                                row(columnname) = CDbl(subfieldData2(i))
                            Catch ex As Exception

                            End Try
                        Else

                            Try
                                row(columnname) = CDec(subfieldData2(i))
                            Catch ex As Exception

                            End Try
                        End If
                        Continue For

currency:

                        ' Date for dbFileTypeFlag 40, Double otherwise.
                        If dbFileTypeFlag = 40 Then
                            Try
                                row(columnname) = CDate(subfieldData2(i))
                            Catch ex As Exception

                            End Try

                        Else

                            Try
                                row(columnname) = CDbl(subfieldData2(i))
                            Catch ex As Exception

                            End Try

                        End If
                        Continue For

bstr:

                        Try
                            row(columnname) = subfieldData2(i).ToString
                        Catch ex As Exception

                        End Try

                        Continue For

idnt:
                        Try
                            row(columnname) = CInt(subfieldData2(i))
                        Catch ex As Exception

                        End Try

                        Continue For
dec:
                        Try
                            row(columnname) = CSng(subfieldData2(i))
                        Catch ex As Exception

                        End Try

                        Continue For
ui2:

                        Try
                            row(columnname) = CShort(subfieldData2(i))
                        Catch ex As Exception

                        End Try

                        Continue For
ui1:

                        Try
                            row(columnname) = CByte(subfieldData2(i))
                        Catch ex As Exception

                        End Try

                        Continue For
memo:

                        ' Both branches apply the same LF stripping as the text codes above.
                        If dbFileTypeFlag = 40 Then

                            Try

                                If subfieldData2(i).IndexOf(Chr(10)) = 0 Then
                                    row(columnname) = subfieldData2(i).Substring(1).ToString
                                ElseIf subfieldData2(i).IndexOf(Chr(10)) = 1 Then
                                    row(columnname) = subfieldData2(i).Substring(2).ToString
                                Else

                                    row(columnname) = subfieldData2(i).ToString

                                End If

                            Catch ex As Exception

                            End Try

                        Else

                            Try

                                If subfieldData2(i).IndexOf(Chr(10)) = 0 Then
                                    row(columnname) = subfieldData2(i).Substring(1).ToString
                                ElseIf subfieldData2(i).IndexOf(Chr(10)) = 1 Then
                                    row(columnname) = subfieldData2(i).Substring(2).ToString
                                Else

                                    row(columnname) = subfieldData2(i).ToString

                                End If

                            Catch ex As Exception

                            End Try

                        End If

                        Continue For
OLEobj:
                        Try
                            If subfieldData2(i).IndexOf(Chr(10)) = 0 Then
                                row(columnname) = subfieldData2(i).Substring(1).ToString
                            ElseIf subfieldData2(i).IndexOf(Chr(10)) = 1 Then
                                row(columnname) = subfieldData2(i).Substring(2).ToString
                            Else

                                row(columnname) = subfieldData2(i).ToString

                            End If

                        Catch ex As Exception

                        End Try

                        Continue For

bool:

                        Try
                            row(columnname) = CLng(subfieldData2(i))
                        Catch ex As Exception

                        End Try
                        Continue For

pad:

                        Try
                            row(columnname) = CDbl(subfieldData2(i))
                        Catch ex As Exception

                        End Try

                        Continue For

guid:
                        Try
                            row(columnname) = CInt(subfieldData2(i))
                        Catch ex As Exception

                        End Try

                        Continue For

var:
                        Try
                            row(columnname) = CDate(subfieldData2(i))
                        Catch ex As Exception

                        End Try
                        Continue For

ptr:

                        Try
                            row(columnname) = CDate(subfieldData2(i))
                        Catch ex As Exception

                        End Try
                        Continue For

                    End If
                Next

                ' The row is added to tbl2 even when the column is DBNull or the insert later
                ' fails.
                tbl2.Rows.Add(row)

                ' Name, placeholder and value are appended in one step, keeping positional
                ' parameters matched to columns. Example: with dbFileTypeFlag 10, column A set and
                ' column B DBNull, both of Case Else codes, give flds "[A]", vals "?" and one
                ' parameter.
                If IsDBNull(row(columnname)) = False Then

                    Select Case type

                        ' Names go without brackets for dbFileTypeFlag 30, also for 40 under code
                        ' 12 and Case Else, and always for codes 5 and 13; otherwise they are
                        ' wrapped in [ ].
                        Case Is = 200, 201, 202, 203
                            If dbFileTypeFlag = 30 Then
                                If flds = "" Then
                                    flds = columnname
                                    vals = "?"
                                Else
                                    flds = flds & "," & columnname
                                    vals = vals & ",?"
                                End If

                            Else

                                If flds = "" Then
                                    flds = "[" & columnname & "]"
                                    vals = "?"
                                Else
                                    flds = flds & ",[" & columnname & "]"
                                    vals = vals & ",?"
                                End If

                            End If

                        Case Is = 7, 135
                            If dbFileTypeFlag = 30 Then
                                If flds = "" Then
                                    flds = columnname
                                    vals = "?"
                                Else
                                    flds = flds & "," & columnname
                                    vals = vals & ",?"
                                End If

                            Else

                                If flds = "" Then
                                    flds = "[" & columnname & "]"
                                    vals = "?"
                                Else
                                    flds = flds & ",[" & columnname & "]"
                                    vals = vals & ",?"
                                End If

                            End If

                        Case Is = 12

                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 30 Then
                                If flds = "" Then
                                    flds = columnname
                                    vals = "?"
                                Else
                                    flds = flds & "," & columnname
                                    vals = vals & ",?"
                                End If

                            Else

                                If flds = "" Then
                                    flds = "[" & columnname & "]"
                                    vals = "?"
                                Else
                                    flds = flds & ",[" & columnname & "]"
                                    vals = vals & ",?"
                                End If

                            End If
                        Case Is = 5, 13
                            If flds = "" Then
                                flds = columnname
                                vals = "?"
                            Else
                                flds = flds & "," & columnname
                                vals = vals & ",?"
                            End If

                        Case Else

                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 30 Then
                                If flds = "" Then
                                    flds = columnname
                                    vals = "?"
                                Else
                                    flds = flds & "," & columnname
                                    vals = vals & ",?"
                                End If

                            Else

                                If flds = "" Then
                                    flds = "[" & columnname & "]"
                                    vals = "?"
                                Else
                                    flds = flds & ",[" & columnname & "]"
                                    vals = vals & ",?"
                                End If

                            End If


                    End Select

                    paramVals.Add(row(columnname))

                End If

            Next

            ' With no column to insert the result is -107.
            If flds.Length > 0 And vals.Length > 0 Then

                Try
                    Dim myCN1 As OleDb.OleDbConnection
                    Dim myCmd1 As OleDb.OleDbCommand
                    Dim myCn2 As System.Data.Odbc.OdbcConnection
                    Dim myCmd2 As System.Data.Odbc.OdbcCommand
                    Dim myDR1 As OleDb.OleDbDataReader
                    Dim myDR2 As Odbc.OdbcDataReader


                    Select Case dbFileTypeFlag
                        ' The link column subTable1LinkName is appended in brackets with its own
                        ' placeholder, and subLinkVal is added as the last parameter to match it.
                        Case Is = 0, 1, 10, 11, 20, 21, 30
                            '項目追加
                            flds = flds & ",[" & Trim(subTable1LinkName) & "]"
                            vals = vals & ",?"
                            ' SQL文字列をフィールドと値に
                            sql = "INSERT INTO " & SubTable2Name & " (" & flds & ") VALUES (" & vals & ")"
                            ' データベースをオープン
                            myCN1 = New OleDb.OleDbConnection(setConnectionString())
                            ' Using disposes the connection at End Using even when ExecuteNonQuery
                            ' throws.
                            Using myCN1
                            myCN1.Open()


                            ' コマンドオブジェクトを生成
                            myCmd1 = New OleDb.OleDbCommand(sql, myCN1)
                            For Each paramVal As Object In paramVals
                                ' OleDb binds "?" placeholders by position, so paramVals must stay
                                ' in flds order.
                                myCmd1.Parameters.AddWithValue("?", paramVal)
                            Next
                            myCmd1.Parameters.AddWithValue("?", subLinkVal)
                            ' クエリーを実行
                            myCmd1.ExecuteNonQuery()
                            ' 閉じる
                            myCN1.Close()
                            End Using
                        ' Same as the OleDb path but over ODBC and with the link column
                        ' unbracketed; any other dbFileTypeFlag runs no insert and still returns
                        ' 0.
                        Case Is = 40, 50
                            '項目追加
                            flds = flds & "," & Trim(subTable1LinkName)
                            vals = vals & ",?"
                            ' SQL文字列をフィールドと値に
                            sql = "INSERT INTO " & SubTable2Name & " (" & flds & ") VALUES (" & vals & ")"
                            ' データベースをオープン
                            myCn2 = New System.Data.Odbc.OdbcConnection(setConnectionString())
                            Using myCn2
                            myCn2.Open()
                            ' コマンドオブジェクトを生成
                            myCmd2 = New System.Data.Odbc.OdbcCommand(sql, myCn2)
                            For Each paramVal As Object In paramVals
                                myCmd2.Parameters.AddWithValue("?", paramVal)
                            Next
                            myCmd2.Parameters.AddWithValue("?", subLinkVal)
                            ' クエリーを実行
                            myCmd2.ExecuteNonQuery()
                            ' 閉じる
                            myCn2.Close()
                            End Using
                    End Select
                Catch ex As Exception

                    ' A failed connection or insert returns -109; the tbl2 rows added above
                    ' remain.
                    addSubNewData2 = -109
                    Exit Function

                End Try

                addSubNewData2 = 0

            Else
                addSubNewData2 = -107

            End If

        Catch ex As Exception
            ' Errors outside the database call, such as reading a schema2 column, return -1.
            addSubNewData2 = -1


        End Try
    End Function

End Module
