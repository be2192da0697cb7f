' ConvertMail imports every file in strConvertFolder as a mail message and reports the run in the
' F_Calvibex window and in rtnInfo(tmpCount). Before the loop it checks the main table and, in
' table mode 2, the Excel field definitions and up to two sub tables, returning a negative code on
' the first failure. For each .eml file it decodes the text, splits off the header, filters by
' subject and by already seen message IDs, and stores the message by TableMode. It then logs and
' lists the message and may delete the file. Per-message values pass through module state
' (tmpHeader, tmpHeaderLow, strHeader* fields), so tmpHeader must be set before the parameterless
' header getters run. CheckCharset supplies the charset that decides whether the file is read
' again with code page 932.
Imports System.Data.OleDb
Imports System.Data.SqlTypes
Imports System.IO
Partial Module Module_Main

    ''' <summary>
    ''' Returns 0 after a full run and also when the folder does not exist, in which case rtnInfo is
    ''' not touched. It returns -104 when a table is not found, -111 or -112 when a field definition
    ''' file is missing or invalid, -113 for a table named order, and -105 on any exception.
    ''' </summary>
    Public Function ConvertMail(ByRef tmpCount As Integer, ByRef rid As Short) As Short

        Dim rtnCode As Short
        Dim rtnFieldCode As Short
        Dim tmpMsgCount As Integer
        Dim OKCount As Integer
        Dim RejectCount As Integer
        Dim subjectErrCount As Integer
        Dim ErrorCount As Integer
        Dim errTmpDir As String
        Dim delCount As Integer
        Dim tmpFileName() As String
        Dim fileCount As Long
        Dim mailCount As Integer
        Dim tmpMail As String
        Dim strMsgHeader As String
        Dim intLenMsg As Long
        Dim fs As StreamReader
        Dim fsDefault As StreamReader
        Dim sAllMailMessage As String
        Dim sAsciiMailMessage As String
        Dim strMailCharset As String
        Dim intStartBodyNum As Integer
        Dim strErr1 As String
        Dim strErr() As String
        Dim idx As Integer

        Try

            If Not (System.IO.Directory.Exists(strConvertFolder)) Then
                rtnCode = 100
                Return 0
            End If
            'すべてのファイル
            tmpFileName = System.IO.Directory.GetFiles(
            strConvertFolder, "*", System.IO.SearchOption.TopDirectoryOnly)

            ' Lets the form repaint and handle a stop request before the possibly slow table
            ' checks.
            Application.DoEvents()

            CheckSubFlag = 0
            intAutoNumFlag = 0
            lngLinkNumMax = 0

            getFieldName(RTrim(tableName))
            ' Codes 0, 1, 10 and 11 are file databases found by tableFileName with an empty server
            ' name, and 20, 21, 30 and 40 are server databases found by ServerName and
            ' DatabaseName. Any other code skips the table check.
            Select Case dbFileTypeFlag
                Case 0, 1, 10, 11 'MDB, ACCDB, XLS, XLSX

                    lngLinkNumMax = LinkNumMax("", RTrim(tableFileName), RTrim(tableName))
                    If lngLinkNumMax < 0 Then
                        'テーブルが見つかりません。
                        Return -104
                    End If

                Case 20, 21, 30, 40 'MySQL, PostgreSQL, Firebird, SQLServer

                    lngLinkNumMax = LinkNumMax(RTrim(ServerName), RTrim(DatabaseName), RTrim(tableName))
                    If lngLinkNumMax < 0 Then
                        'テーブルが見つかりません。
                        Return -104
                    End If

            End Select

            If TableMode = 2 Then
                ' A -53 from the field definition reader means the file was not found (-111), and
                ' any other negative value means it could not be used (-112). The same mapping is
                ' repeated for both sub tables.
                rtnFieldCode = getExcelFieldName(csvDefFileName)
                If rtnFieldCode < 0 Then
                    If rtnFieldCode = -53 Then
                        'ファイルが見つかりません。 
                        Return -111
                    Else
                        'ファイルが不正です。
                        Return -112
                    End If
                End If

                ' The first sub table is checked only when subTableFlag is -1. The second is
                ' checked only inside that branch, so it is never checked without the first.
                If subTableFlag = -1 Then

                    If RTrim(subTableName) = "order" Then
                        'テーブル名：order は、動作保証外となります。
                        Return -113
                    End If

                    SubTable1.getSubFieldName(RTrim(subTableName))
                    Select Case dbFileTypeFlag
                        Case 0, 1, 10, 11 'MDB, ACCDB, XLS, XLSX
                            If SubTable1.SubLinkNumMax(RTrim(ServerName), RTrim(tableFileName), RTrim(subTableName)) < 0 Then
                                'テーブルが見つかりません。
                                Return -104
                            End If

                        Case 20, 21, 30, 40 'MySQL, PostgreSQL, Firebird, SQLServer
                            If SubTable1.SubLinkNumMax(RTrim(ServerName), RTrim(DatabaseName), RTrim(subTableName)) < 0 Then
                                'テーブルが見つかりません。
                                Return -104
                            End If
                    End Select
                    rtnFieldCode = SubTable1.getSubExcelFieldName(subExcelFileName)
                    If rtnFieldCode < 0 Then
                        If rtnFieldCode = -53 Then
                            'ファイルが見つかりません。 
                            Return -111
                        Else
                            'ファイルが不正です。
                            Return -112
                        End If
                    End If
                    If subTableFlag2 = -1 Then

                        If RTrim(subTableName2) = "order" Then
                            'テーブル名：order は、動作保証外となります。
                            Return -113
                        End If

                        Select Case dbFileTypeFlag
                            Case 0, 1, 10, 11 'MDB, ACCDB, XLS, XLSX
                                If SubTable2.getSubFieldName2(RTrim(subTableName2)) < 0 Then
                                    'テーブルが見つかりません。
                                    Return -104
                                End If

                            Case 20, 21, 30, 40 'MySQL, PostgreSQL, Firebird, SQLServer
                                If SubTable2.getSubFieldName2(RTrim(subTableName2)) < 0 Then
                                    'テーブルが見つかりません。
                                    Return -104
                                End If

                        End Select

                        rtnFieldCode = SubTable2.getSubExcelFieldName2(subExcelFileName2)
                        If rtnFieldCode < 0 Then
                            If rtnFieldCode = -53 Then
                                'ファイルが見つかりません。 
                                Return -111
                            Else
                                'ファイルが不正です。
                                Return -112
                            End If
                        End If
                    End If
                End If
            End If


            ' GetUpperBound gives one less than the file count. For 3 files fileCount is 2,
            ' tmpMsgCount is 3 and aryMessageID holds indexes 0 to 2. For an empty folder
            ' fileCount is -1 and the loop does not run.
            fileCount = tmpFileName.GetUpperBound(0)
            tmpMsgCount = fileCount + 1
            ReDim aryMessageID(fileCount)

            'プログレスバー
            F_Calvibex.ProgressBar1.Visible = True
            F_Calvibex.ProgressBar1.Minimum = 0
            F_Calvibex.ProgressBar1.Maximum = 100

            'メール順番識別子
            strFID = ""
            ' mailCount is the index of the current file in tmpFileName and aryMessageID. Every
            ' Continue For path raises it first, so it stays in step with the For Each element.
            mailCount = 0
            'すべてのファイル
            For Each tmpMail In tmpFileName
                '全ファイル数と現在までのファイル数をもとにプログレスバーの値を計算し、
                '増えた分だけプログレスバーを進める
                Application.DoEvents()

                ' The stop flag is read at the start of each message, so the current message
                ' always finishes. The summary after the loop is still built.
                If StopFlag = 1 Then
                    Exit For
                End If

                ' The per-message identifier is the time to the second followed by mailCount. Two
                ' messages handled in the same second still get different values, ending in "0_"
                ' and "1_".
                strFID = Now.ToString("yyyyMMddHHmmss") & mailCount & "_"

                ' Example: with 4 files the second message (mailCount 1) gives (2 / 4) * 100 = 50.
                ' With 3 files the first gives 33.33, which is converted to 33.
                F_Calvibex.ProgressBar1.Value = CType(((mailCount + 1) / CType(tmpMsgCount, Double)) * 100, Integer)
                F_Calvibex.lblState.Text = "メール受信処理中  " & mailCount + 1 & "/" & tmpMsgCount

                ' The file is read as UTF-8 only to find its charset. When the charset is cp932,
                ' shift_jis or not found, it is read again with code page 932, the ANSI code page
                ' of the Japanese Windows the program was written for, and that second text is
                ' used from here on.
                fs = New StreamReader(tmpFileName(mailCount), System.Text.Encoding.UTF8)
                sAllMailMessage = fs.ReadToEnd()
                strMailCharset = CheckCharset(sAllMailMessage).ToLower()
                If strMailCharset = "cp932" Or strMailCharset = "shift_jis" Or strMailCharset = "" Then
                    fsDefault = New StreamReader(tmpFileName(mailCount), System.Text.Encoding.GetEncoding(932))
                    sAllMailMessage = fsDefault.ReadToEnd()
                    fsDefault.Close()
                End If

                ' The length counts characters of the decoded text, not bytes of the file. It is
                ' shown twice in the list row.
                intLenMsg = sAllMailMessage.Length
                fs.Close()

                ' EndsWith is case sensitive here, so a file ending in ".EML" is skipped like any
                ' other non-.eml file. A skipped file is not counted and not listed.
                If Not tmpFileName(mailCount).EndsWith(".eml") Then
                    mailCount = mailCount + 1
                    Continue For
                End If

                ' A blank line ends the header. A file with only LF or only CR line ends is first
                ' converted to CRLF, so the later CRLF searches and the header substring work the
                ' same for every file. A file without a blank line is all header.
                intStartBodyNum = sAllMailMessage.IndexOf(vbCrLf & vbCrLf)
                If intStartBodyNum = -1 Then '最初の改行文字すら無ければ
                    intStartBodyNum = sAllMailMessage.IndexOf(vbLf & vbLf)
                    If intStartBodyNum >= 0 Then 'LFの可能性
                        'LFをCRLFに
                        sAllMailMessage = sAllMailMessage.Replace(vbLf, vbCrLf)
                        intStartBodyNum = sAllMailMessage.IndexOf(vbCrLf & vbCrLf)
                    Else 'CRの可能性
                        'CRをCRLFに
                        sAllMailMessage = sAllMailMessage.Replace(vbCr, vbCrLf)
                        intStartBodyNum = sAllMailMessage.IndexOf(vbCrLf & vbCrLf)
                    End If
                End If
                If intStartBodyNum = -1 Then intStartBodyNum = sAllMailMessage.Length

                ' tmpHeader is module state that the header getters below depend on, so it must be
                ' set first.
                tmpHeader = sAllMailMessage.Substring(0, intStartBodyNum)
                strMsgHeader = tmpHeader

                strHeaderSubject = getHeaderSubject()

                ' PerSubject 2 turns the subject filter off. Otherwise a -1 from checkSubject
                ' drops the message with no log, no list row and no count.
                If PerSubject <> 2 Then
                    'Subjectチェック
                    CheckSubFlag = checkSubject(strHeaderSubject)

                    If CheckSubFlag = -1 Then
                        mailCount = mailCount + 1
                        Continue For
                    End If
                End If

                ' A lowercase copy of the header is passed beside the original, so getDate and
                ' getMessageID can search without regard to case.
                tmpHeaderLow = tmpHeader.ToLower()
                strHeaderFrom = getHeaderFrom() 'From取得
                strHeaderTo = getHeaderTo() 'To取得
                strHeaderReplyTo = getHeaderReplyTo() 'ReplyTo取得

                strHeaderMessageID = getHeaderMessageID() 'MessageID取得

                '受信日時取得
                strHeaderDate = getDate(tmpHeader, tmpHeaderLow)

                If MsgReceiveFlag Then
                    'MessageID取得
                    strMessageID = getMessageID(tmpHeader, tmpHeaderLow)
                    ' The ID is stored before the duplicate check, so IDs that were already seen
                    ' also stay in aryMessageID for AddMessageID after the loop.
                    aryMessageID(mailCount) = strMessageID

                    'メール取得のチェック。
                    If CheckMessageID(strMessageID) > 0 Then
                        mailCount = mailCount + 1
                        Continue For
                    End If
                End If


                'クォート印字可能文字列のデコード
                sAsciiMailMessage = AsciiMailSplit(sAllMailMessage, 0)
                If sAsciiMailMessage = "" Then
                    mailCount = mailCount + 1
                    Continue For
                End If
                ' The header is cut again from the decoded text, so the storage routines see the
                ' decoded header.
                tmpHeader = sAsciiMailMessage.Substring(0, sAsciiMailMessage.IndexOf(vbCrLf & vbCrLf))
                TmpMessage = sAsciiMailMessage

                If String.IsNullOrEmpty(sAsciiMailMessage) Then
                    GoTo IM_OK
                End If

                'Body全体で1レコードとして処理
                Select Case TableMode
                    Case 1, 2 'CSV
                        setTextData(sAsciiMailMessage) 'データセット
                        rtnCode = addNewData()
                        If subTableFlag = -1 And rtnCode = 0 Then '追加データ処理
                            rtnCode = SubTable1.setSubTableData()
                        End If
                        If rtnCode = 0 Then
                            OKCount = OKCount + 1
                            '正常完了時の処理
                            GoTo IM_OK
                        End If
                        GoTo IM_NG
                    Case 3 'message
                        setTextData(strMsgHeader) 'データセット
                        rtnCode = AddNewMsgData()
                        If rtnCode = 0 Then
                            OKCount = OKCount + 1
                            '正常完了時の処理
                            GoTo IM_OK
                        End If
                        GoTo IM_NG
                    Case 4 'XML
                        '処理なし
                    Case Else

                        GoTo IM_OK
                End Select

                ' CollateType below 2 uses CollateMailData. Higher values use CollateMailData2,
                ' which the comment ties to three or more tables. A nonzero result falls through
                ' into IM_NG.
                If CollateType < 2 Then
                    rtnCode = CollateMailData() '関連データ処理
                Else
                    rtnCode = CollateMailData2() '関連データ処理(3テーブル以上)
                End If
                If rtnCode = 0 Then
                    OKCount = OKCount + 1
                    GoTo IM_OK
                End If


' A failed message is logged, may send an error mail and is counted. It then falls through into
' IM_OK, so it is still listed.
IM_NG:
                'エラーログ記録
                addMailLog(rtnCode)

                If SendErrFlag Then
                    'エラーメール送信
                    setErrMail(rtnCode)
                End If

                ErrorCount = ErrorCount + 1

IM_OK:

                If rtnCode = 0 Then
                    strErrorCode = ""
                Else
                    strErrorCode = rtnCode.ToString
                End If

                'ファイル削除
                If delMale = 1 And rtnCode = 0 Then
                    Try
                        System.IO.File.Delete(tmpFileName(mailCount))
                        delCount = delCount + 1
                    Catch ex As Exception
                    End Try
                End If

                'リストビュー表示処理
                strErr = {mailCount + 1, strErrorCode,
                    strHeaderFrom,
                    strHeaderSubject,
                    strHeaderDate,
                    strHeaderType, intLenMsg,
                    strHeaderTo, lngMailNo.ToString.PadLeft(8, "0"c), intLenMsg.ToString.PadLeft(10, "0"c)}
                F_Calvibex.ReceiveMailList.Items.Add(New ListViewItem(strErr))
                idx = F_Calvibex.ReceiveMailList.Items.Count - 1
                '最新項目が表示されるようにスクロール
                F_Calvibex.ReceiveMailList.EnsureVisible(idx)

                lngMailNo = mailCount + 1

                'アクセスログ
                addReceiveMailLog(intLenMsg)

                'メールカウント
                mailCount = mailCount + 1

            Next

            ' The recorded IDs are deleted first and then written again from aryMessageID, with
            ' fileCount as its upper bound.
            If MsgReceiveFlag Then
                DelMessageID()
                AddMessageID(fileCount)
            End If

            strErr1 = ""
            errTmpDir = ""
            If subjectErrCount > 0 Then
                strErr1 = subjectErrCount & "通Subject不一致。"
            End If
            If RejectCount > 0 Then
                strErr1 = RejectCount & "通処理対象外。" & strErr1
            End If

            ' Example: 5 stored and 2 failed gives "5通正常処理。2通エラー。". With no failures only the
            ' first part is kept.
            If OKCount > 0 Or ErrorCount > 0 Then
                If ErrorCount = 0 Then
                    rtnInfo(tmpCount).Result = OKCount & "通正常処理。"
                Else
                    rtnInfo(tmpCount).Result = OKCount & "通正常処理。" & ErrorCount & "通エラー。"
                End If
            End If

            ' With nothing stored or failed, the folder is reported as having no mail. This also
            ' happens when every file was skipped as non-.eml, by subject or as a duplicate.
            If RTrim(rtnInfo(tmpCount).Result) = "" And strErr1 = "" Then
                If errTmpDir = "" Then
                    rtnInfo(tmpCount).Result = "選択したフォルダにメールがありません。"
                Else
                    rtnInfo(tmpCount).Result = errTmpDir
                End If
            Else
                rtnInfo(tmpCount).Result = RTrim(rtnInfo(tmpCount).Result) & strErr1
            End If

            rtnInfo(tmpCount).rtnOK = OKCount
            rtnInfo(tmpCount).rtnNG = ErrorCount
            rtnInfo(tmpCount).delNG = 0

            ' rtnCode is set to -1 only when some message failed. The summary error notification
            ' is sent once per run, on top of the per-message mails from setErrMail.
            If ErrorCount > 0 Then
                rtnInfo(tmpCount).rtnCode = -1
                If SendErrFlag Then
                    'エラーメール送信
                    ErrorNotification()
                End If
            End If

            '試用版かつ実行許可されている場合
            If ModeFlag = 0 And OKCount > 0 Then
                ' This runs only after at least one message was stored in mode 0 with TrialLevel
                ' 0. setLicenseNote is called only when setTrialLimitValue returns 0.
                If TrialLevel = 0 Then
                    ClassRegistry.setStateValue(1)
                    If ClassRegistry.setTrialLimitValue() = 0 Then
                        setLicenseNote()
                    End If
                End If
            End If

        Catch ex As Exception
            ' An exception anywhere, including inside the loop, stops the remaining messages.
            ' Files already handled stay as they were, and rtnInfo may be only partly updated.
            Return -105
        End Try

        ' Nothing becomes 0 for Short. A full run returns 0, a run ended by an exception -105, and
        ' setup checks return their own negative codes.
        Return Nothing

    End Function

    ''' <summary>
    ''' Finds the first case-sensitive "charset=" or "charset =" anywhere in the text, not only in
    ''' the header. It returns the value up to the nearest ";" or CRLF after it, trimmed and without
    ''' quotes.
    ''' </summary>
    Public Function CheckCharset(ByVal str As String) As String
        Dim tmpStr As String
        Dim delimit As Integer
        Dim sub_delimit As Integer
        Dim subStr As String
        Dim subLen As Short

        Try
            'iso-2022-jpの場合誤ってコピーした改行文字も内容に含まれることがある。
            '対策としてセミコロンか改行文字の何れか遭遇した時点でCapartionを終了する。
            delimit = str.IndexOf("charset=")
            ' subLen is the length of the marker that matched, so the value starts just after the
            ' "=".
            subLen = 8
            If delimit = -1 Then
                delimit = str.IndexOf("charset =")
                subLen = 9
            End If

            If delimit >= 0 Then
                ' Example: for `text/plain; charset="ISO-2022-JP"` followed by CRLF, no ";"
                ' follows the marker. The value runs to the CRLF, and removing the quotes gives
                ' ISO-2022-JP.
                sub_delimit = str.IndexOf(";"c, delimit)
                Dim sub_delimit2 As Integer = str.IndexOf(vbCrLf, delimit)
                delimit = delimit + subLen
                If sub_delimit = -1 And sub_delimit2 >= 0 Then
                    subStr = str.Substring(delimit, sub_delimit2 - delimit).Trim
                ElseIf sub_delimit > sub_delimit2 Then
                    subStr = str.Substring(delimit, sub_delimit2 - delimit).Trim
                ElseIf sub_delimit < sub_delimit2 Then
                    subStr = str.Substring(delimit, sub_delimit - delimit).Trim
                Else
                    ' This is reached only when neither ";" nor CRLF follows the marker. The empty
                    ' result makes the caller read the file again with code page 932.
                    Return ""
                End If

            Else
                ' With no marker at all, the module default strCharset is returned. The caller
                ' re-reads with code page 932 only if that default, in lowercase, is cp932,
                ' shift_jis or empty.
                Return strCharset
            End If
            If subStr.ToLower() = "iso-2022-jp-2" Then
                ' The first 11 characters of "iso-2022-jp-2" are "iso-2022-jp", keeping the case
                ' of the input. The test runs before quotes are removed, so a quoted value is not
                ' shortened.
                subStr = subStr.Substring(0, 11)
            End If
            tmpStr = subStr.Replace("""", "")
        Catch ex As Exception
            tmpStr = strCharset
        End Try

        Return tmpStr
    End Function
End Module
