' Fetches mail from one POP3 mailbox and hands each accepted message to the table routines. It
' works either over plain TCP, through SendData, ReceiveData and the shared _stream and _recMsg,
' or over SSL on port 995, through _sslstream and ReadMessage. The order is fixed: table and field
' definitions are checked first, then the session logs in, optionally lists UIDs so LastReadMsgNo
' can pick the first unread number, reads the count with STAT, and runs TOP, LIST and RETR for
' each message before storing, listing, optionally deleting and logging it. Header text and body
' pass between steps through module-level fields such as tmpHeader, tmpHeaderLow, TmpMessage and
' the strHeader fields. After the loop the UID position is saved with UidlCopy and a summary with
' the counters is written to rtnInfo(tmpCount), while most early failures jump to errexit and
' return only a code.
Option Strict Off
Option Explicit On

Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms
Imports System.Text

Partial Module Module_Main
    ''' <summary>
    ''' Returns 0 when the run reaches the end, a positive code from 100 to 107 for connection or
    ''' protocol failures, and a negative code for table or setup failures; a bad RETR reply gives
    ''' -105 on the plain path and 105 on the SSL path. tmpCount selects the rtnInfo slot that
    ''' receives the result text and counters, and rid is passed unchanged to LastReadMsgNo and
    ''' UidlCopy. ConnMode 1 turns on the dtDT1 to dtDT2 date filter and the AllMsg reset, while 0
    ''' reads the date from the header after RETR.
    ''' </summary>
    Public Function getMail(ByRef tmpCount As Integer, ByRef rid As Short, ByRef ConnMode As Byte) As Short
        Dim ReceiveString As String = ""    '受信メールデータ
        Dim ReceiveString2 As String = ""   'エラーメッセージ保持（複数メッセージ表示用）
        ' lngChkNum holds the message count from STAT and is the upper bound of the message loop;
        ' it stays 0 when the run stops before STAT, which the closing summary uses to tell an
        ' empty mailbox from one with nothing new.
        Dim lngChkNum As Long   'チェック数値
        Dim i As Long
        Dim lngBuff As Long
        Dim bLen As Integer
        ' tmpOK counts stored messages, tmpNG failed stores, tmpDel deletions and tmpLog messages
        ' whose body came out empty; they feed the summary text and the rtnInfo counters, and
        ' tmpLog also decides whether the UID position is saved.
        Dim tmpOK As Short, tmpNG As Short
        Dim tmpDel As Short, tmpLog As Short
        Dim tmpSubNG As Short, tmpSeq As Short
        Dim sOK As Short
        Dim tmpObj As Object

        Dim tmpClient As New TcpClient()
        Dim FirstLine As String, strTmp As String
        Dim tmpStr2 As String
        Dim Data As Byte()
        ' tmpByte collects the raw bytes of one multi-line reply across several reads; each new
        ' reply restarts it by cloning its first chunk, and the whole buffer is decoded again
        ' after every read, so a terminator split across two reads is still found.
        Dim tmpByte() As Byte = Nothing
        Dim bArr As Byte()
        Dim RecvLen As Integer
        Dim tmpReadLine As Short

        Dim checkMessage As String
        Dim rc1 As Long, rc3 As Short
        Dim rstr As String
        Dim tmpAns As Long, tp1 As Integer

        Dim Uidl As String
        Dim tmpMsg As String = ""
        Dim TmpString As String
        Dim MsgRecvCount As Integer
        Dim rtncode As Short
        Dim AutoNumFlag As Byte
        Dim strSQLtbl As String

        ' The return value starts at 0 and only error paths overwrite it, so reaching errexit
        ' without a new assignment means success. StopFlag and cancelFlag are cleared because the
        ' loop and the UID save test them, and they would otherwise carry over from an earlier
        ' run.
        getMail = 0
        StopFlag = 0
        cancelFlag = 0

        ' Lets pending window messages run before the database and network work, which runs on the
        ' same thread as the form and blocks it until each step returns.
        System.Windows.Forms.Application.DoEvents()

        'A行の取得
        NothingDBFlg = False    'add 0030
        intAutoNumFlag = 0
        '-------------------------------------
        lngLinkNumMax = 0
        ' The trimmed table name is loaded into the field definitions before LinkNumMax runs; a
        ' negative result from LinkNumMax means the store could not be opened and returns -104
        ' without touching the mail server.
        strSQLtbl = tableName.TrimEnd()   'upd 0030 RTrim
        getFieldName(strSQLtbl)   'upd 0030
        ' The two dbFileTypeFlag groups differ only in what LinkNumMax is given: the first passes
        ' an empty first argument with the table file name, the second passes the server and
        ' database names. Any other flag value skips the check and leaves lngLinkNumMax at 0.
        Select Case dbFileTypeFlag
            Case 0, 1, 10, 11
                strSQLtbl = ""
                lngLinkNumMax = LinkNumMax(strSQLtbl, tableFileName.TrimEnd(), tableName.TrimEnd())  'upd 0030 RTrim
                If lngLinkNumMax < 0 Then
                    getMail = -104 'ファイルがオープンできない
                    GoTo errexit
                End If

            Case 20, 21, 30, 40
                lngLinkNumMax = LinkNumMax(ServerName.TrimEnd(), DatabaseName.TrimEnd(), tableName.TrimEnd())   'upd 0030 RTrim
                If lngLinkNumMax < 0 Then
                    getMail = -104 'ファイルがオープンできない
                    GoTo errexit
                End If

        End Select

        'add 0030 str
        If NothingDBFlg = True Then
            ' When the calls above report a missing table through NothingDBFlg, the result text is
            ' written into rtnInfo and -110 is returned at once; the other setup failures go
            ' through errexit and leave the rtnInfo slot untouched.
            rtnInfo(tmpCount).Result = "テーブルが見つかりませんでした。".ToCharArray
            getMail = -110
            Return getMail
        End If
        'add 0030 end -----------------------------------------------------------------------------------------------
        If TableMode = 2 Then
            ' In TableMode 2 the field layout comes from the workbook named by csvDefFileName. Its
            ' status is mapped to the caller's codes: -53 becomes -111, any other negative value
            ' -112, and zero or above continues.
            rtncode = getExcelFieldName(csvDefFileName)  'upd 0030
            If rtncode < 0 Then
                If rtncode = -53 Then
                    getMail = -111  'エクセル・ファイルの参照に失敗しました。
                    GoTo errexit
                Else
                    getMail = -112   '未定義のフィールドの指定が行われています。
                    GoTo errexit
                End If
            End If
        End If
        ' With subTableFlag at -1 the first sub table is prepared in a fixed order: the
        ' reserved-name check, getSubFieldName, SubLinkNumMax against the store, then
        ' getSubExcelFieldName, whose -53 and other negative results map to -111 and -112 as for
        ' the main table.
        If subTableFlag = -1 Then
            If RTrim(subTableName) = "order" Then   'add 0030 RTrim
                getMail = -113   'テーブル名に予約語を使用していますのでご使用できません。
                GoTo errexit
            End If
            'add 0033 Str
            SubTable1.getSubFieldName(RTrim(subTableName))
            Select Case dbFileTypeFlag
                Case 0, 1, 10, 11
                    ' For the first group the sub table is looked up with ServerName and
                    ' tableFileName, for the second with ServerName and DatabaseName; a negative
                    ' result returns -104 before any connection is made.
                    If SubTable1.SubLinkNumMax(RTrim(ServerName), RTrim(tableFileName), RTrim(subTableName)) < 0 Then
                        getMail = -104 'ファイルがオープンできない
                        GoTo errexit
                    End If

                Case 20, 21, 30, 40
                    If SubTable1.SubLinkNumMax(RTrim(ServerName), RTrim(DatabaseName), RTrim(subTableName)) < 0 Then
                        getMail = -104 'ファイルがオープンできない
                        GoTo errexit
                    End If

            End Select
            'add 0033 End

            rtncode = SubTable1.getSubExcelFieldName(subExcelFileName)  'upd 0030
            If rtncode < 0 Then
                If rtncode = -53 Then
                    getMail = -111  'エクセル・ファイルの参照に失敗しました。
                    GoTo errexit
                Else
                    getMail = -112   '未定義のフィールドの指定が行われています。
                    GoTo errexit
                End If
            End If

            ' The second sub table is only considered when the first one is enabled. Both
            ' dbFileTypeFlag groups make the same getSubFieldName2 call, so the Select only serves
            ' to skip it for other flag values.
            If subTableFlag2 = -1 Then
                If RTrim(subTableName2) = "order" Then  'add 0030 RTrim
                    getMail = -113   'テーブル名に予約語を使用していますのでご使用できません。
                    GoTo errexit
                End If
                Select Case dbFileTypeFlag
                    Case 0, 1, 10, 11
                        If SubTable2.getSubFieldName2(RTrim(subTableName2)) < 0 Then
                            getMail = -104 'ファイルがオープンできない
                            GoTo errexit
                        End If
                    Case 20, 21, 30, 40
                        If SubTable2.getSubFieldName2(RTrim(subTableName2)) < 0 Then
                            getMail = -104 'ファイルがオープンできない
                            GoTo errexit
                        End If
                End Select

                rtncode = SubTable2.getSubExcelFieldName2(subExcelFileName2)  'upd 0030
                If rtncode < 0 Then
                    If rtncode = -53 Then
                        getMail = -111  'エクセル・ファイルの参照に失敗しました。
                        GoTo errexit
                    Else
                        getMail = -112   '未定義のフィールドの指定が行われています。
                        GoTo errexit
                    End If
                End If
            End If

        End If
        '-------------------------------------
        tmpOK = 0
        ' The counters and the file ID start fresh for this mailbox; tmpNG and tmpSeq are not
        ' reset here and begin at the default 0 of their declaration.
        tmpDel = 0
        tmpSubNG = 0
        tmpLog = 0
        AutoNumFlag = 0
        strFID = ""

        ' In collection mode with AllMsg set, MsgReceiveFlag is forced to 0, which skips UIDL,
        ' starts at message 1, and keeps both UidlClear and UidlCopy from running later. The
        ' change stays in the module field after this call returns.
        If ConnMode = 1 Then    '回収モードの場合はメール回収数を初期化
            If AllMsg = True Then
                MsgReceiveFlag = 0  '全メール取得
            End If
        End If

        ' blnSslReceive picks one of two nearly parallel sessions: the plain one speaks through
        ' SendData and ReceiveData and tests the reply left in _recMsg, and the SSL one writes
        ' UTF-8 bytes to _sslstream and reads single-line replies with ReadMessage.
        If Not blnSslReceive Then

            Try
                ' Any exception from connecting or opening the stream becomes code 100; no QUIT is
                ' sent because no session exists yet.
                tmpClient.Connect(strPOP3ServerName, POP3PortNum)
                _stream = tmpClient.GetStream
            Catch ex As Exception
                getMail = 100
                GoTo errexit
            End Try

            '+OK応答
            ReceiveData()
            ' Apop 0 logs in with USER and PASS; any other value uses APOP with the timestamp
            ' taken from the greeting that ReceiveData just read into _recMsg.
            If Apop = 0 Then  'add 0030
                'USER コマンドを送信
                SendData("USER " & strPop3Account & vbCrLf)

                '+OK応答
                ReceiveData()

                ' A rejected USER or PASS still ends the session with QUIT and reads its reply
                ' before closing the client, and both cases return 101.
                If _recMsg.StartsWith("+OK") Then
                    'PASS コマンドを送信
                    SendData("PASS " & strPop3Password & vbCrLf)

                    '+OK応答
                    ReceiveData()

                    If Not _recMsg.StartsWith("+OK") Then
                        '受信処理
                        SendData("QUIT" & vbCrLf)
                        '+OK応答
                        ReceiveData()
                        tmpClient.Close()
                        getMail = 101 ' メールサーバに接続できません。
                        GoTo errexit
                    End If
                Else
                    SendData("QUIT" & vbCrLf)
                    '+OK応答
                    ReceiveData()
                    tmpClient.Close()
                    getMail = 101 ' メールサーバに接続できません。
                    GoTo errexit
                End If
            Else
                'APOP認証
                FirstLine = _recMsg.Substring(_recMsg.IndexOf("<"c), _recMsg.IndexOf(">"c) - _recMsg.IndexOf("<"c) + 1)
                FirstLine = FirstLine & strPop3Password

                ' The MD5 hash is taken over the Encoding.Default bytes of that text and written
                ' as 32 lowercase hex digits, two per byte with the "x2" format, which is the form
                ' the APOP command carries after the account name.
                Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
                Dim SourceB As Byte() = System.Text.Encoding.Default.GetBytes(FirstLine)
                Dim DestB As Byte() = md5.ComputeHash(SourceB)

                Dim sb As New System.Text.StringBuilder()
                For Each b As Byte In DestB
                    sb.Append(b.ToString("x2"))
                Next
                rstr = sb.ToString().ToLower()

                'APOP コマンドを送信
                SendData("APOP " & strPop3Account & " " & rstr & vbCrLf)

                '+OK応答
                ReceiveData()

                ' A rejected APOP ends like a failed PASS: QUIT, read the reply, close the client
                ' and return 101.
                If Not _recMsg.StartsWith("+OK") Then
                    '受信処理
                    SendData("QUIT" & vbCrLf)
                    '+OK応答
                    ReceiveData()
                    tmpClient.Close()
                    getMail = 101 ' メールサーバに接続できません。
                    GoTo errexit
                End If
            End If

            'Step2 UIDLコマンドを送る
            If MsgReceiveFlag <> 0 Then     'add 0030
                ' UIDL is only sent when MsgReceiveFlag is non-zero; its multi-line reply is read
                ' in the loop below rather than with ReceiveData, because a listing can span many
                ' reads.
                SendData("UIDL " & vbCrLf)
                '受信処理
                'UIDL OK応答
                strTmp = "" 'add 0030
                tmpReadLine = 0
                ' Each pass reads up to 2049 bytes, since New Byte(2048) allocates indexes 0 to
                ' 2048, keeps exactly the bytes received, and appends them to tmpByte. The loop
                ' ends when the accumulated text contains the CRLF "." CRLF terminator or a read
                ' decodes to an empty string. Only the newest chunk is tested for a leading -ERR,
                ' which returns 104.
                Do

                    Data = New Byte(2048) {}

                    '読み込んだデータの長さ
                    RecvLen = -1

                    '全て読み込む必要は無い
                    RecvLen = _stream.Read(Data, 0, Data.Length)
                    '読み込んだ分だけの配列を作成する
                    bArr = New Byte(RecvLen - 1) {}

                    '配列のコピー
                    Array.Copy(Data, bArr, RecvLen)

                    '受信メッセージを取得する
                    _recMsg = System.Text.Encoding.UTF8.GetString(bArr)

                    '("-ERR UIDL failed")の場合
                    If _recMsg.StartsWith("-ERR") Then
                        ' 「UIDLサポートエラー」
                        SendData("QUIT" & vbCrLf)
                        '+OK応答
                        ReceiveData()
                        tmpClient.Close()
                        getMail = 104
                        GoTo errexit
                    End If

                    ' The first chunk starts a fresh buffer; later chunks grow it with
                    ' Array.Resize and are copied in after the old end. Example: chunks of 2049
                    ' and 300 bytes give a 2349-byte buffer with the second chunk starting at
                    ' offset 2049.
                    If tmpReadLine = 0 Then
                        tmpByte = bArr.Clone
                    Else
                        Dim OldSize As Long = tmpByte.Length
                        '配列の長さを変更する
                        Array.Resize(tmpByte, tmpByte.Length + RecvLen)
                        '追加する部分にコピーする
                        Array.Copy(bArr, 0, tmpByte, OldSize, bArr.Length)
                    End If

                    '受信メッセージを取得する
                    strTmp = System.Text.Encoding.UTF8.GetString(tmpByte)

                    tmpReadLine = tmpReadLine + 1
                Loop Until strTmp.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse _recMsg = ""
                '終了メッセージを受け取ったら、接続を閉じる

                'UIDL（メールのユニーク番号）の読み込み
                If strTmp.StartsWith("+OK") Then

                    'Step3 読み込むメール数　と　読み込みを開始するMailNo(Read Start No.)を取得する
                    Uidl = strTmp '読み込まれたUIDL
                    ' The listing is used only when the accumulated reply begins with +OK;
                    ' otherwise the session ends with QUIT and code 103. A listing equal to tmpMsg
                    ' or empty ends the session with 102 before LastReadMsgNo is called.
                    If Uidl = tmpMsg Or Uidl = "" Then
                        SendData("QUIT" & vbCrLf)
                        '+OK応答
                        ReceiveData()
                        tmpClient.Close()
                        getMail = 102 'メールはありません。
                        GoTo errexit
                    End If

                    '文頭の +OK の削除
                    tmpUidl = strTmp
                    ' tmpUidl drops the status line and the terminator before LastReadMsgNo sees
                    ' it. Substring(tp1 + 1) keeps the LF of the first CRLF: "+OK\r\n1 aa\r\n2
                    ' bb\r\n.\r\n" becomes "\n1 aa\r\n2 bb\r\n.\r\n", and the Replace below then
                    ' leaves "\n1 aa\r\n2 bb\r\n".
                    If tmpUidl.StartsWith("+OK") Then
                        tp1 = tmpUidl.IndexOf(vbCrLf)
                        tmpUidl = tmpUidl.Substring(tp1 + 1)
                    End If

                    'POP3サーバーから複数行にわたるレスポンス(UIDL) の終了直前行にあらわれる終端記号を取り除く
                    tmpUidl = Replace(tmpUidl, vbCrLf & "." & vbCrLf, vbCrLf)

                    '未読メールの最初のNo. - 1を返してもらう
                    rc1 = LastReadMsgNo(rid, tmpUidl)

                    ' rc1 = 5 makes message 6 the first one fetched, while -1 starts from message
                    ' 1; the same rc1 is also subtracted from the STAT count below.
                    If rc1 = -1 Then
                        'すべて未読　または　UIDLがない
                        MsgRecvCount = 1
                    Else
                        '最初の未読メール
                        MsgRecvCount = CInt(rc1 + 1)
                    End If
                Else
                    ' 「UIDLサポートエラー」
                    SendData("QUIT" & vbCrLf)

                    '+OK応答
                    ReceiveData()
                    tmpClient.Close()

                    getMail = 103
                    GoTo errexit
                End If
            Else
                ' Without UIDL every message from 1 to the STAT count is a candidate, and only the
                ' date filter and the subject check decide which ones are stored.
                MsgRecvCount = 1
            End If
            'Step4 メール数を取得するために、STATコマンドを送る
            SendData("STAT" & vbCrLf)

            '+OK応答
            ReceiveData()

            If _recMsg.StartsWith("+OK") Then

                ' STAT replies "+OK count size", and the count is the text from index 4 up to the
                ' last space. For "+OK 12 34567" the last space is at index 6, so Substring(4, 2)
                ' gives "12".
                lngChkNum = CLng(_recMsg.Substring(4, _recMsg.LastIndexOf(" ") - 4))
                If MsgReceiveFlag <> 0 Then
                    tmpAns = lngChkNum - rc1
                End If
                ' An empty mailbox clears the stored UIDs through UidlClear when MsgReceiveFlag is
                ' 1, then quits with 102 before the progress bar is shown.
                If lngChkNum = 0 Then
                    If MsgReceiveFlag = 1 Then
                        UidlClear()
                    End If
                    SendData("QUIT" & vbCrLf)

                    '+OK応答
                    ReceiveData()
                    tmpClient.Close()

                    getMail = 102 'メールはありません。
                    GoTo errexit
                End If

                '-------------------------------------------------------

                'メールを読み込む
                F_Calvibex.ProgressBar1.Visible = True
                ' The bar works in percent, so each message sets Value from its number divided by
                ' the STAT count.
                With F_Calvibex.ProgressBar1
                    .Minimum = 0
                    .Maximum = 100
                End With
            Else
                SendData("QUIT" & vbCrLf)

                '+OK応答
                ReceiveData()
                tmpClient.Close()

                getMail = 103
                GoTo errexit

            End If

            '----------------------str

            For lngBuff = MsgRecvCount To lngChkNum          'upd 0030
                ' Messages are walked by number from the first unread one to the STAT count; if
                ' the start lies beyond the count the body never runs, every counter stays 0, and
                ' the summary reports no unread mail.
                lngMailNo = lngBuff
                If lngMailNo > lngChkNum Then       'add 0030
                    Exit For
                End If

                ' DoEvents lets the stop button's handler run between messages; StopFlag is then
                ' tested before any command for this message is sent, and a stop ends the session
                ' with QUIT.
                System.Windows.Forms.Application.DoEvents()
                CheckSubFlag = 0    'チェック結果フラグクリア

                If StopFlag = 1 Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tmpClient.Close()
                    Exit For
                End If

                'ファイルIDを採番
                strFID = Now.ToString("yyyyMMddHHmmss") & CStr(lngMailNo) & "_"

                '-------------------------------
                F_Calvibex.ProgressBar1.Value = CInt(lngMailNo / lngChkNum * 100)
                ' strFID, set just above, is the current time to the second in yyyyMMddHHmmss form
                ' followed by the message number and an underscore, so message 7 gets the 14
                ' timestamp digits and then "7_"; two runs in the same second produce the same ID
                ' for the same number.
                F_Calvibex.lblState.Text = "メール受信処理中  " & CStr(lngMailNo) & "/" & CStr(lngChkNum)

                'No.5 メールのヘッダーを読む ----------------------------------------
                tmpReadLine = 0

                'TOP n 0 ヘッダーを読む
                SendData("TOP " & lngMailNo.ToString() & " 0" & vbCrLf)

                ' TOP n 0 asks for the header lines only, so the date and subject can be checked
                ' before the full message is downloaded with RETR.
                strTmp = ""

                ' Same accumulation as the UIDL read, with two differences: an exception from Read
                ' leaves the loop quietly with whatever was collected, and an -ERR chunk ends the
                ' session with 104.
                Do

                    Data = New Byte(2048) {}

                    '読み込んだデータの長さ
                    RecvLen = -1

                    '全て読み込む必要は無い
                    Try
                        ' Read returns as soon as some data has arrived, not when the reply is
                        ' complete, which is why one header may take several passes.
                        RecvLen = _stream.Read(Data, 0, Data.Length)
                    Catch ex As Exception
                        Exit Do
                    End Try

                    '読み込んだ分だけの配列を作成する
                    bArr = New Byte(RecvLen - 1) {}

                    '配列のコピー
                    Array.Copy(Data, bArr, RecvLen)

                    '受信メッセージを取得する
                    _recMsg = System.Text.Encoding.UTF8.GetString(bArr)

                    '-ERR取得処理
                    If _recMsg.StartsWith("-ERR") Then
                        SendData("QUIT" & vbCrLf)

                        '+OK応答
                        ReceiveData()
                        tmpClient.Close()

                        getMail = 104 '処理中にエラー

                        GoTo errexit
                    End If

                    If tmpReadLine = 0 Then
                        tmpByte = bArr.Clone
                    Else
                        Dim OldSize As Long = tmpByte.Length
                        '配列の長さを変更する
                        Array.Resize(tmpByte, tmpByte.Length + RecvLen)
                        '追加する部分にコピーする
                        Array.Copy(bArr, 0, tmpByte, OldSize, bArr.Length)
                    End If

                    '受信メッセージを取得する
                    strTmp = System.Text.Encoding.UTF8.GetString(tmpByte)

                    tmpReadLine = tmpReadLine + 1

                Loop Until strTmp.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse _recMsg = ""

                ' tmpHeader keeps the header with the terminator line removed, and tmpHeaderLow a
                ' lower-case copy of it; both stay in module fields for the header helpers and for
                ' TableMode 3, which stores this header text.
                tmpHeader = Replace(strTmp, vbCrLf & "." & vbCrLf, vbCrLf)

                tmpHeaderLow = tmpHeader.ToLower()
                Try

                    ' In collection mode the header date decides whether the message falls in the
                    ' dtDT1 to dtDT2 window. An earlier message is skipped with Continue For,
                    ' quitting first only when it is the last number. If CDate cannot parse what
                    ' getDate returns, the empty Catch swallows the exception and the message is
                    ' processed as if it were in range.
                    If ConnMode = 1 Then
                        strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower())

                        If DateTime.Compare(CDate(strHeaderDate), dtDT1) = -1 Then
                            If lngMailNo = lngChkNum Then
                                SendData("QUIT" & vbCrLf)

                                '+OK応答
                                ReceiveData()
                                tmpClient.Close()
                            End If
                            Continue For
                        End If
                        ' Messages are read in server order. The first one dated after dtDT2 ends
                        ' the whole loop, so later-numbered messages inside the range are not read
                        ' in this run; it and the messages after it stay unread.
                        If DateTime.Compare(CDate(strHeaderDate), dtDT2) = 1 Then
                            cancelFlag = 1
                            SendData("QUIT" & vbCrLf)

                            '+OK応答
                            ReceiveData()
                            tmpClient.Close()
                            Exit For
                        End If
                    End If
                Catch ex As Exception
                End Try

                'ヘッダーから
                strHeaderSubject = getHeaderSubject()

                ' TmpString keeps the header alone; it is what TableMode 3 passes to setTextData,
                ' while modes 1 and 2 use the decoded body in TmpMessage.
                TmpString = tmpHeader

                ' _recMsg still holds the last chunk read for TOP; a leading -ERR there ends the
                ' session with 104.
                If _recMsg.StartsWith("-ERR") Then
                    SendData("QUIT" & vbCrLf)
                    '+OK応答
                    ReceiveData()
                    tmpClient.Close()
                    getMail = 104 '処理中にエラー
                    GoTo errexit
                End If

                'Step7 件名チェック
                rc3 = 0
                ' A checkSubject result of -1 rejects the message: it is not fetched, stored,
                ' deleted, listed or logged, and QUIT is only sent when it was the last number.
                ' Any other value goes on to LIST and RETR.
                CheckSubFlag = checkSubject(strHeaderSubject)     'ヘッダーのSubjectのチェック
                Select Case CheckSubFlag
                    Case -1

                        If lngMailNo = lngChkNum Then
                            SendData("QUIT" & vbCrLf)

                            '+OK応答
                            ReceiveData()
                            tmpClient.Close()
                        End If

                    Case Else

                        tmpObj = 0
                        ' sOK marks that the current message was stored; DELE below is only sent
                        ' when it is 1, so a failed store keeps the message on the server.
                        sOK = 0 'add 0030

                        '件名チェックOK

                        'メール容量をチェックする
                        'LIST n メールのデータサイズを取り出す
                        SendData("LIST " & lngMailNo.ToString() & vbCrLf)

                        ReceiveData()

                        If _recMsg.StartsWith("+OK") Then
                            bLen = 0
                            ' The LIST reply "+OK n size" is cut after the number. Str adds a
                            ' leading space, so for message 7 it gives " 7", Mid starts at 2 + 5 =
                            ' 7, and "+OK 7 2345" yields "2345", which Val turns into 2345,
                            ' stopping at the CR.
                            bLen = CInt(Val(Mid(_recMsg, Str(lngMailNo).Length + 5)))
                        Else
                            ' A failed LIST skips the message without fetching or logging it,
                            ' quitting first only when it is the last number.
                            If lngMailNo = lngChkNum Then
                                SendData("QUIT" & vbCrLf)

                                '+OK応答
                                ReceiveData()
                                tmpClient.Close()
                            End If
                            Continue For
                        End If

                        'Step5  メールを取り出す
                        tmpReadLine = 0

                        SendData("RETR " & lngMailNo.ToString() & vbCrLf)

                        strTmp = ""

                        ' RETR is read with a 65537-byte buffer. A Read exception is swallowed and
                        ' leaves RecvLen at -1, which ends the loop; a zero-byte read or a stream
                        ' that can no longer be read ends it as well, and the check after the loop
                        ' turns these into 107, closing the client without QUIT.
                        Do

                            Data = New Byte(65536) {}

                            '読み込んだデータの長さ
                            RecvLen = -1

                            Try
                                RecvLen = _stream.Read(Data, 0, Data.Length)

                                '読み込んだ分だけの配列を作成する
                                bArr = New Byte(RecvLen - 1) {}

                                '配列のコピー
                                Array.Copy(Data, bArr, RecvLen)

                                '受信メッセージを取得する
                                _recMsg = System.Text.Encoding.UTF8.GetString(bArr)

                                '-ERR取得処理
                                If _recMsg.StartsWith("-ERR") Then
                                    SendData("QUIT" & vbCrLf)

                                    '+OK応答
                                    ReceiveData()
                                    tmpClient.Close()

                                    getMail = 107 ' メールの受信データが読めませんでした。

                                    GoTo errexit
                                End If

                                If tmpReadLine = 0 Then
                                    tmpByte = bArr.Clone
                                Else
                                    Dim OldSize As Long = tmpByte.Length
                                    '配列の長さを変更する
                                    Array.Resize(tmpByte, tmpByte.Length + RecvLen)
                                    '追加する部分にコピーする
                                    Array.Copy(bArr, 0, tmpByte, OldSize, bArr.Length)
                                End If

                                '受信メッセージを取得する
                                strTmp = System.Text.Encoding.UTF8.GetString(tmpByte)

                                tmpReadLine = tmpReadLine + 1
                            Catch ex As Exception
                            End Try

                        Loop Until strTmp.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse _stream.CanRead = False OrElse RecvLen <= 0

                        If RecvLen <= 0 Then
                            tmpClient.Close()
                            getMail = 107 ' メールの受信データが読めませんでした。
                            GoTo errexit
                        End If

                        ' A -ERR left in _recMsg after the loop returns -105 here, after QUIT has
                        ' been sent and answered.
                        If _recMsg.StartsWith("-ERR") Then
                            SendData("QUIT" & vbCrLf)
                            ReceiveData()
                            tmpClient.Close()
                            getMail = -105
                            GoTo errexit
                        End If

                        ' The whole message was first decoded as UTF-8 so CheckCharset could read
                        ' its header. For cp932, shift_jis or no declared charset, the raw bytes
                        ' are decoded again with code page 932, the ANSI code page of the Japanese
                        ' Windows the program was written for (Encoding.Default elsewhere).
                        Select Case CheckCharset(strTmp).ToLower()
                            Case "cp932", "shift_jis", ""
                                strTmp = Encoding.GetEncoding(932).GetString(tmpByte)
                        End Select

                        'Mimeヘッダ項目を読み込む
                        ReceiveString = strTmp

                        ' These getters take no arguments, so whatever they read must already be
                        ' in module fields when they run; their results fill the list row and the
                        ' store.
                        strHeaderFrom = getHeaderFrom()         '送信元
                        strHeaderTo = getHeaderTo()             '送信先
                        strHeaderReplyTo = getHeaderReplyTo()   '返信先
                        strHeaderMessageID = getHeaderMessageID() 'メッセージID

                        ' In the plain mode the date is read here from the TOP header; in
                        ' collection mode it was already read for the date filter and is kept.
                        If ConnMode = 0 Then
                            strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower())
                        End If

                        ReceiveString = Replace(ReceiveString, vbCrLf & "." & vbCrLf, vbCrLf)
                        ' The terminator line is removed before AsciiMailSplit, and the result
                        ' becomes TmpMessage, the module field passed to setTextData in modes 1
                        ' and 2.
                        ReceiveString = AsciiMailSplit(ReceiveString, 0)       ' upd 0030

                        TmpMessage = ReceiveString

                        ' An empty body is counted in tmpLog instead of being stored: error mail
                        ' 900 is prepared, ErrorNotification runs when SendErrFlag is set, and no
                        ' list row is added. Because sOK stays 0, delete mode leaves such a
                        ' message on the server.
                        If TmpMessage <> "" Then    'add 0030

                            sOK = 0 'add 0030
                            ' TableMode chooses the store: 1 and 2 store the body and then fill
                            ' the first sub table, but only when the main insert returned 0; 3
                            ' stores the header text through AddNewMsgData; 4 collates with
                            ' CollateMailData, or with CollateMailData2 for CollateType 2 and
                            ' above, without calling setTextData first. Every mode ends alike: 0
                            ' sets sOK and counts tmpOK, anything else goes to addMailLog, to
                            ' setErrMail when SendErrFlag is set, and into tmpNG.
                            Select Case TableMode
                                Case 1, 2
                                    'Step9----------------------------------------------------------------------------------------------------------------
                                    setTextData(TmpMessage)
                                    rc3 = addNewData()
                                    If subTableFlag = -1 And rc3 = 0 Then   'add 0033
                                        rc3 = SubTable1.setSubTableData()
                                    End If

                                    If AutoNumFlag = 1 Then 'AutoNumberエラーを返す
                                        rc3 = -100
                                        AutoNumFlag = 0
                                    End If
                                    If rc3 = 0 Then
                                        sOK = 1
                                        tmpOK = tmpOK + 1
                                    Else
                                        Call addMailLog(rc3)
                                        If SendErrFlag = True Then  'add 0030
                                            Call setErrMail(rc3)
                                        End If
                                        tmpNG = tmpNG + 1
                                    End If

                                Case 3
                                    'Step9----------------------------------------------------------------------------------------------------------------
                                    setTextData(TmpString)
                                    rc3 = AddNewMsgData()
                                    If AutoNumFlag = 1 Then 'AutoNumberエラーを返す
                                        rc3 = -100
                                        AutoNumFlag = 0
                                    End If
                                    If rc3 = 0 Then
                                        sOK = 1
                                        tmpOK = tmpOK + 1
                                    Else
                                        Call addMailLog(rc3)
                                        If SendErrFlag = True Then  'add 0030
                                            Call setErrMail(rc3)
                                        End If
                                        tmpNG = tmpNG + 1
                                    End If
                                Case 4
                                    If CollateType < 2 Then
                                        rc3 = CollateMailData()
                                    Else
                                        rc3 = CollateMailData2()
                                    End If
                                    If AutoNumFlag = 1 Then 'AutoNumberエラーを返す
                                        rc3 = -100
                                        AutoNumFlag = 0
                                    End If
                                    If rc3 = 0 Then
                                        sOK = 1
                                        tmpOK = tmpOK + 1
                                    Else
                                        Call addMailLog(rc3)
                                        If SendErrFlag = True Then  'add 0030
                                            Call setErrMail(rc3)
                                        End If
                                        tmpNG = tmpNG + 1
                                    End If
                            End Select
                            ' A TableMode outside 1 to 4 stores nothing; rc3 keeps the 0 set
                            ' before the subject check, so the row shows no error code while
                            ' nothing is counted and nothing is deleted.
                            If rc3 = 0 Then
                                strErrorCode = ""
                            Else
                                strErrorCode = rc3.ToString
                            End If

                            ' Each row has ten columns: number, error code, sender, subject, date,
                            ' strHeaderType, size and recipient, then zero-padded copies of number
                            ' and size whose text order matches numeric order, such as "00000007"
                            ' and "0000002345".
                            Dim lvwArray(9) As String
                            lvwArray(0) = CStr(lngMailNo)
                            lvwArray(1) = strErrorCode      '受信結果
                            lvwArray(2) = strHeaderFrom     '送信元
                            lvwArray(3) = strHeaderSubject  '件名
                            lvwArray(4) = strHeaderDate    '受信日時
                            lvwArray(5) = strHeaderType     '添付ファイル
                            lvwArray(6) = CStr(bLen)       'メール容量
                            lvwArray(7) = strHeaderTo      '送信先
                            lvwArray(8) = lngMailNo.ToString.PadLeft(8, "0"c)
                            lvwArray(9) = bLen.ToString.PadLeft(10, "0"c)
                            F_Calvibex.ReceiveMailList.Items.Add(New ListViewItem(lvwArray))
                            ' The new row is scrolled into view so the latest message stays
                            ' visible while the loop runs.
                            Dim idx As Integer = F_Calvibex.ReceiveMailList.Items.Count - 1
                            F_Calvibex.ReceiveMailList.EnsureVisible(idx)
                        Else
                            '本文がない場合
                            strErrorCode = "900"
                            Call setErrMail(900)   'add 0030
                            If SendErrFlag = True Then  'add 0030
                                Call ErrorNotification()
                            End If
                            tmpLog = tmpLog + 1
                        End If

                        ' delMale 0 leaves every message on the server; 1 deletes only messages
                        ' stored with result 0. DELE only marks a message, and a POP3 server
                        ' removes marked messages when the session ends with QUIT, so a session
                        ' that drops without QUIT keeps them. A rejected DELE stops the run with
                        ' 103, and other delMale values leave the closing to the check after the
                        ' loop.
                        Select Case delMale
                            Case 0  'そのまま
                                If lngMailNo = lngChkNum Then
                                    SendData("QUIT" & vbCrLf)

                                    '+OK応答
                                    ReceiveData()
                                    tmpClient.Close()
                                End If
                            Case 1
                                ' TmpMessage is cleared in delete mode, so the body of this
                                ' message does not stay in the module field once it has been
                                ' handled.
                                TmpMessage = ""     'add 0030

                                If sOK = 1 Then 'upd 0030
                                    'メール削除　DELE n
                                    SendData("DELE " & lngMailNo.ToString & vbCrLf)

                                    'サーバーからの受信処理
                                    ReceiveData()

                                    If _recMsg.StartsWith("-ERR") Then
                                        SendData("QUIT" & vbCrLf)

                                        '+OK応答
                                        ReceiveData()
                                        tmpClient.Close()

                                        getMail = 103 ' メールの削除に失敗しました。
                                        GoTo errexit
                                    End If
                                    tmpDel = tmpDel + 1
                                    If lngMailNo = lngChkNum Then
                                        SendData("QUIT" & vbCrLf)

                                        '+OK応答
                                        ReceiveData()
                                        tmpClient.Close()
                                    End If
                                    TmpMessage = ""     'add 0030
                                End If

                                ' On the last number the session is closed here and the form's
                                ' timer, progress bar and status text are reset.
                                If lngMailNo = lngChkNum Then
                                    SendData("QUIT" & vbCrLf)
                                    ReceiveData()
                                    tmpClient.Close()
                                    F_Calvibex.Timer1.Enabled = False
                                    F_Calvibex.ProgressBar1.Value = 0
                                    F_Calvibex.ProgressBar1.Visible = False
                                    If TableMode = 4 And i > 0 Then
                                        F_Calvibex.lblState.Text = "照合処理待機中"
                                    Else
                                        F_Calvibex.lblState.Text = "処理終了"
                                    End If
                                End If
                        End Select 'add 0030

                        ReceiveString = "" 'add 0030
                        ' Each message that passed the subject check and LIST is logged with its
                        ' LIST size, whether it was stored, failed or had an empty body.
                        addReceiveMailLog(bLen) 'add 0030

                        ' A stop requested while this message was handled is acted on only after
                        ' it has been stored, listed and logged, and the session then ends with
                        ' QUIT.
                        If StopFlag = 1 Then '[強制停止]ボタンがクリックされた
                            SendData("QUIT" & vbCrLf)
                            ReceiveData()
                            tmpClient.Close()
                            Exit For
                        End If
                End Select

            Next lngBuff         'upd 0030

            ' Sends QUIT for any path that leaves the loop while the connection is still open;
            ' tmpClient.Client is tested first so a client already closed inside the loop is not
            ' used again.
            If tmpClient.Client IsNot Nothing AndAlso tmpClient.Connected Then
                SendData("QUIT" & vbCrLf)
                ReceiveData()
                tmpClient.Close()
            End If

            ' UIDs are saved only when UIDL was used and no message was counted as body-less. A
            ' single tmpLog entry keeps the stored position unchanged, so the next run starts from
            ' the same place. After a cancel, a stop or the end of a date range, lngMailNo - 1 is
            ' passed: stopping while on message 7 passes 6.
            If tmpLog = 0 AndAlso MsgReceiveFlag = 1 Then
                If cancelFlag = 0 And StopFlag = 0 Then
                    UidlCopy(rid, 0)
                Else
                    UidlCopy(rid, lngMailNo - 1)
                End If
            End If

            ' ReceiveString2 is shown in a message box only when autoConnectMode is 0; otherwise
            ' it can only reach the caller through the result text built below.
            If ReceiveString2 <> "" And autoConnectMode = 0 Then
                MessageBox.Show(ReceiveString2, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If

            ' After a stop the user is told at once and the progress bar and status are reset; the
            ' final status text at the end replaces this one.
            If StopFlag = 1 Then
                MessageBox.Show("受信処理を中止しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                F_Calvibex.ProgressBar1.Minimum = 0
                F_Calvibex.ProgressBar1.Value = 0
                F_Calvibex.ProgressBar1.Visible = False
                F_Calvibex.lblState.Text = "処理を中止しました。"
            End If
            '----------------ssl
        Else

            ' RecvStr plays the part _recMsg plays in the plain branch: it holds the latest reply
            ' text for the +OK and -ERR tests.
            Dim RecvStr As String
            Dim bytes As Byte() = Nothing
            Dim iBuff As Short

            Try
                ' The SSL branch accepts port 995 only; any other port, like a failed connect or
                ' TLS handshake, returns 100. The server certificate is passed to
                ' ValidateServerCertificate, and AuthenticateAsClient is given strPOP3ServerName
                ' as the target host.
                If POP3PortNum = 995 Then
                    tmpClient.Connect(strPOP3ServerName, POP3PortNum)
                    _stream = tmpClient.GetStream

                    'SSL/TLSを利用し、メールを受信
                    _sslstream = New SslStream(_stream, False, AddressOf ValidateServerCertificate, Nothing)

                    _sslstream.AuthenticateAsClient(strPOP3ServerName)
                Else
                    getMail = 100
                    GoTo errexit
                End If
            Catch ex As Exception
                getMail = 100
                GoTo errexit
            End Try

            '+OK応答
            RecvStr = ReadMessage(_sslstream)

            'USER コマンドを送信
            bytes = Encoding.UTF8.GetBytes("USER " & strPop3Account & vbCrLf)

            ' The SSL session always logs in with USER and PASS and does not consult Apop. Each
            ' command is encoded as UTF-8, written and flushed before ReadMessage waits for the
            ' single-line reply.
            _sslstream.Write(bytes)
            _sslstream.Flush()

            '+OK応答
            RecvStr = ReadMessage(_sslstream)

            ' A rejected USER or PASS ends with QUIT, closes the SslStream and then the client,
            ' and returns 101.
            If RecvStr.StartsWith("+OK") Then

                'PASS コマンドを送信
                bytes = Encoding.UTF8.GetBytes("PASS " & strPop3Password & vbCrLf)
                _sslstream.Write(bytes)
                _sslstream.Flush()

                '+OK応答
                RecvStr = ReadMessage(_sslstream)

                If Not RecvStr.StartsWith("+OK") Then
                    '受信処理
                    bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(bytes)
                    _sslstream.Flush()
                    RecvStr = ReadMessage(_sslstream)
                    _sslstream.Close()
                    tmpClient.Close()
                    getMail = 101 ' メールサーバに接続できません。
                    GoTo errexit
                End If
            Else
                '+ERR応答
                bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                _sslstream.Write(bytes)
                _sslstream.Flush()
                RecvStr = ReadMessage(_sslstream)
                _sslstream.Close()
                tmpClient.Close()
                getMail = 101 ' メールサーバに接続できません。
                GoTo errexit
            End If

            'Step2 UIDLコマンドを送る
            If MsgReceiveFlag <> 0 Then
                ' UIDL is read over _sslstream with the same accumulation as the plain branch; the
                ' loop ends on the terminator or when a chunk decodes to an empty string, and an
                ' -ERR chunk ends the session with 104.
                bytes = Encoding.UTF8.GetBytes("UIDL " & vbCrLf)
                _sslstream.Write(bytes)
                _sslstream.Flush()

                'Serverからのレスポンスデータを取得し、終端を確認する
                strTmp = ""
                tmpReadLine = 0
                Do

                    Data = New Byte(2048) {}

                    '読み込んだデータの長さ
                    RecvLen = -1

                    '全て読み込む必要は無い
                    RecvLen = _sslstream.Read(Data, 0, Data.Length)
                    '読み込んだ分だけの配列を作成する
                    bArr = New Byte(RecvLen - 1) {}

                    '配列のコピー
                    Array.Copy(Data, bArr, RecvLen)

                    '受信メッセージを取得する
                    RecvStr = System.Text.Encoding.UTF8.GetString(bArr)

                    '("-ERR UIDL failed")の場合
                    If RecvStr.StartsWith("-ERR") Then
                        ' 「UIDLサポートエラー」
                        bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                        _sslstream.Write(bytes)
                        _sslstream.Flush()
                        RecvStr = ReadMessage(_sslstream)
                        _sslstream.Close()
                        tmpClient.Close()
                        getMail = 104
                        GoTo errexit
                    End If

                    If tmpReadLine = 0 Then
                        tmpByte = bArr.Clone
                    Else
                        Dim OldSize As Long = tmpByte.Length

                        '配列の長さを変更する
                        Array.Resize(tmpByte, tmpByte.Length + RecvLen)

                        '追加する部分にコピーする
                        Array.Copy(bArr, 0, tmpByte, OldSize, bArr.Length)
                    End If

                    '受信メッセージを取得する
                    strTmp = System.Text.Encoding.UTF8.GetString(tmpByte)

                    tmpReadLine = tmpReadLine + 1
                Loop Until strTmp.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse
                            RecvStr = ""
                '終了メッセージを受け取ったら、接続を閉じる

                'UIDL（メールのユニーク番号）の読み込み
                If strTmp.StartsWith("+OK") Then

                    'Step3 読み込むメール数　と　読み込みを開始するMailNo(Read Start No.)を取得する
                    Uidl = strTmp '読み込まれたUIDL
                    If Uidl = tmpMsg Or Uidl = "" Then
                        ' An empty listing ends the session with QUIT and 102 before LastReadMsgNo
                        ' is called.
                        bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                        _sslstream.Write(bytes)
                        _sslstream.Flush()
                        RecvStr = ReadMessage(_sslstream)
                        _sslstream.Close()
                        tmpClient.Close()

                        getMail = 102 'メールはありません。
                        GoTo errexit
                    End If

                    '文頭の +OK の削除
                    tmpUidl = strTmp
                    ' The status line and terminator are removed exactly as in the plain branch,
                    ' so LastReadMsgNo receives the same form of listing whichever branch ran.
                    If tmpUidl.StartsWith("+OK") Then
                        tp1 = tmpUidl.IndexOf(vbCrLf)
                        tmpUidl = tmpUidl.Substring(tp1 + 1)
                    End If

                    'POP3サーバーから複数行にわたるレスポンス(UIDL) の終了直前行にあらわれる終端記号を取り除く
                    tmpUidl = Replace(tmpUidl, vbCrLf & "." & vbCrLf, vbCrLf)

                    '未読メールの最初のNo. - 1を返してもらう
                    rc1 = LastReadMsgNo(rid, tmpUidl)

                    ' The start number follows rc1 as in the plain branch: -1 starts at 1, any
                    ' other value one past it.
                    If rc1 = -1 Then
                        'すべて未読　または　UIDLがない
                        MsgRecvCount = 1
                    Else
                        '最初の未読メール
                        MsgRecvCount = CInt(rc1 + 1)
                    End If
                Else
                    ' 「UIDLサポートエラー」
                    bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(bytes)
                    _sslstream.Flush()
                    RecvStr = ReadMessage(_sslstream)
                    _sslstream.Close()
                    tmpClient.Close()

                    getMail = 103
                    GoTo errexit
                End If
            Else
                MsgRecvCount = 1
            End If
            'Step4 メール数を取得するために、STATコマンドを送る
            bytes = Encoding.UTF8.GetBytes("STAT" & vbCrLf)
            _sslstream.Write(bytes)
            _sslstream.Flush()

            '+OK応答
            RecvStr = ReadMessage(_sslstream)

            If RecvStr.StartsWith("+OK") Then

                ' The count is cut from the reply as in the plain branch, for example "+OK 3 1200"
                ' gives "3"; a zero count clears the stored UIDs when MsgReceiveFlag is 1 and
                ' returns 102.
                lngChkNum = CLng(RecvStr.Substring(4, RecvStr.LastIndexOf(" ") - 4))

                If MsgReceiveFlag <> 0 Then
                    tmpAns = lngChkNum - rc1
                End If
                If lngChkNum = 0 Then
                    'add 0034 str
                    If MsgReceiveFlag = 1 Then
                        UidlClear()
                    End If
                    'add 0034 end
                    bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(bytes)
                    _sslstream.Flush()
                    RecvStr = ReadMessage(_sslstream)
                    _sslstream.Close()
                    tmpClient.Close()

                    getMail = 102 'メールはありません。
                    GoTo errexit
                End If

                '-------------------------------------------------------

                'メールを読み込む
                F_Calvibex.ProgressBar1.Visible = True
                With F_Calvibex.ProgressBar1
                    .Minimum = 0
                    .Maximum = 100
                End With
            Else
                bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                _sslstream.Write(bytes)
                _sslstream.Flush()
                RecvStr = ReadMessage(_sslstream)
                _sslstream.Close()
                tmpClient.Close()
                getMail = 103
                GoTo errexit
            End If

            '----------------------str

            For iBuff = MsgRecvCount To lngChkNum          'upd 0030
                lngMailNo = iBuff

                ' As in the plain loop, DoEvents gives the stop button a chance to set StopFlag
                ' before the next command is written.
                System.Windows.Forms.Application.DoEvents()
                CheckSubFlag = 0

                ' A stop ends the SSL session with QUIT, waits for its reply, and closes the
                ' SslStream before the client.
                If StopFlag = 1 Then
                    bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(bytes)
                    _sslstream.Flush()

                    '+OK応答
                    RecvStr = ReadMessage(_sslstream)

                    _sslstream.Close()
                    tmpClient.Close()
                    Exit For
                End If

                'ファイルIDを採番
                strFID = Now.ToString("yyyyMMddHHmmss") & CStr(lngMailNo) & "_"

                '-------------------------------
                F_Calvibex.ProgressBar1.Value = CInt((lngMailNo / lngChkNum) * 100)

                ' CInt rounds half to even: message 3 of 8 is 37.5 percent and shows 38, while
                ' message 1 of 8 is 12.5 and shows 12.
                F_Calvibex.lblState.Text = "メール受信処理中  " & CStr(lngMailNo) & "/" & CStr(lngChkNum)

                'No.5 メールのヘッダーを読む ----------------------------------------

                'TOP n 0 ヘッダーを読む
                bytes = Encoding.UTF8.GetBytes("TOP " & lngMailNo.ToString() & " 0" & vbCrLf)
                ' The header request goes out on the SSL stream and its reply is collected below
                ' in 2049-byte reads.
                _sslstream.Write(bytes)
                _sslstream.Flush()

                strTmp = ""
                tmpReadLine = 0

                ' The header accumulates until the terminator arrives or a chunk decodes to an
                ' empty string; an -ERR chunk ends the session with 104.
                Do

                    Data = New Byte(2048) {}

                    '読み込んだデータの長さ
                    RecvLen = -1

                    '全て読み込む必要は無い
                    RecvLen = _sslstream.Read(Data, 0, Data.Length)

                    '読み込んだ分だけの配列を作成する
                    bArr = New Byte(RecvLen - 1) {}

                    '配列のコピー
                    Array.Copy(Data, bArr, RecvLen)

                    '受信メッセージを取得する
                    RecvStr = System.Text.Encoding.UTF8.GetString(bArr)

                    '-ERR取得処理
                    If RecvStr.StartsWith("-ERR") Then
                        bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                        _sslstream.Write(bytes)
                        _sslstream.Flush()
                        RecvStr = ReadMessage(_sslstream)
                        _sslstream.Close()
                        tmpClient.Close()

                        getMail = 104 '処理中にエラー

                        GoTo errexit
                    End If

                    If tmpReadLine = 0 Then
                        tmpByte = bArr.Clone
                    Else
                        Dim OldSize As Long = tmpByte.Length

                        '配列の長さを変更する
                        Array.Resize(tmpByte, tmpByte.Length + RecvLen)

                        '追加する部分にコピーする
                        Array.Copy(bArr, 0, tmpByte, OldSize, bArr.Length)
                    End If

                    '受信メッセージを取得する
                    strTmp = System.Text.Encoding.UTF8.GetString(tmpByte)

                    tmpReadLine = tmpReadLine + 1

                Loop Until strTmp.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse
                        RecvStr = ""

                tmpHeader = Replace(strTmp, vbCrLf & "." & vbCrLf, vbCrLf)

                tmpHeaderLow = tmpHeader.ToLower()
                ' The date window works as in the plain branch: earlier messages are skipped, a
                ' later one sets cancelFlag and ends the loop, and an unparsable date is ignored
                ' by the empty Catch.
                Try
                    If ConnMode = 1 Then
                        strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower())

                        If DateTime.Compare(CDate(strHeaderDate), dtDT1) = -1 Then
                            If lngMailNo = lngChkNum Then
                                bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                                _sslstream.Write(bytes)
                                _sslstream.Flush()
                                RecvStr = ReadMessage(_sslstream)
                                _sslstream.Close()
                                tmpClient.Close()
                            End If
                            Continue For
                        End If
                        If DateTime.Compare(CDate(strHeaderDate), dtDT2) = 1 Then
                            cancelFlag = 1
                            bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                            _sslstream.Write(bytes)
                            _sslstream.Flush()
                            RecvStr = ReadMessage(_sslstream)
                            _sslstream.Close()
                            tmpClient.Close()
                            Exit For
                        End If

                    End If

                Catch ex As Exception

                End Try

                'ヘッダーから
                strHeaderSubject = getHeaderSubject()

                TmpString = tmpHeader

                ' RecvStr holds the last TOP chunk; a leading -ERR there quits and returns 104.
                If RecvStr.StartsWith("-ERR") Then
                    bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(bytes)
                    _sslstream.Flush()
                    RecvStr = ReadMessage(_sslstream)
                    _sslstream.Close()
                    tmpClient.Close()
                    getMail = 104 '処理中にエラー
                    GoTo errexit
                End If

                'Step7 件名チェック
                rc3 = 0

                ' A -1 from checkSubject again skips the message without LIST, RETR, storing or
                ' logging.
                CheckSubFlag = checkSubject(strHeaderSubject)

                Select Case CheckSubFlag
                    Case -1

                        If lngMailNo = lngChkNum Then
                            bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                            _sslstream.Write(bytes)
                            _sslstream.Flush()
                            RecvStr = ReadMessage(_sslstream)
                            _sslstream.Close()
                            tmpClient.Close()
                        End If

                    Case Else
                        tmpObj = 0
                        sOK = 0         'add 0030

                        '件名チェックOK

                        'メール容量をチェックする
                        'LIST n メールのデータサイズを取り出す
                        bytes = Encoding.UTF8.GetBytes("LIST " & lngMailNo.ToString() & vbCrLf)
                        _sslstream.Write(bytes)
                        _sslstream.Flush()

                        '+OK応答
                        RecvStr = ReadMessage(_sslstream)

                        If RecvStr.StartsWith("+OK") Then
                            bLen = 0
                            ' For message 12, Str gives " 12", so Mid starts at 8 and "+OK 12 980"
                            ' yields "980"; a reply that is not +OK skips the message.
                            bLen = CInt(Val(Mid(RecvStr, Str(lngMailNo).Length + 5)))
                        Else
                            ' A failed LIST skips the message, quitting first only when it is the
                            ' last number.
                            If lngMailNo = lngChkNum Then
                                bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                                _sslstream.Write(bytes)
                                _sslstream.Flush()
                                RecvStr = ReadMessage(_sslstream)
                                _sslstream.Close()
                                tmpClient.Close()
                            End If
                            Continue For
                        End If

                        'Step5  メールを取り出す
                        strBoundary = "--" & getBoundary()     'add 0030
                        ' getBoundary returning nothing leaves only the "--" prefix. Such messages
                        ' are read with a 2049-byte buffer, multipart ones with a 65537-byte
                        ' buffer. Both loops stop on the CRLF "." CRLF terminator, when _stream
                        ' can no longer be read, or when a read returns nothing.
                        If strBoundary = "--" Then      'add 0030

                            ' This loop tests for the terminator inside and leaves with Exit Do;
                            ' otherwise it repeats while _stream, the network stream under the SSL
                            ' layer, can be read and the last read returned bytes.
                            tmpReadLine = 0

                            'RETR n メールデータを読み込む
                            bytes = Encoding.UTF8.GetBytes("RETR " & lngMailNo.ToString() & vbCrLf)
                            _sslstream.Write(bytes)
                            _sslstream.Flush()

                            strTmp = ""

                            Do

                                Data = New Byte(2048) {}

                                '読み込んだデータの長さ
                                RecvLen = -1

                                ' A zero-byte read gives New Byte(-1), an empty array, so nothing
                                ' is appended and the loop stops on RecvLen.
                                RecvLen = _sslstream.Read(Data, 0, Data.Length)

                                '読み込んだ分だけの配列を作成する
                                bArr = New Byte(RecvLen - 1) {}

                                '配列のコピー
                                Array.Copy(Data, bArr, RecvLen)

                                '受信メッセージを取得する
                                RecvStr = System.Text.Encoding.UTF8.GetString(bArr)

                                '-ERR取得処理
                                If RecvStr.StartsWith("-ERR") Then
                                    bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                                    _sslstream.Write(bytes)
                                    _sslstream.Flush()
                                    RecvStr = ReadMessage(_sslstream)
                                    _sslstream.Close()
                                    tmpClient.Close()

                                    getMail = 107 ' メールの受信データが読めませんでした。

                                    GoTo errexit
                                End If

                                If tmpReadLine = 0 Then
                                    tmpByte = bArr.Clone
                                Else
                                    Dim OldSize As Long = tmpByte.Length

                                    '配列の長さを変更する
                                    Array.Resize(tmpByte, tmpByte.Length + RecvLen)

                                    '追加する部分にコピーする
                                    Array.Copy(bArr, 0, tmpByte, OldSize, bArr.Length)
                                End If

                                ' 受信メッセージを取得する
                                strTmp = System.Text.Encoding.UTF8.GetString(tmpByte)

                                tmpReadLine = tmpReadLine + 1

                                If strTmp.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 Then
                                    Exit Do
                                End If
                            Loop While _stream.CanRead AndAlso RecvLen > 0
                        Else
                            ' The multipart read starts strTmp with a quote character, which the
                            ' first decode of tmpByte replaces.
                            tmpReadLine = 0

                            'RETR n メールデータを読み込む
                            bytes = Encoding.UTF8.GetBytes("RETR " & lngMailNo.ToString() & vbCrLf)
                            _sslstream.Write(bytes)
                            _sslstream.Flush()

                            strTmp = """"

                            Do

                                ' Multipart messages are read in chunks of up to 65537 bytes; the
                                ' loop ends on the terminator, an unreadable _stream, or a read
                                ' returning no bytes.
                                Data = New Byte(65536) {}

                                '読み込んだデータの長さ
                                RecvLen = -1

                                RecvLen = _sslstream.Read(Data, 0, Data.Length)

                                '読み込んだ分だけの配列を作成する
                                bArr = New Byte(RecvLen - 1) {}

                                '配列のコピー
                                Array.Copy(Data, bArr, RecvLen)

                                '受信メッセージを取得する
                                RecvStr = System.Text.Encoding.UTF8.GetString(bArr)

                                '-ERR取得処理
                                If RecvStr.StartsWith("-ERR") Then
                                    bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                                    _sslstream.Write(bytes)
                                    _sslstream.Flush()
                                    RecvStr = ReadMessage(_sslstream)
                                    _sslstream.Close()
                                    tmpClient.Close()

                                    getMail = 107 ' メールの受信データが読めませんでした。

                                    GoTo errexit
                                End If

                                If tmpReadLine = 0 Then
                                    tmpByte = bArr.Clone
                                Else
                                    Dim OldSize As Long = tmpByte.Length

                                    '配列の長さを変更する
                                    Array.Resize(tmpByte, tmpByte.Length + RecvLen)

                                    '追加する部分にコピーする
                                    Array.Copy(bArr, 0, tmpByte, OldSize, bArr.Length)
                                End If

                                ' 受信メッセージを取得する
                                strTmp = System.Text.Encoding.UTF8.GetString(tmpByte)

                                tmpReadLine = tmpReadLine + 1

                            Loop Until strTmp.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse
                                    _stream.CanRead = False OrElse RecvLen <= 0
                        End If
                        ' A last read of zero bytes means the stream ended before the terminator;
                        ' the SslStream and client are closed without QUIT and 107 is returned.
                        If RecvLen <= 0 Then
                            _sslstream.Close()
                            tmpClient.Close()
                            getMail = 107 ' メールの受信データが読めませんでした。
                            GoTo errexit
                        End If
                        ' A -ERR in the last chunk returns 105; QUIT is written and flushed but
                        ' its reply is not read before closing.
                        If RecvStr.StartsWith("-ERR") Then
                            bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                            _sslstream.Write(bytes)
                            _sslstream.Flush()
                            _sslstream.Close()
                            tmpClient.Close()
                            getMail = 105 ' メールの受信データが読めませんでした。
                            GoTo errexit
                        End If

                        ' The charset test and code page 932 re-decode work as in the plain
                        ' branch, on the bytes collected in tmpByte.
                        Select Case CheckCharset(strTmp).ToLower()
                            Case "cp932", "shift_jis", ""
                                strTmp = Encoding.GetEncoding(932).GetString(tmpByte)
                        End Select

                        'Mimeヘッダ項目を読み込む
                        ReceiveString = strTmp

                        strHeaderFrom = getHeaderFrom()         '送信元
                        strHeaderTo = getHeaderTo()             '送信先
                        strHeaderReplyTo = getHeaderReplyTo()   '返信先
                        strHeaderMessageID = getHeaderMessageID() 'メッセージID

                        If ConnMode = 0 Then
                            strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower())
                        End If

                        'Step8-------------------------------------------------------------------
                        ReceiveString = Replace(ReceiveString, vbCrLf & "." & vbCrLf, vbCrLf)
                        ReceiveString = AsciiMailSplit(ReceiveString, 0)       ' change 0030

                        ' When strHeaderChar is set, the split body is used as it is for every
                        ' transfer encoding. When it is empty, a strCharset equal to
                        ' DEFAULT_CHARASET decodes by strTransferEncoding with strHeaderChar, and
                        ' any other charset decodes the same way with "us-ascii".
                        If strHeaderChar <> "" Then
                            Select Case True
                                Case strTransferEncoding = "7bit"
                                    TmpMessage = ReceiveString
                                Case strTransferEncoding = "quoted-printable"
                                    TmpMessage = ReceiveString
                                Case strTransferEncoding = "base64"
                                    TmpMessage = ReceiveString
                                Case Else
                                    TmpMessage = ReceiveString
                            End Select
                        Else
                            If strCharset = DEFAULT_CHARASET Then
                                Select Case strTransferEncoding
                                    Case "7bit"
                                        TmpMessage = ToSjis_Conv(ReceiveString, strHeaderChar)
                                    Case "quoted-printable"
                                        TmpMessage = DecodeQP2(ReceiveString, strHeaderChar)
                                    Case "base64"
                                        ' For base64 the text is cut at the first blank line. With
                                        ' "A: b\r\n\r\nxxxx\r\nyyyy\r\n", InStr finds the blank
                                        ' line at 5, tmpStr keeps 5 characters "A: b\r", tmpStr2
                                        ' starts at 9 and loses its line breaks to "xxxxyyyy", and
                                        ' the converted bytes are placed after a new blank line.
                                        Dim tmpStr As String = Mid(ReceiveString, 1, InStr(ReceiveString, vbCrLf & vbCrLf))
                                        tmpStr2 = Mid(ReceiveString, InStr(ReceiveString, vbCrLf & vbCrLf) + 4)
                                        tmpStr2 = Replace(tmpStr2, vbCrLf, "")
                                        Dim sngStr As String = vbCrLf & vbCrLf
                                        bArr = Base64Decode(tmpStr2)
                                        TmpMessage = tmpStr & sngStr & ToSjis_ConvB(bArr, strHeaderChar) & vbCrLf
                                    Case Else
                                        TmpMessage = ToSjis_Conv(ReceiveString, strHeaderChar)
                                End Select
                            Else
                                Select Case strTransferEncoding
                                    Case "7bit"    'TEXT PLAIN
                                        TmpMessage = ToSjis_Conv(ReceiveString, "us-ascii")   'ascii
                                    Case "quoted-printable"
                                        TmpMessage = DecodeQP2(ReceiveString, "us-ascii")  'ascii
                                    Case "base64"
                                        Dim tmpStr As String = Mid(ReceiveString, 1, InStr(ReceiveString, vbCrLf & vbCrLf))
                                        tmpStr2 = Mid(ReceiveString, InStr(ReceiveString, vbCrLf & vbCrLf) + 4)
                                        tmpStr2 = Replace(tmpStr2, vbCrLf, "")
                                        Dim sngStr As String = vbCrLf & vbCrLf
                                        bArr = Base64Decode(tmpStr2)
                                        TmpMessage = tmpStr & sngStr & ToSjis_ConvB(bArr, "us-ascii") & vbCrLf  'ascii
                                    Case Else
                                        TmpMessage = ToSjis_Conv(ReceiveString, "us-ascii")   'ascii
                                End Select

                            End If
                        End If

                        'メール本文の取得
                        If TmpMessage <> "" Then    'add 0030

                            ' A decoding step that leaves TmpMessage empty takes the 900 path
                            ' below; otherwise storage runs exactly as in the plain branch.
                            sOK = 0                     'add 0030

                            ' Same dispatch as the plain branch: the sub table only follows a
                            ' successful main insert, mode 3 stores the header text, and mode 4
                            ' collates without setTextData.
                            Select Case TableMode
                                Case 1, 2
                                    'Step9----------------------------------------------------------------------------------------------------------------
                                    setTextData(TmpMessage)
                                    rc3 = addNewData()
                                    If subTableFlag = -1 And rc3 = 0 Then   'add 0033
                                        rc3 = SubTable1.setSubTableData()
                                    End If

                                    If AutoNumFlag = 1 Then 'AutoNumberエラーを返す
                                        rc3 = -100
                                        AutoNumFlag = 0
                                    End If
                                    If rc3 = 0 Then
                                        sOK = 1                     'add 0030
                                        tmpOK = tmpOK + 1
                                    Else
                                        Call addMailLog(rc3)
                                        If SendErrFlag = True Then  'add 0030
                                            Call setErrMail(rc3)
                                        End If
                                        tmpNG = tmpNG + 1
                                    End If

                                Case 3
                                    'Step9----------------------------------------------------------------------------------------------------------------
                                    setTextData(TmpString)
                                    rc3 = AddNewMsgData()

                                    If AutoNumFlag = 1 Then 'AutoNumberエラーを返す
                                        rc3 = -100
                                        AutoNumFlag = 0
                                    End If
                                    If rc3 = 0 Then
                                        sOK = 1                     'add 0030
                                        tmpOK = tmpOK + 1
                                    Else
                                        Call addMailLog(rc3)
                                        If SendErrFlag = True Then  'add 0030
                                            Call setErrMail(rc3)
                                        End If
                                        tmpNG = tmpNG + 1
                                    End If
                                Case 4
                                    If CollateType < 2 Then
                                        rc3 = CollateMailData()
                                    Else
                                        rc3 = CollateMailData2()
                                    End If

                                    If AutoNumFlag = 1 Then 'AutoNumberエラーを返す
                                        rc3 = -100
                                        AutoNumFlag = 0
                                    End If
                                    If rc3 = 0 Then
                                        sOK = 1                     'add 0030
                                        tmpOK = tmpOK + 1
                                    Else
                                        Call addMailLog(rc3)
                                        If SendErrFlag = True Then  'add 0030
                                            Call setErrMail(rc3)
                                        End If
                                        tmpNG = tmpNG + 1
                                    End If
                            End Select
                            If rc3 = 0 Then
                                strErrorCode = ""
                            Else
                                strErrorCode = rc3.ToString
                            End If

                            ' Same ten-column row as the plain branch, including the zero-padded
                            ' number and size columns.
                            Dim lvwArray(9) As String
                            lvwArray(0) = CStr(lngMailNo)
                            lvwArray(1) = strErrorCode      '受信結果
                            lvwArray(2) = strHeaderFrom     '送信元
                            lvwArray(3) = strHeaderSubject  '件名
                            lvwArray(4) = strHeaderDate    '受信日時
                            lvwArray(5) = strHeaderType     '添付ファイル
                            lvwArray(6) = CStr(bLen)       'メール容量
                            lvwArray(7) = strHeaderTo      '送信先
                            lvwArray(8) = lngMailNo.ToString.PadLeft(8, "0"c)
                            lvwArray(9) = bLen.ToString.PadLeft(10, "0"c)
                            F_Calvibex.ReceiveMailList.Items.Add(New ListViewItem(lvwArray))
                        Else
                            strErrorCode = "900"
                            Call setErrMail(900)   'add 0030
                            If SendErrFlag = True Then  'add 0030
                                Call ErrorNotification()
                            End If
                            tmpLog = tmpLog + 1
                        End If

                        ' Deletion follows the plain branch; DELE is only sent for a message
                        ' stored with result 0, and a rejected DELE quits with 103.
                        Select Case delMale
                            Case 0  'そのまま
                                If lngMailNo = lngChkNum Then
                                    bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                                    _sslstream.Write(bytes)
                                    _sslstream.Flush()
                                    RecvStr = ReadMessage(_sslstream)
                                    _sslstream.Close()
                                    tmpClient.Close()
                                End If

                            Case 1
                                ' TmpMessage is cleared here as in the plain branch, so the body
                                ' does not stay in the module field after deletion is decided.
                                TmpMessage = "" 'add 0030
                                If sOK = 1 Then 'upd 0030
                                    'メール削除　DELE n
                                    bytes = Encoding.UTF8.GetBytes("DELE " & lngMailNo.ToString() & vbCrLf)
                                    _sslstream.Write(bytes)
                                    _sslstream.Flush()

                                    '+OK応答
                                    RecvStr = ReadMessage(_sslstream)

                                    If RecvStr.StartsWith("-ERR") Then
                                        bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                                        _sslstream.Write(bytes)
                                        _sslstream.Flush()

                                        '+OK応答
                                        RecvStr = ReadMessage(_sslstream)

                                        _sslstream.Close()
                                        tmpClient.Close()

                                        getMail = 103 ' メールの削除に失敗しました。
                                        GoTo errexit
                                    End If

                                    tmpDel = tmpDel + 1

                                    If lngMailNo = lngChkNum Then
                                        Try
                                            bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                                            _sslstream.Write(bytes)
                                            _sslstream.Flush()

                                            '+OK応答
                                            RecvStr = ReadMessage(_sslstream)
                                        Catch ex As Exception
                                        End Try
                                        _sslstream.Close()
                                        tmpClient.Close()
                                    End If

                                    TmpMessage = ""
                                End If

                                If lngMailNo = lngChkNum Then
                                    ' Exceptions from the final QUIT are ignored, so the SslStream
                                    ' and client are still closed and the timer, progress bar and
                                    ' status text are reset.
                                    Try
                                        bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                                        _sslstream.Write(bytes)
                                        _sslstream.Flush()

                                        '+OK応答
                                        RecvStr = ReadMessage(_sslstream)
                                    Catch ex As Exception
                                    End Try
                                    _sslstream.Close()
                                    tmpClient.Close()
                                    F_Calvibex.Timer1.Enabled = False
                                    F_Calvibex.ProgressBar1.Value = 0
                                    F_Calvibex.ProgressBar1.Visible = False
                                    If TableMode = 4 And i > 0 Then
                                        F_Calvibex.lblState.Text = "照合処理待機中"
                                    Else
                                        F_Calvibex.lblState.Text = "処理終了"
                                    End If
                                End If

                        End Select 'add 0030

                        ReceiveString = "" 'add 0030
                        ' Every message that reached RETR is logged with its LIST size, whatever
                        ' its store result.
                        addReceiveMailLog(bLen) 'add 0030

                        ' A stop is acted on only after the current message has been fully
                        ' handled, then the SSL session is ended with QUIT.
                        If StopFlag = 1 Then '[強制停止]ボタンがクリックされた
                            bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                            _sslstream.Write(bytes)
                            _sslstream.Flush()

                            '+OK応答
                            RecvStr = ReadMessage(_sslstream)

                            _sslstream.Close()
                            tmpClient.Close()
                            Exit For
                        End If
                End Select

            Next iBuff

            ' Ends the SSL session for any path that left the loop with the client still
            ' connected.
            If tmpClient.Client IsNot Nothing AndAlso tmpClient.Connected Then
                bytes = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                _sslstream.Write(bytes)
                _sslstream.Flush()
                RecvStr = ReadMessage(_sslstream)
                _sslstream.Close()
                tmpClient.Close()
            End If

            ' As in the non-SSL branch, both cancelFlag and StopFlag are tested here.
            If tmpLog = 0 AndAlso MsgReceiveFlag = 1 Then
                If cancelFlag = 0 And StopFlag = 0 Then
                    UidlCopy(rid, 0)
                Else
                    UidlCopy(rid, lngMailNo - 1)
                End If
            End If

            ' The message box appears only in interactive mode, when autoConnectMode is 0.
            If ReceiveString2 <> "" And autoConnectMode = 0 Then
                MessageBox.Show(ReceiveString2, "PeltaVo", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If

            ' The stop message and UI reset mirror the plain branch; the closing status text below
            ' replaces this one.
            If StopFlag = 1 Then
                MessageBox.Show("受信処理を中止しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                F_Calvibex.ProgressBar1.Minimum = 0
                F_Calvibex.ProgressBar1.Value = 0
                F_Calvibex.ProgressBar1.Visible = False
                F_Calvibex.lblState.Text = "処理を中止しました。"
            End If
        End If
        '----------------ssl End

        '結果メッセージ
        checkMessage = ""
        ' checkMessage collects notes that follow the counts: subject mismatches from tmpSubNG
        ' and, in front of them, body-less messages from tmpLog marked with ※. With tmpLog = 2 and
        ' tmpSubNG = 0 it reads "※2通処理対象外。".
        If tmpSubNG > 0 Then
            checkMessage = CStr(tmpSubNG) & "通Subject不一致。"
        End If
        If tmpLog > 0 Then
            checkMessage = "※" & CStr(tmpLog) & "通処理対象外。" & checkMessage
        End If

        ' The count text depends on whether anything was deleted. With tmpOK = 3, tmpNG = 1 and
        ' tmpDel = 3 it reads "3通正常処理。1通エラー。3通削除。"; without deletions only the stored and error
        ' counts appear, and a positive tmpSeq replaces them with its own count. With nothing
        ' stored, failed or deleted the text is empty.
        If tmpDel > 0 Then
            If tmpOK > 0 Then
                If tmpNG = 0 Then
                    rtnInfo(tmpCount).Result = (CStr(tmpOK) & "通正常処理。" & CStr(tmpDel) & "通削除。").ToCharArray
                Else
                    rtnInfo(tmpCount).Result = (CStr(tmpOK) & "通正常処理。" & CStr(tmpNG) & "通エラー。" & CStr(tmpDel) & "通削除。").ToCharArray
                End If
            Else
                If tmpNG = 0 Then
                    rtnInfo(tmpCount).Result = (CStr(tmpDel) & "通削除。").ToCharArray
                Else
                    rtnInfo(tmpCount).Result = (CStr(tmpNG) & "通エラー。" & CStr(tmpDel) & "通削除。").ToCharArray
                End If
            End If
        ElseIf tmpDel = 0 Then
            If tmpOK > 0 Then
                If tmpSeq > 0 Then
                    rtnInfo(tmpCount).Result = (CStr(tmpSeq) & "通正常処理。").ToCharArray
                Else
                    If tmpNG = 0 Then
                        rtnInfo(tmpCount).Result = (CStr(tmpOK) & "通正常処理。").ToCharArray
                    Else
                        rtnInfo(tmpCount).Result = (CStr(tmpOK) & "通正常処理。" & CStr(tmpNG) & "通エラー。").ToCharArray
                    End If
                End If
            Else
                If tmpSeq > 0 Then
                    rtnInfo(tmpCount).Result = (CStr(tmpSeq) & "通正常処理。").ToCharArray
                Else
                    If tmpNG = 0 Then
                        rtnInfo(tmpCount).Result = ("").ToCharArray
                    Else
                        rtnInfo(tmpCount).Result = (CStr(tmpNG) & "通エラー。").ToCharArray
                    End If
                End If
            End If
        End If

        ' An empty count text with no notes becomes a status line: ReceiveString2 if it holds
        ' text, else the no-mail text when STAT gave 0 or the no-unread text otherwise. For
        ' example, when the date filter or subject check skips every message, all counters stay 0
        ' and lngChkNum is positive, giving the no-unread text. Otherwise the notes are appended
        ' to the trimmed count text.
        If RTrim(New String(rtnInfo(tmpCount).Result)) = "" And checkMessage = "" Then
            If ReceiveString2 = "" Then    'add 0030
                If lngChkNum = 0 Then
                    rtnInfo(tmpCount).Result = ("メールボックスにメールがありません。").ToCharArray
                Else
                    rtnInfo(tmpCount).Result = ("メールボックスに未読メールがありません。").ToCharArray
                End If
            Else
                rtnInfo(tmpCount).Result = ReceiveString2.ToCharArray
            End If
        Else
            rtnInfo(tmpCount).Result = (RTrim(New String(rtnInfo(tmpCount).Result)) & checkMessage).ToCharArray
        End If

        ' The counters are copied into the slot next to the text; tmpLog appears only in the text.
        rtnInfo(tmpCount).rtnOK = tmpOK
        rtnInfo(tmpCount).rtnNG = tmpNG
        rtnInfo(tmpCount).delOK = tmpDel

        ' Any failed store sets rtnCode to -1 and, when SendErrFlag is set, calls
        ' ErrorNotification; rtnCode is left as it was otherwise.
        If tmpNG > 0 Then
            rtnInfo(tmpCount).rtnCode = -1
            If SendErrFlag = True Then  'add 0030
                ErrorNotification()
            End If
        End If

        ' When ModeFlag is 0, at least one message was stored and TrialLevel is 0, state value 1
        ' is written through ClassRegistry and setTrialLimitValue is called; a 0 from it makes
        ' Module7.setLicenseNote run.
        If ModeFlag = 0 And tmpOK > 0 Then
            If TrialLevel = 0 Then
                ClassRegistry.setStateValue(1)
                If ClassRegistry.setTrialLimitValue() = 0 Then
                    Module7.setLicenseNote()
                End If
            End If
        End If

        ' This final UI reset runs only on paths that reach the end; each GoTo errexit skips it
        ' together with the UidlCopy save and the rtnInfo update.
        F_Calvibex.ProgressBar1.Value = 0
        F_Calvibex.ProgressBar1.Visible = False
        ' The closing status text depends only on StopFlag and replaces any status set inside the
        ' loop, including the collation-wait text.
        If StopFlag = 0 Then
            F_Calvibex.lblState.Text = "正常終了"
        Else
            F_Calvibex.lblState.Text = "受信処理を中止しました。"
        End If

' Every early exit lands here with getMail already set to its code; a run that reached the end
' falls through with the 0 assigned at the start.
errexit:
        Return getMail

    End Function

End Module
