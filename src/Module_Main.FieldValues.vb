' Turns a mail's header and body text into database field values. getFromAddress pulls the From
' header out of the shared header text and decodes it, while AddressPickOut, ConvertHeaderDate and
' getCurrency tidy an address, a header date and an amount. getFieldName sizes DBField and
' fieldData from the loaded schema, and LinkNumMax asks the database for the largest value in the
' link column. setTextData clears the per-record state and has analysisMailStr split the mail into
' mailText lines, each tagged with a field number in mailNo; it then passes each line to the
' routine chosen by TableMode. getMailStr reads those same shared arrays, so analysisMailStr must
' run first, and finds the value for one field name by joining the lines that share its field
' number.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.IO


Partial Module Module_Main


    '########################################################
    '##mailヘッダーエリアからFromを抜き出す
    '########################################################
    Public Function getFromAddress() As String
        ' The search runs on the lowercased copy tmpHeaderLow, but the text is cut from tmpHeader,
        ' so both must hold the same header at the same length. Up to five physical lines of the
        ' From header are decoded and joined: the first line plus four folded continuations. An
        ' empty string is returned when the header is missing or any step throws.
        Try
            Dim intWk As Integer
            ' The search includes the CRLF in front of the name, so it only matches at the start
            ' of a line; a From header on the very first line of tmpHeader, with no CRLF before
            ' it, is not found.
            intWk = tmpHeaderLow.IndexOf(vbCrLf & "from:")
            Dim FROMLENGTH As Short = 7
            'Fromヘッダー名の長さ

            If intWk = -1 Then
                'FROMが見つからない
                getFromAddress = ""
                Exit Function
            End If
            ' FROMLENGTH counts the two CRLF characters plus the five of "from:", so intWk now
            ' points just past the colon.
            intWk = intWk + FROMLENGTH


            Dim i As Integer
            Dim PosCR(5) As Integer
            Dim result As Integer
            Dim strFromArray(5) As String
            Dim strFromArrayHigh(5) As String
            Dim strBase64 As String = ""
            Dim intStart As Integer

            ' PosCR(i) holds the CRLF position that ends header line i. When no CRLF is left, the
            ' header length is used so the last line can still be cut.
            PosCR(0) = tmpHeader.IndexOf(vbCrLf, intWk)
            If PosCR(0) = -1 Then
                PosCR(0) = tmpHeader.Length
            End If
            If PosCR(0) >= 0 Then
                strFromArray(0) = tmpHeader.Substring(intWk, PosCR(0) - intWk).Trim
            Else
                strFromArray(0) = tmpHeader.Substring(intWk).Trim
            End If
            ' An empty value on the From line means the content was folded onto the next line. The
            ' cut then starts at the first "=?" after it and runs to that next line's CRLF.
            If PosCR(0) = intWk Then
                PosCR(0) = tmpHeader.IndexOf(vbCrLf, intWk + 2)
                intStart = tmpHeader.IndexOf("=?", intWk + 2)
                strFromArray(0) = tmpHeader.Substring(intStart, PosCR(0) - intStart).Trim
            Else
                intStart = intWk
                strFromArray(0) = tmpHeader.Substring(intWk, PosCR(0) - intWk).Trim
            End If
            ' cp is the charset name between "=?" and the next "?", for example utf-8 from
            ' "=?utf-8?B?...?=". With no "=?", IndexOf gives -1, so intCp becomes 1 and cp becomes
            ' "unknown".
            Dim intCp As Integer = strFromArray(0).IndexOf("=?") + 2
            Dim cp As String
            If intCp >= 2 Then
                cp = strFromArray(0).Substring(intCp, strFromArray(0).IndexOf("?", intCp) - intCp)
            Else
                cp = "unknown"
            End If
            ' A UTF-8 Q-encoded word whose text starts with "=" is taken again, up to the first
            ' "?=" followed by CRLF, with inner CRLFs removed, so a word broken across lines is
            ' decoded as one.
            If strFromArray(0).ToLower.StartsWith("=?utf-8?q?=") = True AndAlso strFromArray(0).EndsWith("?=" & vbCrLf) = False Then
                PosCR(0) = tmpHeader.IndexOf("?=" & vbCrLf, intWk) + 2
                strFromArray(0) = tmpHeader.Substring(intStart, PosCR(0) - intStart).Trim
                strFromArray(0) = strFromArray(0).Replace(vbCrLf, "")
            End If

            Dim DLen As Short
            ' For cp "utf-8", the prefix "=?utf-8?B?" is 5 + 5 = 10 characters, so the payload
            ' starts at result + 10.
            DLen = cp.Length + 5 '=? + ? + ? + ? + =
            Dim cpHigh As String = cp.ToUpper

            ' The upper-cased copy is used only to find markers; text is cut from the mixed-case
            ' copy. The B and plain branches append to strBase64, which is never cleared between
            ' passes, so a continuation line adds to the text that earlier lines produced.
            For i = 0 To 4
                strFromArrayHigh(i) = strFromArray(i).ToUpper
                result = strFromArrayHigh(i).IndexOf("=?" + cpHigh + "?B?")
                Dim resultQ As Integer = strFromArrayHigh(i).IndexOf("=?" + cpHigh + "?Q?")

                If result >= 0 Then
                    'base64デコード
                    Dim ii As Integer = 0

                    ' This alternates between plain text and encoded words. Text from ii up to the
                    ' next "=?cp?B?" is added trimmed; the payload between the prefix and "?=" is
                    ' Base64-decoded, converted with cp and added; then ii moves past that "?=".
                    ' When no further word is found, the tail from ii is added and the loop ends.
                    ' A word without a closing "?=" also ends the loop, and the tail is not added.
                    Do
                        If result >= 0 Then
                            strBase64 = strBase64 & strFromArray(i).Substring(ii, result - ii).Trim
                        Else
                            strBase64 = strBase64 & strFromArray(i).Substring(ii).Trim
                        End If
                        If result >= 0 Then
                            If strFromArray(i).IndexOf("?=", result) = -1 Then
                                result = -1
                                Exit Do
                            End If
                            strBase64 = strBase64 & ToSjis_ConvB(Base64Decode(strFromArray(i).Substring(result + DLen, strFromArray(i).IndexOf("?=", result) - (result + DLen))), cp)
                        End If
                        If result = -1 Then Exit Do
                        ii = strFromArrayHigh(i).IndexOf("?=", result) + 2
                        result = strFromArrayHigh(i).IndexOf("=?" + cpHigh + "?B?", ii)
                    Loop
                    strFromArray(i) = strBase64.Replace(vbCrLf, "")
                ElseIf resultQ >= 0 Then
                    'QUOTED=PRINTABLEで直る
                    strBase64 = DecodeQP(strFromArray(i).Substring(resultQ + DLen, strFromArray(i).IndexOf("?=", resultQ + DLen) - (resultQ + DLen)))
                    ' strBase64 has just been replaced, not appended to, by the decoded payload of
                    ' the first Q-encoded word on the line only.
                    strFromArray(i) = strBase64.Replace(vbCrLf, "")
                Else
                    ' A line containing the ESC $B sequence is converted whole as ISO-2022-JP; any
                    ' other line is added unchanged.
                    If Not strFromArray(i).IndexOf(ChrW(27) & "$B") = -1 Then
                        strBase64 = strBase64 & ToSjis_Conv(strFromArray(i), "iso-2022-jp")
                    Else
                        strBase64 = strBase64 & strFromArray(i)
                    End If
                    strFromArray(i) = strBase64.Replace(vbCrLf, "")
                End If

                ' strHeaderFrom is overwritten on each pass, so after the loop it holds the result
                ' of the last pass.
                strHeaderFrom = strFromArray(i)
                '1.スペースを含む改行コードのためのもの
                If tmpHeader.Substring(PosCR(i) + 2, 1) = " " Then
                    ' A next line that starts with a space or tab is a folded continuation. Its
                    ' text, from after this CRLF through the following CRLF, is trimmed into the
                    ' next slot, and PosCR(i + 1) records where it ends for the next pass. In the
                    ' tab case, tab characters are stripped as well.
                    PosCR(i + 1) = tmpHeader.IndexOf(vbCrLf, PosCR(i) + 3)
                    strFromArray(i + 1) = tmpHeader.Substring(PosCR(i) + 2, PosCR(i + 1) - PosCR(i)).Trim
                ElseIf tmpHeader.Substring(PosCR(i) + 2, 1) = vbTab Then
                    PosCR(i + 1) = tmpHeader.IndexOf(vbCrLf, PosCR(i) + 3)
                    strFromArray(i + 1) = tmpHeader.Substring(PosCR(i) + 2, PosCR(i + 1) - PosCR(i)).Trim
                    strFromArray(i + 1) = strFromArray(i + 1).Replace(vbTab, "")
                Else
                    ' A line that starts with neither character begins another header, so no more
                    ' From text is read.
                    Exit For
                End If
            Next
            'ヘッダーFromのループ終了

            getFromAddress = strHeaderFrom.Trim
        Catch ex As Exception
            ' Any exception, including a cut that runs past the end of the header, gives an empty
            ' address.
            getFromAddress = ""
        End Try
    End Function

#Region "メールからテーブルにセットするテキスト取り込み"
    '########################################################
    '##　textから不要な[<>]を削除
    '########################################################
    Public Function AddressPickOut(ByRef strTarget As String) As String
        ' Keeps only the text between the first "<" and the first ">", so "Name" <id> becomes id,
        ' then removes every double quote one at a time. Because strTarget is ByRef, the caller's
        ' variable is changed too.
        If InStr(strTarget, "<") > 0 Then
            strTarget = Mid(strTarget, InStr(strTarget, "<") + 1, InStr(strTarget, ">") - InStr(strTarget, "<") - 1)
        End If
        Dim p As Short = 0
        Do While InStr(strTarget, """") > 0
            p = CShort(InStr(strTarget, """"))
            If p = 1 Then
                strTarget = Mid(strTarget, 2)
            Else
                strTarget = Mid(strTarget, 1, p - 1) & Mid(strTarget, p + 1)
            End If
        Loop
        AddressPickOut = strTarget
    End Function

#End Region


    '########################################################
    '##　ヘッダーの日付を置き換えする
    '########################################################
    Public Function ConvertHeaderDate(ByRef strdate As String) As Date
        ' Expects space-separated tokens in the order weekday, day, month, year, time, zone.
        ' Because strdate is ByRef, the trimming and the collapsing of double spaces also change
        ' the caller's variable.
        Try
            Dim tmp1 As Double
            Dim DDas() As String
            strdate = Replace(Trim(strdate), "  ", " ")
            ' A comma within the first five characters means a weekday token is present. Otherwise
            ' a dummy "AAA," token is put in front, so day, month, year, time and zone stay at
            ' indexes 1 to 5.
            If InStr(Left(strdate, 5), ",") Then
                'カンマあり？
                DDas = Split(strdate, " ")
            Else
                'カンマなしを補正する
                DDas = Split("AAA, " & strdate, " ")
            End If

            Dim DayTime As Date
            ' The tokens are joined as "day-month-year time" and handed to Date.Parse, which
            ' follows the current culture's parsing rules.
            DayTime = Date.Parse(DDas(1) & "-" & DDas(2) & "-" & DDas(3) & " " & DDas(4)) 'この時点で標準時で統一されている
            'ファイルごとの時差を求める
            'hhmm+hhmm (-hhmm) (hhmm)
            If InStrRev(DDas(5), vbLf) Then
                ' This converts to UTC+9: for "+0200", 9 - 2 = 7 hours are added. The minutes
                ' count as sixtieths of an hour, so "+0530" gives 9 - 5.5 = 3.5.
                tmp1 = CShort(Left(DDas(5), InStrRev(DDas(5), vbLf)))
            Else
                ' The zone token is read as a signed hhmm number, so "+0900" becomes 900 and
                ' "-0500" becomes -500.
                tmp1 = CShort(DDas(5))
            End If
            ' For "-0500": Fix(-5) = -5 and -500 Mod 100 = 0, so tmp1 = 9 - (-5) = 14 hours are
            ' added. For "+0900" the result is 0, and the time is left unchanged.
            tmp1 = 9 - (Fix(tmp1 / 100) + (tmp1 Mod 100) / 60)

            ' OADate values count days, so dividing the hours by 24 adds the offset as a fraction
            ' of a day.
            ConvertHeaderDate = Date.FromOADate(DayTime.ToOADate + (tmp1 / 24))
        Catch ex As Exception
            ' A missing zone token, a date that cannot be parsed, or any other exception yields
            ' OADate 0, the OLE Automation base date.
            ConvertHeaderDate = Date.FromOADate(0)
        End Try
    End Function

    '########################################################
    '##　通貨フィールドの値を取得する
    '########################################################
    Public Function getCurrency(ByRef tmpStr As String) As String
        ' Stays empty when tmpStr contains no digit, because x then remains 0.
        getCurrency = ""
        Dim i, x, y As Short
        Dim tmpMax As Short = tmpStr.Length
        ' The result runs from the first digit to the last. For example, "¥1,234円" gives "1,234"
        ' and then " 1234", because Str puts a leading space before non-negative numbers. A minus
        ' sign just before the first digit is kept.
        For i = 1 To tmpMax
            If IsNumeric(Mid(tmpStr, i, 1)) = True Then
                x = i
                If i > 1 AndAlso Mid(tmpStr, i - 1, 1) = "-" Then x = i - 1
                Exit For
            End If
        Next
        If Not x = 0 Then
            ' Scanning back from the end for the last digit leaves out trailing text such as a
            ' currency word. Everything between the first and the last digit, commas included, is
            ' passed to CDec.
            For i = tmpMax To 1 Step -1
                If IsNumeric(Mid(tmpStr, i, 1)) Then
                    y = i
                    Exit For
                End If
            Next
            If Not x = 0 Then
                ' CDec throws if the cut span is not a number, as with "1 to 2", and nothing in
                ' this function catches it.
                getCurrency = Str(CDec(Mid(tmpStr, x, y - x + 1)))
            End If
        End If
    End Function

    '********************************************
    '*
    '********************************************
    Public Sub getFieldName(ByRef tmpTableName As String)
        ' Copies the name, size and provider type of each schema row into DBField, starting at
        ' index 1, so field numbers are 1-based and index 0 is never filled. fieldNum is the count
        ' that setTextData's loops use. schema must be loaded before this is called. Any exception
        ' is ignored, which leaves the arrays filled only up to the failing row.
        Dim Fc As Integer
        Dim drow As DataRow
        Try
            ' ReDim discards earlier contents and makes Count + 1 slots, indexes 0 through Count.
            ReDim DBField(schema.Rows.Count)
            ReDim fieldData(schema.Rows.Count)
            fieldNum = schema.Rows.Count
            Fc = 1

            For Each drow In schema.Rows
                DBField(Fc).name = CType(drow.Item("ColumnName"), String)
                DBField(Fc).Size = CType(drow.Item("ColumnSize"), Integer)
                DBField(Fc).Type = CType(drow.Item("ProviderType"), Integer)
                Fc = Fc + 1
            Next
        Catch ex As Exception

        End Try

    End Sub

    '********************************************
    '* リンクファイルのリンクフィールドの最大値
    '********************************************
    Public Function LinkNumMax(ByRef tmpServerName As String, ByRef tmpFileName As String, ByRef tmpTableName As String) As Short
        ' Returns -1 for a missing output file or a database error. Returns 0 when there is no
        ' table name, no link column or no usable maximum. Otherwise returns the largest value in
        ' the column.
        If String.IsNullOrEmpty(tmpTableName) = True Then
            LinkNumMax = 0
            Exit Function
        End If

        ' For type flags 0, 1, 10 and 11, tmpFileName must exist on disk; if it does not, an error
        ' box is shown and -1 is returned.
        Select Case dbFileTypeFlag
            Case 1, 0, 10, 11
                If File.Exists(tmpFileName) = False Then
                    MessageBox.Show("出力先ファイル(" & tmpFileName & ")が存在しないため処理を中止します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return -1
                End If

        End Select
        Dim cn As System.Data.Common.DbConnection = Nothing
        Dim connectString As String = setConnectionString()

        ' ここでDB接続に必要なインスタンスを作成する
        ' （接続先の種類ごとに使うクラスが異なる）
        Dim cmd As System.Data.Common.DbCommand
        ' Flags 40 and 50 use ODBC and every other flag uses OLE DB. From here on, both are
        ' handled only through the common DbConnection and DbCommand types.
        If dbFileTypeFlag = "40" Or dbFileTypeFlag = "50" Then '40:mysql
            cn = New OdbcConnection(connectString)
            cmd = New OdbcCommand
        Else
            cn = New OleDbConnection(connectString)
            cmd = New OleDbCommand
        End If
        Dim dr As System.Data.Common.DbDataReader

        Try
            'インスタンス変数の設定・DB接続の確立
            cmd.Connection = cn
            cn.Open()


            Dim DBsql As String

            ' A blank subLinkName returns 0 before any query is run; the Finally block still
            ' closes the connection opened above.
            If subLinkName.Trim = "" Then
                LinkNumMax = 0
                Exit Function
            End If

            ' The column and table names go into the SQL text exactly as given, so they must be
            ' valid identifiers for the target database.
            DBsql = "SELECT MAX(" + Trim(subLinkName) + ") FROM " + tmpTableName
            cmd.CommandText = DBsql
            dr = cmd.ExecuteReader()

            ' A NULL maximum, as an empty table gives, or a value outside the Short range makes
            ' CShort throw. The empty Catch then falls through to close the reader and return 0.
            ' On success, Exit Function still runs the outer Finally block, which closes the
            ' connection.
            Try
                dr.Read()
                LinkNumMax = CShort(dr.GetValue(0))
                Exit Function
            Catch ex As Exception

            End Try

            dr.Close()
            cn.Close()
            LinkNumMax = 0
        Catch ex As Exception
            ' A failure while opening the connection or running the query gives -1.
            LinkNumMax = -1
        Finally
            If Not IsNothing(cn) Then cn.Close()
        End Try

    End Function

    '------------------------------------------------
    '　行単位での処理
    '------------------------------------------------
    Public Sub setTextData(ByRef tmpData As String)
        ' Handles one mail: clears the per-record state, indexes the lines with analysisMailStr,
        ' then walks tmpData line by line. Each line is passed, together with the rest of the
        ' text, to the handler that TableMode selects. getFieldName must have run first so that
        ' fieldNum and fieldData match the table.
        Dim match As Integer
        Dim lineto As Integer
        Dim dat As String
        Dim lin As String

        Dim fromNo As Integer = 1
        Dim fromto As Integer

        ' Cut255 is reset here, so a truncation flag that getMailStr set for an earlier record
        ' does not carry over.
        Cut255 = 0

        ' about holds the header length. In row mode with TeigiOption, lines that start before
        ' this position go through setTextStr and later lines go through setTextStrE.
        Dim about As Integer = tmpHeader.Length

        For i = 1 To fieldNum
            fieldData(i) = ""
        Next
        fieldMemo = ""
        Dim tmpKey As String = vbCr
        '^メールをテキストに戻し主キーを検索しフィールドを抜き出す
        analysisMailStr(tmpData)

        ' analysisMailStr has appended a CR to tmpData, which is ByRef, so the last line also ends
        ' with the CR key.
        fromto = 1
        match = 1
        Do While fromto < tmpData.Length

            ' dat runs from fromto up to the position FinedString returns for the CR key. lin runs
            ' from fromto to just before tmpData's final character.
            lineto = pelvera.FinedString(fromto, tmpData, tmpKey)
            dat = Mid(tmpData, fromto, lineto - fromto)
            lin = Mid(tmpData, fromto, tmpData.Length - fromto)
            '単語取り出し(テキスト)

            If TableMode = 1 Then
                setTextStr(dat, lin) '通常型処理
            ElseIf TableMode = 2 Then
                If TeigiOption = True Then
                    If fromto < about Then
                        setTextStr(dat, lin)
                    Else
                        'TeigiOption = True の時に排他処理の場合、どのフィールドに入るのかが一番の問題
                        match = setTextStrE(fromNo, dat, lin, match) '行型の処理　戻りは一致したフィールド番号
                    End If
                Else
                    ' setTextStrE receives the field number it returned for the previous line,
                    ' starting from 1, and its result is kept for the next line.
                    match = setTextStrE(fromNo, dat, lin, match) '行型の処理　戻りは一致したフィールド番号
                End If
            ElseIf TableMode = 3 Then
                setTextStrH(dat, lin) '列型の処理
            ElseIf TableMode = 4 Then
            End If
            ' Adding 2 skips the CR and the character after it, which is the LF in CRLF text.
            fromto = lineto + 2
        Loop
    End Sub

    Public Sub analysisMailStr(ByRef mailStr As String)
        ' Two passes are made. The first counts CR characters to size mailText and mailNo, which
        ' are 1-based with index 0 unused; the second cuts the lines. The appended CR ensures the
        ' last line is terminated, so text with no CR still gives one line. Because mailStr is
        ' ByRef, the caller's text keeps the extra CR.
        mailStr = mailStr & vbCr
        Dim gt As Integer
        Dim w As Integer
        Dim tmpFromTo As Integer = 1
        mailTextNo = 0
        gt = InStr(tmpFromTo, mailStr, vbCr)
        Do While gt > 0
            mailTextNo = mailTextNo + 1
            tmpFromTo = gt + 1
            gt = InStr(tmpFromTo, mailStr, vbCr)
        Loop
        ReDim mailText(mailTextNo)
        ReDim mailNo(mailTextNo)

        tmpFromTo = 1
        mailTextNo = 0
        gt = InStr(tmpFromTo, mailStr, vbCr)
        Do While gt > 0
            mailTextNo = mailTextNo + 1
            w = gt - tmpFromTo
            mailText(mailTextNo) = Mid(mailStr, tmpFromTo, w)
            ' A line that begins with the LF of a CRLF pair drops that LF, so its key starts at
            ' the first real character.
            If Left(mailText(mailTextNo), 1) = vbLf Then
                mailText(mailTextNo) = Mid(mailText(mailTextNo), 2)
            End If
            tmpFromTo = gt + 1
            gt = InStr(tmpFromTo, mailStr, vbCr)
            ' Moving gt one past the CR makes every line after the first keep its trailing CR,
            ' while the first line never has one. getMailStr drops that CR, if any, when it
            ' cuts values.
            If gt > 0 Then
                gt = gt + 1
            End If
        Loop

        Dim from_ As Short
        from_ = 1

        ' Each line gets a field number from the search routine for the current table mode; 0
        ' counts as no match below. In row mode, from_ passes the last positive result into the
        ' next call. In TableMode 4 every entry stays 0.
        For w = 1 To mailTextNo
            If TableMode = 1 Then
                mailNo(w) = serchFieldName(mailText(w))
            ElseIf TableMode = 2 Then '行型テーブルの時は主キーのサーチ後_Rを除去したものを取得する
                mailNo(w) = serchFieldNameE(mailText(w), from_)
                If mailNo(w) > 0 Then
                    from_ = mailNo(w)
                End If
            ElseIf TableMode = 3 Then
                mailNo(w) = serchFieldName(mailText(w))
            ElseIf TableMode = 4 Then
            End If
        Next
        ' A line with no field number inherits the one above it, so a value that spans several
        ' lines shares one number: [3,0,0,5,0] becomes [3,3,3,5,5]. Leading zeros stay until the
        ' first match, so [0,0,4,0] becomes [0,0,4,4]. getMailStr relies on this to join
        ' continuation lines.
        tmpFromTo = mailNo(1)
        For w = 1 To mailTextNo
            If tmpFromTo > 0 And mailNo(w) = 0 Then
                mailNo(w) = tmpFromTo
            Else
                tmpFromTo = mailNo(w)
            End If
        Next
    End Sub

    Public Function getMailStr(ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef tmpOfs As Short, ByRef rtnStr As Object, NextKey As String) As Short
        ' Finds the first line whose key equals tmpStr and returns its value through rtnStr, with
        ' 0 as the return code; when no line matches, the value is an empty string. An exception
        ' shows an error box and returns -1 without assigning rtnStr.
        Try
            Dim s As String = ""
            Dim Hst As Short
            Dim q As Integer
            Dim i As Integer
            Dim toHst As Integer

            ' tmpH = 1 marks the bracket separators, where the key sits between an opening
            ' character at position 0 and the closing mark.
            Dim tmpH As Short = 0
            For q = 1 To mailTextNo
                Dim s0 As String = mailText(q).TrimStart()
                ' Separator selects the mark that ends the key: 1 to 5 are ASCII characters, 11 to
                ' 15 are their full-width forms, and 21 is a closing lenticular bracket. Any other
                ' value falls back to ":".
                If Separator = 1 Then
                    Hst = s0.IndexOf(":")
                ElseIf Separator = 2 Then
                    Hst = s0.IndexOf(";")
                ElseIf Separator = 3 Then
                    Hst = s0.IndexOf("=")
                ElseIf Separator = 4 Then
                    Hst = s0.IndexOf("-")
                ElseIf Separator = 5 Then
                    Hst = s0.IndexOf("]")
                    tmpH = 1
                ElseIf Separator = 11 Then
                    Hst = s0.IndexOf("：")
                ElseIf Separator = 12 Then
                    Hst = s0.IndexOf("；")
                ElseIf Separator = 13 Then
                    Hst = s0.IndexOf("＝")
                ElseIf Separator = 14 Then
                    Hst = s0.IndexOf("－")
                ElseIf Separator = 15 Then
                    Hst = s0.IndexOf("］")
                    tmpH = 1
                ElseIf Separator = 21 Then
                    Hst = s0.IndexOf("】")
                    tmpH = 1
                Else
                    Hst = s0.IndexOf(":")
                End If

                ' Hst > 0 requires at least one character before the separator, so a line that
                ' starts with it or does not contain it is skipped.
                If Hst > 0 Then
                    If tmpH = 0 Then
                        '空白が前に来る場合に対応
                        Dim GT As String
                        GT = s0.Substring(0, Hst).TrimEnd
                        ' Three spellings match: the exact key; the key with "_" in front, so
                        ' tmpStr "_Name" matches key "Name"; and the key with hyphens turned into
                        ' underscores, so tmpStr "Zip_Code" matches "Zip-Code: 123".
                        If GT = tmpStr Or "_" & GT = tmpStr Or Replace(GT, "-", "_") = tmpStr Then
                            ' The value drops the trailing CR that analysisMailStr leaves on
                            ' the line, if there is one.
                            i = mailNo(q)
                            '表型が1:メールの時手は主キーが一致すれば[:]以降を取得
                            s = s0.Substring(Hst + 1).TrimEnd(ControlChars.Cr)
                            ' For flags 30, 20, 21, 1 and 0, the lines after q are joined with LF
                            ' while their mailNo equals the matched line's. This always happens
                            ' for types 201 and 203, and for types 200 and 202 only when tmpSize
                            ' exceeds 255. The first line with another number ends the loop by
                            ' moving toHst to mailTextNo.
                            Select Case dbFileTypeFlag
                                Case Is = 30, 20, 21, 1, 0
                                    '項目定義につながる
                                    If tmpType = 201 Or tmpType = 203 Then 'テキスト型もしくは列数が少ないメモ型
                                        'メモ型のときはブロック対応バージョン
                                        '入力画面に値をセットする
                                        For toHst = q + 1 To mailTextNo
                                            If mailNo(toHst) = i Then
                                                ' Continuation lines are added with their trailing
                                                ' CR, so every break after the first joined line
                                                ' comes out as CRLF.
                                                s = s & vbLf & mailText(toHst)
                                            Else
                                                q = toHst - 1
                                                toHst = mailTextNo
                                            End If
                                        Next
                                    ElseIf tmpType = 200 Or tmpType = 202 Then 'メモ型
                                        '入力画面に値をセットする
                                        If tmpSize > 255 Then
                                            For toHst = q + 1 To mailTextNo
                                                If mailNo(toHst) = i Then
                                                    s = s & vbLf & mailText(toHst)
                                                Else
                                                    q = toHst - 1
                                                    toHst = mailTextNo
                                                End If
                                            Next
                                        End If
                                    End If
                                ' For flags 10 and 11, each joined line drops its last character,
                                ' the CR that analysisMailStr kept. A non-empty NextKey stops the
                                ' join at the first later line that contains it, even when that
                                ' line shares the field number. An empty first value means the
                                ' joined text starts without a leading LF.
                                Case Is = 10, 11
                                    If s.IndexOf(ControlChars.Cr) > 0 Then
                                        s = s.Substring(0, s.Length - 1)
                                    End If

                                    For toHst = q + 1 To mailTextNo
                                        If mailNo(toHst) = i Then

                                            '改行コード
                                            If s.IndexOf(ControlChars.Cr) = 0 Then
                                                s = ""
                                            ElseIf s.IndexOf(ControlChars.Lf) = 0 Then
                                                s = s.Substring(0, 2)
                                            End If
                                            If NextKey = "" Then
                                                If Not s = "" Then
                                                    s = s & vbLf & mailText(toHst).Substring(0, mailText(toHst).Length - 1)
                                                Else
                                                    s = mailText(toHst).Substring(0, mailText(toHst).Length - 1)
                                                End If
                                            ElseIf mailText(toHst).IndexOf(NextKey) = -1 Then
                                                If Not s = "" Then
                                                    s = s & vbLf & mailText(toHst).Substring(0, mailText(toHst).Length - 1)
                                                Else
                                                    s = mailText(toHst).Substring(0, mailText(toHst).Length - 1)
                                                End If
                                            Else
                                                Exit For
                                            End If

                                        Else
                                            q = toHst - 1
                                            toHst = mailTextNo
                                        End If
                                    Next
                                ' For flag 40 the same joining applies: always for type 12, and
                                ' for type 13 only when tmpSize exceeds 255.
                                Case 40
                                    If tmpType = 12 Then 'テキスト型もしくは列数が少ないメモ型
                                        'メモ型のときはブロック対応バージョン
                                        '入力画面に値をセットする
                                        For toHst = q + 1 To mailTextNo
                                            If mailNo(toHst) = i Then
                                                s = s & vbLf & mailText(toHst)
                                            Else
                                                q = toHst - 1
                                                toHst = mailTextNo
                                            End If
                                        Next
                                    ElseIf tmpType = 13 Then 'メモ型
                                        If tmpSize > 255 Then
                                            For toHst = q + 1 To mailTextNo
                                                If mailNo(toHst) = i Then
                                                    s = s & vbLf & mailText(toHst)
                                                Else
                                                    q = toHst - 1
                                                    toHst = mailTextNo
                                                End If
                                            Next
                                        End If
                                    End If
                            End Select
                            ' Only the first matching line is used; later lines with the same key
                            ' are ignored.
                            Exit For
                        End If
                    ElseIf tmpH = 1 Then
                        ' In bracket form the key runs from position 1 to just before the closing
                        ' mark, so "[Name]value" gives key "Name" and value "value". Only an exact
                        ' key matches here, with no underscore or hyphen variants.
                        If s0.Substring(1, Hst - 1).TrimEnd = tmpStr Then
                            i = mailNo(q)
                            s = s0.Substring(Hst + 1).TrimEnd(ControlChars.Cr)
                            Select Case dbFileTypeFlag
                                Case Is = 30, 20, 21, 1, 0
                                    If tmpType = 201 Or tmpType = 203 Then 'テキスト型もしくは列数が少ないメモ型
                                        For toHst = q + 1 To mailTextNo
                                            If mailNo(toHst) = i Then
                                                s = s & vbLf & mailText(toHst)
                                            Else
                                                q = toHst - 1
                                                toHst = mailTextNo
                                            End If
                                        Next
                                    ElseIf tmpType = 200 Or tmpType = 202 Then 'メモ型
                                        If tmpSize > 255 Then
                                            For toHst = q + 1 To mailTextNo
                                                If mailNo(toHst) = i Then
                                                    s = s & vbLf & mailText(toHst)
                                                Else
                                                    q = toHst - 1
                                                    toHst = mailTextNo
                                                End If
                                            Next
                                        End If
                                    End If
                                Case Is = 10, 11
                                    If s.IndexOf(ControlChars.Cr) > 0 Then
                                        s = s.Substring(0, s.Length - 1)
                                    End If

                                    For toHst = q + 1 To mailTextNo
                                        If mailNo(toHst) = i Then
                                            If s.IndexOf(ControlChars.Cr) = 0 Then
                                                s = ""
                                            ElseIf s.IndexOf(ControlChars.Lf) = 0 Then
                                                s = s.Substring(0, 2)
                                            End If
                                            If NextKey = "" Then
                                                If Not s = "" Then
                                                    s = s & vbLf & mailText(toHst).Substring(0, mailText(toHst).Length - 1)
                                                Else
                                                    s = mailText(toHst).Substring(0, mailText(toHst).Length - 1)
                                                End If
                                            ElseIf mailText(toHst).IndexOf(NextKey) = -1 Then
                                                If Not s = "" Then
                                                    s = s & vbLf & mailText(toHst).Substring(0, mailText(toHst).Length - 1)
                                                Else
                                                    s = mailText(toHst).Substring(0, mailText(toHst).Length - 1)
                                                End If
                                            Else
                                                Exit For
                                            End If

                                        Else
                                            q = toHst - 1
                                            toHst = mailTextNo
                                        End If
                                    Next
                                Case 40
                                    If tmpType = 12 Then 'テキスト型もしくは列数が少ないメモ型
                                        For toHst = q + 1 To mailTextNo
                                            If mailNo(toHst) = i Then
                                                s = s & vbLf & mailText(toHst)
                                            Else
                                                q = toHst - 1
                                                toHst = mailTextNo
                                            End If
                                        Next
                                    ElseIf tmpType = 13 Then 'メモ型
                                        If tmpSize > 255 Then
                                            For toHst = q + 1 To mailTextNo
                                                If mailNo(toHst) = i Then
                                                    s = s & vbLf & mailText(toHst)
                                                Else
                                                    q = toHst - 1
                                                    toHst = mailTextNo
                                                End If
                                            Next
                                        End If
                                    End If
                            End Select
                            Exit For
                        End If
                    End If
                End If
            Next

            ' The 255-character limit applies only to flags 10 and 11. Cut255 records that a value
            ' was shortened, and setTextData resets it for each record.
            If dbFileTypeFlag = 10 Or dbFileTypeFlag = 11 Then
                If s.Length > 255 Then
                    s = s.Substring(0, 255)
                    Cut255 = 1
                End If
            End If

            ' TrimEnd also removes the CR left at the end by the last joined line.
            rtnStr = s.TrimEnd
            getMailStr = 0
        Catch ex As Exception
            MessageBox.Show("getMailStrの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            getMailStr = -1
        End Try
    End Function


End Module
