' Lists the headers of the mail on a POP3 server in FMailDel.MailHeaderList, and sets up the next
' automatic connection. getMailHeader connects over plain TCP or over SslStream and logs in. If
' MsgReceiveFlag is set, it reads the UIDL list and passes it to LastReadMsgNo to find where to
' resume. It then reads the message count with STAT. For each message it fetches the header with
' TOP, filters on the subject, reads the size with LIST and adds a row. Replies, headers and
' parsed fields pass through module-level variables (_stream, _sslstream, _recMsg, tmpHeader,
' strHeader*), so the helper calls depend on that order. setRASInterval sets Timer1, the next
' connection time and the colour of the status label from rtnInfo.
Imports System.Net.Sockets
Imports System.Text

Partial Module Module_Main

#Region "メール取得(Form1.ReceiveToolStripMenuItem_Click, Module5.LastReadMailNo, setRASInterval)"
    ''' <summary>
    ''' Returns 100 if connecting fails and 101 if login is refused. Returns 102 when there is
    ''' nothing to list, 103 when a UIDL or STAT reply is not +OK, and 104 when a multi-line reply
    ''' starts with -ERR. Returns 0 when the loop ends, when StopFlag stops it, or when a LIST reply
    ''' fails. rid is passed by reference to LastReadMsgNo.
    ''' </summary>
    Public Function getMailHeader(ByRef rid As Short) As Short
        Dim tcp As New TcpClient                                        ' client
        ' Stays 0 unless the UIDL path runs, so it only affects the count and start number when
        ' MsgReceiveFlag is nonzero.
        Dim ToDirNo As Long
        Dim buffresult As String
        Dim buff As Byte()
        Dim buffBack As Byte()
        Dim ct As Short
        Dim ll As Long
        Dim p1 As Integer
        Dim tmpMD5, recMessage As String
        Dim chkVal As Long
        Dim i As Long
        Dim mailSize As Integer

        Dim space As String = ""

        ' Lets pending window messages run before the blocking connect and reads below.
        Application.DoEvents()

        NothingDBFlg = False

        intAutoNumFlag = 0
        lngLinkNumMax = 0

        If blnSslReceive = False Then
            '通常受信

            Try
                ' Any connect or stream exception returns 100 straight away; no QUIT is sent
                ' because no session exists yet.
                tcp.Connect(strPOP3ServerName, POP3PortNum)                         ' TCP connection
                _stream = tcp.GetStream()                                       ' Get connected stream
            Catch e As Exception
                Return 100
            End Try

            ' Reads the server greeting into _recMsg; the APOP branch below takes its timestamp
            ' from this text.
            ReceiveData()
            If Apop = 0 Then
                SendData("USER " + strPop3Account + vbCrLf)
                ReceiveData()
                If _recMsg.StartsWith("+OK") Then
                    SendData("PASS " + strPop3Password + vbCrLf)
                    ReceiveData()
                    If _recMsg.StartsWith("+OK") Then
                        'ok
                    Else
                        SendData("QUIT" & vbCrLf)
                        ReceiveData()
                        tcp.Close()
                        Return 101
                    End If
                Else
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()            ' Receive decode string
                    tcp.Close()              ' Close TCP connection
                    Return 101
                End If
            Else
                ' Cuts the greeting from the first "<" through the first ">", both brackets kept.
                ' For "+OK ready <123.456@host>", "<" is at 10 and ">" at 23, so Substring(10, 14)
                ' gives "<123.456@host>", and the password is appended to it.
                tmpMD5 = (_recMsg.Substring(_recMsg.IndexOf("<"c), _recMsg.IndexOf(">"c) - _recMsg.IndexOf("<"c) + 1))
                tmpMD5 &= strPop3Password

                'MD5CryptoServiceProvider顔化
                Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()

                'byte配列に変換する
                Dim bytes As Byte() = System.Text.Encoding.Default.GetBytes(tmpMD5)

                'ハッシュ値を計算する
                Dim bytesAfterTrans As Byte() = md5.ComputeHash(bytes)

                Dim result As New System.Text.StringBuilder()

                ' Each byte becomes two lowercase hex digits, so the 16-byte MD5 gives the
                ' 32-character digest that APOP sends.
                For Each b As Byte In bytesAfterTrans
                    result.Append(b.ToString("x2"))
                Next

                'MD5ハッシュを表す文字列
                Dim hashValue As String = result.ToString().ToLower()

                SendData("APOP " + strPop3Account + " " + hashValue + Chr(13) + Chr(10))
                ReceiveData()
                If Not _recMsg.StartsWith("+OK") Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcp.Close()
                    Return 101
                End If
            End If

            ' With a zero flag this block is skipped, p1 stays 0 and the loop below starts at
            ' message 1.
            If MsgReceiveFlag <> 0 Then
                SendData("UIDL " & vbCrLf)
                buffresult = ""
                ct = 0
                ' Collects a multi-line reply in 2049-byte reads (New Byte(2048) has 2049
                ' elements) until CRLF "." CRLF appears or a read yields no text. The whole byte
                ' buffer is decoded again each pass, so a multi-byte character split across two
                ' reads decodes correctly.
                Do
                    'バイト型配列の宣言
                    'byte[]型配列の初期化...全ての要素は0で初期化
                    buff = New Byte(2048) {}

                    'データを受信する(配列が満杯になるか、一度受信すればOK？)
                    Dim recvLen As Integer = -1
                    recvLen = _stream.Read(buff, 0, buff.Length)
                    ' A read of 0 bytes gives Dim buff2(-1), an empty array; it decodes to "", and
                    ' the loop ends.
                    Dim buff2(recvLen - 1) As Byte

                    Array.Copy(buff, buff2, recvLen)
                    _recMsg = System.Text.Encoding.UTF8.GetString(buff2)

                    ' Only the start of each chunk is tested; the status line is at the start of
                    ' the first chunk.
                    If _recMsg.StartsWith("-ERR") Then
                        SendData("QUIT" & vbCrLf)
                        ReceiveData()
                        tcp.Close()
                        Return 104
                    End If

                    ' The first chunk is cloned, and later chunks are appended at the old length.
                    ' With 2049 bytes and then 300, buffBack grows to 2349 and the copy starts at
                    ' index 2049.
                    If ct = 0 Then
                        buffBack = CType(buff2.Clone(), Byte())
                    Else
                        ll = buffBack.Length
                        Array.Resize(buffBack, buffBack.Length + recvLen)
                        Array.Copy(buff2, 0, buffBack, ll, buff2.Length)
                    End If

                    buffresult = System.Text.Encoding.UTF8.GetString(buffBack)
                    ct = ct + 1
                Loop While (buffresult.IndexOf(vbCrLf + "." + vbCrLf) + 1) <= 0 AndAlso _recMsg <> ""

                If buffresult.StartsWith("+OK") = True Then
                    recMessage = buffresult

                    ' space is "", so both tests check for an empty reply.
                    If recMessage = space Or recMessage = "" Then
                        SendData("QUIT" & vbCrLf)
                        ReceiveData()
                        tcp.Close()
                        Return 102
                    End If

                    tmpUidl = buffresult

                    If tmpUidl.StartsWith("+OK") Then
                        ' Substring(p + 1) drops the status line up to its CR, so the remaining
                        ' list begins with the LF that followed it.
                        Dim p As Integer = tmpUidl.IndexOf(vbCrLf)
                        tmpUidl = tmpUidl.Substring(p + 1)
                    End If

                    ' The terminator collapses to one CRLF, leaving only the "number uid" lines
                    ' for LastReadMsgNo.
                    tmpUidl = Replace(tmpUidl, vbCrLf + "." + vbCrLf, vbCrLf)

                    ' When LastReadMsgNo returns n, the run starts at n + 1. When it returns -1,
                    ' p1 stays 0 and the run starts at 1.
                    ToDirNo = LastReadMsgNo(rid, tmpUidl)
                    If ToDirNo <> -1 Then
                        p1 = CInt(ToDirNo + 1)
                    End If

                Else

                    SendData("QUIT" & vbCrLf)
                    ReceiveData()            ' Receive decode string
                    tcp.Close()              ' Close TCP connection
                    Return 103
                End If

            End If

            SendData("STAT" & vbCrLf)
            ReceiveData()
            If _recMsg.StartsWith("+OK") Then
                ' A STAT reply is "+OK count size". For "+OK 5 10240", LastIndexOf(" ") is 5, so
                ' Substring(4, 1) is "5", and chkVal holds the message count.
                chkVal = CLng(_recMsg.Substring(4, _recMsg.LastIndexOf(" ") - 4))

                If MsgReceiveFlag = 0 Then
                    ll = CType(chkVal, Long)        'メールサーバーにあるメール件数
                Else
                    ' Counts the messages not yet read: 12 on the server with ToDirNo 12 gives 0
                    ' and return 102; with ToDirNo -1 it gives 13.
                    ll = CType(chkVal, Long) - ToDirNo
                End If

                If ll = 0 Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcp.Close()
                    Return 102
                End If

                F_Calvibex.ProgressBar1.Minimum = 0
                F_Calvibex.ProgressBar1.Maximum = 100
            Else
                SendData("QUIT" & vbCrLf)
                ReceiveData()
                tcp.Close()
                Return 103
            End If

            ' Start and end are evaluated once when the loop begins. With ToDirNo 7 and 12
            ' messages, i runs 8 to 12; Math.Max lifts a p1 of 0 to 1.
            For i = Math.Max(CLng(p1), 1L) To chkVal
                lngMailNo = CInt(i)

                ' Only the plain branch shows this counter; the SSL loop updates just the progress
                ' bar.
                FMailDel.lblInfo.Text = "メール受信処理中  " & CStr(lngMailNo) & "/" & chkVal
                Application.DoEvents()
                CheckSubFlag = 0

                ' Percent done, rounded by CInt; message 3 of 8 gives 37.5, shown as 38. The value
                ' stays within 1 to 100 because i is at least 1.
                F_Calvibex.ProgressBar1.Value = CInt(CType(lngMailNo, Double) / CType(chkVal, Double) * 100)


                ct = 0
                ' POP3 TOP returns the header plus the first 12 body lines, which is enough for
                ' the charset check and the header fields below.
                SendData("TOP " + lngMailNo.ToString() + " 12" & vbCrLf)

                ' Same collecting loop as the UIDL read; buffBack keeps the raw bytes so they can
                ' be decoded again with another encoding.
                buffresult = ""
                Do
                    'バイト型配列の宣言
                    'byte[]型配列の初期化...全ての要素は0で初期化
                    buff = New Byte(2048) {}

                    'データを受信する(配列が満杯になるか、一度受信すればOK？)
                    Dim recvLen As Integer = -1
                    recvLen = _stream.Read(buff, 0, buff.Length)
                    Dim buff2(recvLen - 1) As Byte

                    Array.Copy(buff, buff2, recvLen)
                    _recMsg = System.Text.Encoding.UTF8.GetString(buff2)
                    If _recMsg.StartsWith("-ERR") Then
                        SendData("QUIT" & vbCrLf)
                        ReceiveData()
                        tcp.Close()
                        Return 104
                    End If
                    If ct = 0 Then
                        buffBack = CType(buff2.Clone(), Byte())
                    Else
                        ll = buffBack.Length
                        Array.Resize(buffBack, buffBack.Length + recvLen)
                        Array.Copy(buff2, 0, buffBack, ll, buff2.Length)
                    End If
                    buffresult = System.Text.Encoding.UTF8.GetString(buffBack)
                    ct = ct + 1
                Loop While (buffresult.IndexOf(vbCrLf + "." + vbCrLf) + 1) <= 0 AndAlso _recMsg <> ""

                Dim receiveCharset As String
                receiveCharset = CheckCharset(buffresult).ToLower

                ' Without a charset, or with a Shift_JIS one, the same raw bytes are decoded again
                ' with code page 932, the ANSI code page of the Japanese Windows the program was
                ' written for, instead of UTF-8.
                If receiveCharset = "cp932" Or receiveCharset = "shift_jis" Or receiveCharset = "" Then
                    buffresult = System.Text.Encoding.GetEncoding(932).GetString(buffBack)
                End If

                ' The terminator is replaced by CRLF, so tmpHeader ends like an ordinary header
                ' block.
                tmpHeader = Replace(buffresult, vbCrLf + "." + vbCrLf, vbCrLf)

                ' The row ID is the server's message number for this session.
                lngHeaderID = CInt(lngMailNo.ToString)

                ' The original and lowercase texts are passed together to the helpers below.
                tmpHeaderLow = tmpHeader.ToLower

                strHeaderSubject = getHeaderSubject()

                ' PerSubject 1 needs an exact subject match, 0 a substring match, and any other
                ' value lists every message. A skipped message gets no LIST call, no row and no
                ' StopFlag check.
                If PerSubject = 1 Then
                    If strHeaderSubject <> TargetMailSubject Then
                        Continue For
                    End If
                Else
                    If PerSubject = 0 Then
                        ' Reusing p1 here does not move the loop, because the For bounds were
                        ' fixed when it began.
                        p1 = strHeaderSubject.IndexOf(TargetMailSubject)
                        If p1 = -1 Then
                            Continue For
                        End If
                    End If
                End If

                strHeaderDate = getDate(tmpHeader, tmpHeaderLow)
                strHeaderFrom = getHeaderFrom()
                strHeaderType = getContentType(tmpHeader, tmpHeaderLow)
                strHeaderChar = getCharset(tmpHeader, tmpHeaderLow)

                strTransferEncoding = getTransferEncoding(tmpHeader, tmpHeaderLow)

                ' This runs after the fields above have been extracted, so it only changes
                ' tmpHeader and not the fields already taken from it.
                If strHeaderChar = "shift_jis" Then
                    tmpHeader = Encoding.GetEncoding(getCodePage(strHeaderChar)).GetString(buffBack)
                End If

                ' _recMsg still holds the last chunk read by the TOP loop, which the loop already
                ' tested for -ERR.
                If _recMsg.StartsWith("-ERR") Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcp.Close()
                    Return 104
                End If

                'メール長取得
                SendData("LIST " + lngMailNo.ToString() + vbCrLf)
                ' A LIST reply is "+OK number size". For "+OK 3 4821", Split(" ")(2) is "4821". On
                ' a non-+OK reply the session is closed, the loop is left, and the function still
                ' returns 0.
                ReceiveData()
                If _recMsg.StartsWith("+OK") Then
                    mailSize = 0
                    mailSize = CInt(_recMsg.Split(New Char() {" "c})(2))
                Else
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcp.Close()
                    Exit For
                End If

                ' Ten columns per row. Columns 7 and 8 are zero-padded copies of the number and
                ' size, so comparing them as text follows numeric order: 42 becomes "0000042" and
                ' sorts before "0000100".
                Dim LVItem(9) As String

                LVItem(0) = CStr(lngHeaderID)
                LVItem(1) = strHeaderFrom
                LVItem(2) = strHeaderSubject
                LVItem(3) = strHeaderDate
                LVItem(4) = strHeaderType
                LVItem(5) = CStr(mailSize)
                LVItem(6) = strHeaderChar
                LVItem(7) = Format(lngHeaderID, "0000000")
                LVItem(8) = Format(mailSize, "0000000000")
                LVItem(9) = strTransferEncoding

                ' The new row is scrolled into view so the list follows progress as rows arrive.
                FMailDel.MailHeaderList.Items.Add(New ListViewItem(LVItem))
                Dim no As Integer = FMailDel.MailHeaderList.Items.Count - 1
                FMailDel.MailHeaderList.EnsureVisible(no)

                ' Checked once per added row, after DoEvents above has let window events run.
                If StopFlag = 1 Then
                    SendData("QUIT" & vbCrLf)                    ' Send QUIT
                    ReceiveData()                                ' Receive decode string
                    tcp.Close()                                  ' Close TCP connection
                    Exit For
                End If
            Next i

        Else
            '高度なセキュリティで受信

            Try
                tcp.Connect(strPOP3ServerName, POP3PortNum)                         ' TCP connection
                _stream = tcp.GetStream()                                       ' Get connected stream
                ' Wraps the TCP stream in TLS. ValidateServerCertificate decides whether the
                ' server's certificate is accepted, and AuthenticateAsClient checks it against
                ' strPOP3ServerName.
                _sslstream = New System.Net.Security.SslStream(_stream, False,
                                    New System.Net.Security.RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate),
                                                               Nothing)
                _sslstream.AuthenticateAsClient(strPOP3ServerName)
            Catch e As Exception
                Return 100
            End Try


            ' This branch reads the greeting and always logs in with USER and PASS; APOP is not
            ' offered here.
            recMessage = ReadMessage(_sslstream)
            ' Each command is encoded as UTF-8 and flushed before its reply is read with
            ' ReadMessage.
            Dim wdat As Byte() = Encoding.UTF8.GetBytes("USER " + strPop3Account + vbCrLf)
            '送信する
            _sslstream.Write(wdat)
            _sslstream.Flush()

            recMessage = ReadMessage(_sslstream)            'USERを読み込み捨て
            If recMessage.StartsWith("+OK") Then
                wdat = Encoding.UTF8.GetBytes("PASS " + strPop3Password + vbCrLf)
                _sslstream.Write(wdat)
                _sslstream.Flush()

                recMessage = ReadMessage(_sslstream)            'PASSを読み込み捨て
                If recMessage.StartsWith("+OK") Then
                    'ok
                Else
                    wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                    '送信する
                    _sslstream.Write(wdat)
                    _sslstream.Flush()
                    recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て
                    _sslstream.Close()
                    tcp.Close()              ' Close TCP connection
                    Return 101
                End If
            Else
                wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                '送信する
                _sslstream.Write(wdat)
                _sslstream.Flush()
                recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て
                _sslstream.Close()
                tcp.Close()              ' Close TCP connection
                Return 101
            End If

            ' Same UIDL collection as the plain branch, but it reads from _sslstream and keeps
            ' chunk text in recMessage instead of _recMsg.
            If MsgReceiveFlag <> 0 Then
                wdat = Encoding.UTF8.GetBytes("UIDL " + vbCrLf)
                '送信する
                _sslstream.Write(wdat)
                _sslstream.Flush()

                buffresult = ""
                ct = 0
                Do
                    'バイト型配列の宣言
                    'byte[]型配列の初期化...全ての要素は0で初期化
                    buff = New Byte(2048) {}

                    'データを受信する(配列が満杯になるか、一度受信すればOK？)
                    Dim recvLen As Integer = -1
                    recvLen = _sslstream.Read(buff, 0, buff.Length)
                    Dim buff2(recvLen - 1) As Byte

                    Array.Copy(buff, buff2, recvLen)
                    recMessage = System.Text.Encoding.UTF8.GetString(buff2)

                    If recMessage.StartsWith("-ERR") Then
                        wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                        '送信する
                        _sslstream.Write(wdat)
                        _sslstream.Flush()
                        recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て
                        _sslstream.Close()
                        tcp.Close()              ' Close TCP connection
                        Return 104
                    End If

                    If ct = 0 Then
                        buffBack = CType(buff2.Clone(), Byte())
                    Else
                        ll = buffBack.Length
                        Array.Resize(buffBack, buffBack.Length + recvLen)
                        Array.Copy(buff2, 0, buffBack, ll, buff2.Length)
                    End If

                    buffresult = System.Text.Encoding.UTF8.GetString(buffBack)
                    ct = ct + 1
                Loop While (buffresult.IndexOf(vbCrLf + "." + vbCrLf) + 1) <= 0 AndAlso recMessage <> ""

                If buffresult.StartsWith("+OK") = True Then
                    ' Strips the status line the same way as the plain branch, but without the
                    ' empty-reply check that returns 102.
                    tmpUidl = buffresult.Substring(buffresult.IndexOf(vbCrLf) + 1)
                    tmpUidl = Replace(tmpUidl, vbCrLf + "." + vbCrLf, vbCrLf)

                    ToDirNo = LastReadMsgNo(rid, tmpUidl)
                    If ToDirNo <> -1 Then
                        p1 = CInt(ToDirNo + 1)
                    End If

                Else
                    wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                    '送信する
                    _sslstream.Write(wdat)
                    _sslstream.Flush()
                    recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て
                    _sslstream.Close()
                    tcp.Close()              ' Close TCP connection
                    Return 103
                End If
            End If

            wdat = Encoding.UTF8.GetBytes("STAT" + vbCrLf)
            '送信する
            _sslstream.Write(wdat)
            _sslstream.Flush()

            recMessage = ReadMessage(_sslstream)            'STATを読み込み
            If recMessage.StartsWith("+OK") Then
                ' Same "+OK count size" parse as the plain branch.
                chkVal = CLng(recMessage.Substring(4, recMessage.LastIndexOf(" ") - 4))

                If MsgReceiveFlag = 0 Then
                    ll = chkVal
                Else
                    ll = chkVal - ToDirNo
                End If

                If ll = 0 Then
                    wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                    '送信する
                    _sslstream.Write(wdat)
                    _sslstream.Flush()
                    recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て
                    _sslstream.Close()
                    tcp.Close()              ' Close TCP connection
                    Return 102
                End If
                F_Calvibex.ProgressBar1.Minimum = 0
                F_Calvibex.ProgressBar1.Maximum = 100
            Else
                wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                '送信する
                _sslstream.Write(wdat)
                _sslstream.Flush()
                recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て
                _sslstream.Close()
                tcp.Close()              ' Close TCP connection
                Return 103
            End If

            ' Same numbering and subject filtering as the plain loop.
            For i = Math.Max(CLng(p1), 1L) To chkVal
                lngMailNo = CInt(i)

                Application.DoEvents()
                CheckSubFlag = 0

                F_Calvibex.ProgressBar1.Value = CInt(CType(lngMailNo, Double) / CType(chkVal, Double) * 100)


                ' Asks for the header plus 10 body lines, two fewer than the plain branch.
                wdat = Encoding.UTF8.GetBytes("TOP " + lngMailNo.ToString() + " 10" + vbCrLf)
                '送信する
                _sslstream.Write(wdat)
                _sslstream.Flush()

                buffresult = ""
                ct = 0

                Do
                    'バイト型配列の宣言
                    'byte[]型配列の初期化...全ての要素は0で初期化
                    buff = New Byte(2048) {}

                    'データを受信する(配列が満杯になるか、一度受信すればOK？)
                    Dim recvLen As Integer = -1
                    recvLen = _sslstream.Read(buff, 0, buff.Length)
                    Dim buff2(recvLen - 1) As Byte

                    Array.Copy(buff, buff2, recvLen)
                    recMessage = System.Text.Encoding.UTF8.GetString(buff2)
                    If recMessage.StartsWith("-ERR") Then
                        wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                        '送信する
                        _sslstream.Write(wdat)
                        _sslstream.Flush()
                        recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て
                        _sslstream.Close()
                        tcp.Close()              ' Close TCP connection
                        Return 104
                    End If
                    If ct = 0 Then
                        buffBack = CType(buff2.Clone(), Byte())
                    Else
                        ll = buffBack.Length
                        Array.Resize(buffBack, buffBack.Length + recvLen)
                        Array.Copy(buff2, 0, buffBack, ll, buff2.Length)
                    End If
                    buffresult = System.Text.Encoding.UTF8.GetString(buffBack)
                    ct = ct + 1
                Loop While (buffresult.IndexOf(vbCrLf + "." + vbCrLf) + 1) <= 0 AndAlso recMessage <> ""

                ' Here the UTF-8 text is used as it is; the code page 932 decoding of the plain
                ' branch does not happen in this branch.
                tmpHeader = Replace(buffresult, vbCrLf + "." + vbCrLf, vbCrLf)

                lngHeaderID = CInt(lngMailNo.ToString)

                tmpHeaderLow = tmpHeader.ToLower

                strHeaderSubject = getHeaderSubject()

                If PerSubject = 1 Then
                    If strHeaderSubject <> TargetMailSubject Then Continue For
                Else
                    If PerSubject = 0 Then
                        p1 = strHeaderSubject.IndexOf(TargetMailSubject)
                        If p1 = -1 Then Continue For
                    End If
                End If

                strHeaderDate = getDate(tmpHeader, tmpHeaderLow)
                strHeaderFrom = getHeaderFrom()
                strHeaderType = getContentType(tmpHeader, tmpHeaderLow)
                strHeaderChar = getCharset(tmpHeader, tmpHeaderLow)
                strTransferEncoding = getTransferEncoding(tmpHeader, tmpHeaderLow)

                ' recMessage holds the last chunk of the TOP reply, already tested inside the
                ' loop.
                If recMessage.StartsWith("-ERR") Then
                    wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                    '送信する
                    _sslstream.Write(wdat)
                    _sslstream.Flush()
                    recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て
                    _sslstream.Close()
                    tcp.Close()              ' Close TCP connection
                    Return 104
                End If

                'メール長取得
                wdat = Encoding.UTF8.GetBytes("LIST " + lngMailNo.ToString() + vbCrLf)
                '送信する
                _sslstream.Write(wdat)
                _sslstream.Flush()

                ' The LIST reply is parsed as in the plain branch; a failure ends the loop and the
                ' function returns 0.
                recMessage = ReadMessage(_sslstream)            'LISTを読み込み
                If recMessage.StartsWith("+OK") Then
                    mailSize = 0
                    mailSize = CInt(recMessage.Split(New Char() {" "c})(2))
                Else
                    wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                    '送信する
                    _sslstream.Write(wdat)
                    _sslstream.Flush()

                    recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て

                    _sslstream.Close()
                    tcp.Close()              ' Close TCP connection
                    Exit For
                End If

                Dim LVItem(9) As String

                LVItem(0) = CStr(lngHeaderID)
                LVItem(1) = strHeaderFrom
                LVItem(2) = strHeaderSubject
                LVItem(3) = strHeaderDate
                LVItem(4) = strHeaderType
                LVItem(5) = CStr(mailSize)
                LVItem(6) = strHeaderChar
                LVItem(7) = Format(lngHeaderID, "0000000")
                LVItem(8) = Format(mailSize, "0000000000")
                LVItem(9) = strTransferEncoding

                FMailDel.MailHeaderList.Items.Add(New ListViewItem(LVItem))
                Dim no As Integer = FMailDel.MailHeaderList.Items.Count - 1
                FMailDel.MailHeaderList.EnsureVisible(no)

                If StopFlag = 1 Then
                    wdat = Encoding.UTF8.GetBytes("QUIT" + vbCrLf)
                    '送信する
                    _sslstream.Write(wdat)
                    _sslstream.Flush()

                    recMessage = ReadMessage(_sslstream)            'QUITを読み込み捨て

                    _sslstream.Close()

                    tcp.Close()                                  ' Close TCP connection
                    Exit For
                End If
            Next i
        End If

        ' Reached after the loop finishes, after a stop, or after a failed LIST.
        Return 0
    End Function

    ''' <summary>
    ''' Hides the progress bar, then sets Timer1 and lblState from autoConnectMode. Mode 0 is
    ''' manual, mode 1 is an interval, and any other value is a daily time. Finally it colours the
    ''' label from the return codes in rtnInfo.
    ''' </summary>
    Public Sub setRASInterval()
        Dim i As Integer

        With F_Calvibex

            .ProgressBar1.Visible = False

            If autoConnectMode = 0 Then
                .Timer1.Enabled = False
                .lblState.Text = "手動接続モード"
            Else
                .Timer1.Enabled = True
                ' Timer1 ticks every 10000 ms, that is every 10 seconds.
                .Timer1.Interval = 10000

                If autoConnectMode = 1 Then
                    ' The interval is counted from the start of the run, the execDate of rtnInfo(1).
                    nextExecTime = Date.Parse(CStr(rtnInfo(1).execDate)).AddMinutes(autoConnectInterval)
                Else
                    ' The daily time moves ahead by whole days until it is in the future and is
                    ' stored through ClassRegistry so it survives a restart.
                    Do While autoConnectTime <= Now
                        ' With autoConnectTime yesterday at 08:00 and now today at 09:30, one step
                        ' gives today 08:00, which is still past, and a second gives tomorrow
                        ' 08:00.
                        autoConnectTime = autoConnectTime.AddDays(1)
                    Loop
                    nextExecTime = autoConnectTime
                    ClassRegistry.setConnectTimeValue(nextExecTime.ToString)
                End If
                ' Only hours and minutes are shown, so the date of nextExecTime is not visible in
                ' the label.
                .lblState.Text = "次回接続時間 : " + nextExecTime.ToString("HH:mm")
            End If

            If autoConnectMode = 0 Then
                .Timer1.Enabled = False
            Else
                .Timer1.Enabled = True
            End If

            ' rtnInfo is read from index 1 to rtnCount. The first nonzero rtnCode turns the label
            ' red and ends the Sub, so black is set only when every code is 0.
            For i = 1 To rtnCount
                If rtnInfo(i).rtnCode <> 0 Then
                    ' RGB builds an OLE colour value, and ColorTranslator.FromOle turns it into a
                    ' Color.
                    .lblState.ForeColor = ColorTranslator.FromOle(RGB(255, 0, 0))
                    Exit Sub
                End If
            Next

            .lblState.ForeColor = ColorTranslator.FromOle(RGB(0, 0, 0))

        End With

    End Sub
#End Region

End Module
