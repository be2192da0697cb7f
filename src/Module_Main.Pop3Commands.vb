' Runs the POP3 session commands for a second mail server, over either the plain `_stream` or the
' TLS `_sslstream`, as selected by `blnSslReceive`. `SendRetrieve` sends TOP and then RETR for
' `lngMailNo`, collects reply bytes until the CRLF "." CRLF terminator, keeps the header reply in
' `tmpHeader` and hands the re-decoded mail to `AsciiMailSplit`. `TextPlainPart`, `ContentCharset`
' and `ContentTransferEncoding` find a text/plain MIME part using the module's `strBoundary` and
' fill `strHeaderType`, `strHeaderChar` and `strTransferEncoding`. `SendDelete` and `SendQuit` end
' the work on the server, and the log functions insert rows through OleDb using the shared header
' strings. `setErrMail` appends rows to `strLineData`, which `ErrorNotification` mails over SMTP
' and clears only after a successful send.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft
Imports Microsoft.Win32

Partial Module Module_Main

    '=============================
    '2つめのmailサーバー処理用
    '=============================

    '2つめのmailサーバー処理用変数

    Public Function TextPlainPart(ByRef RecvBufText As String) As String

        ' Returns the first text/plain part (part headers, blank line and body up to the CRLF
        ' before the next boundary line), or an empty string when none is found or any step
        ' throws. When a part is found it also resets and refills the module's header type,
        ' charset and transfer-encoding strings.
        Dim PartBoundary As String              '次のPartの開始位置
        Dim PartStart As Integer                 '次のPartのスタート位置
        Dim aryPart As Integer                   '次のスタート位置
        Dim PartEnd As Integer                   'エリア抜け番号
        Dim RecvBufTextAll As Integer            '前処理前の全部の長さ
        Dim RecvBufTextPart As String           '抜き取りPart

        Try
            PartBoundary = ""
            PartStart = 1
            aryPart = 0
            PartEnd = 0
            RecvBufTextAll = RecvBufText.Length
            Dim RecvBufLCase As String              '小文字タグ部分
            ' Header names are matched in this lowercased copy, while text is cut from the
            ' original string. Indexes from one string are used on the other, which relies on
            ' LCase keeping the string length.
            RecvBufLCase = VB.LCase(RecvBufText)


            RecvBufTextPart = ""

            ' Each pass starts at a boundary line and either extracts a part and exits, or moves
            ' `PartStart` to the next boundary and repeats.
            Do While (PartStart) < RecvBufTextAll
                ' The +6 skips the CRLF, the "--", the boundary and the trailing CRLF. With
                ' boundary "abc" and the CR of CRLF--abc at 10, `PartStart` becomes 10+3+6 = 19,
                ' the first character of the part header.
                PartStart = InStr(PartStart, RecvBufText, vbCrLf & "--" & strBoundary) + strBoundary.Length + 6
                Dim ContentTypeLocation As Integer       'content-typeの位置
                Dim headerLocation As Integer           'headerの位置を調べる

                ' This is the end of the part's header block. A Content-Type match only belongs to
                ' this part if it lies before this position.
                headerLocation = InStr(PartStart, RecvBufLCase, vbCrLf & vbCrLf)
                '
                ' Content-Typeチェック(text/plain)
                If InStr(PartStart, RecvBufLCase, "content-type: text/plain") > 0 And headerLocation > InStr(PartStart, RecvBufLCase, "content-type: text/plain") Then
                    ' Continuing the "abc" example with a 24-character Content-Type line at 19,
                    ' the blank line ends at 46 and "hi" sits at 47-48. The next CRLF--abc is at
                    ' 49, so `PartEnd` is 51, and `Mid` takes 32 characters: the header, the blank
                    ' line, "hi" and its CRLF.
                    PartEnd = InStr(PartStart, RecvBufText, vbCrLf & "--" & strBoundary) + 2
                    RecvBufTextPart = Mid(RecvBufText, PartStart, PartEnd - PartStart)
                    Exit Do
                    '
                    ' Content-Typeチェック(multipart)
                ElseIf headerLocation > InStr(PartStart, RecvBufLCase, "content-type: multipart/") Then
                    ' Jumps to the start of the next "content-type: text/plain" line that follows
                    ' a CRLF, searching from the current part onward.
                    PartStart = InStr(PartStart, RecvBufLCase, vbCrLf & "content-type: text/plain") + 2

                    Dim tmpboundaryStart As Integer          'バウンダリーの開始位置
                    tmpboundaryStart = InStrRev(RecvBufText, vbCrLf & "--", PartStart) + 2
                    Dim tmpbound As String                 '配列１のバウンダリー
                    ' Reads the nested boundary from the closest CRLF "--" line before that
                    ' Content-Type line, taking it as running up to the CRLF in front of it. With
                    ' "--in" at p followed by CRLF, the Content-Type line starts at p+6 and
                    ' `tmpbound` is `Mid(p, 4)`, which is "--in".
                    tmpbound = Mid(RecvBufText, tmpboundaryStart, PartStart - tmpboundaryStart - 2)

                    PartEnd = InStr(PartStart, RecvBufText, vbCrLf & tmpbound) + 2
                    RecvBufTextPart = Mid(RecvBufText, PartStart, PartEnd - PartStart)
                    Exit Do
                End If
                PartEnd = InStr(PartStart, RecvBufText, vbCrLf & "--" & strBoundary)
                If PartEnd = 0 Then Exit Do
                PartStart = PartEnd
            Loop

            If RecvBufTextPart <> "" Then
                strHeaderType = ""                          'サブタイプ
                strHeaderChar = ""                          'キャラクタセット
                strTransferEncoding = ""                            'エンコードタイプ
                Dim HeaderPart As String                    'プレーンテキストヘッダ部分
                ' Keeps the headers through the CRLF that ends the last header line, so
                ' `ContentCharset` and `ContentTransferEncoding` find a CRLF terminator after each
                ' value.
                HeaderPart = Left(RecvBufTextPart, InStr(RecvBufTextPart, vbCrLf & vbCrLf) + 2)

                ' The type is fixed to "text/plain" because only such a part reaches this point.
                ' If no part was found, the previous values of these three globals stay untouched.
                strHeaderType = "text/plain"
                strHeaderChar = ContentCharset(HeaderPart)                          'プレーンテキストのキャラクタセット
                strTransferEncoding = ContentTransferEncoding(HeaderPart)           'エンコードタイプ
            End If
        Catch e1 As Exception
            RecvBufTextPart = ""
        End Try

        TextPlainPart = RecvBufTextPart

    End Function

    ''' <summary>
    ''' Returns the lowercased `charset=` value from a header block, or an empty string when there
    ''' is none or extraction throws. The value ends at ";" or CRLF, whichever comes first, or at
    ''' the end of the text when neither follows.
    ''' </summary>
    Public Function ContentCharset(ByRef HeaderText As String) As String

        Dim CharsetLCase As String
        Dim PartEnd As Integer
        Dim PartStart As Integer

        Try
            ContentCharset = ""
            CharsetLCase = VB.LCase(HeaderText)

            PartEnd = 0
            '
            'content-type; charasetの抜き取り
            '
            PartStart = InStr(CharsetLCase, "charset=") + 8
            ' `InStr` returns 0 when "charset=" is absent, which leaves `PartStart` at exactly 8.
            ' Any real match gives a larger value.
            If PartStart > 8 Then
                ' With no ";" later in the text, the value runs to the line end.
                If InStr(PartStart, HeaderText, ";") = 0 And InStr(PartStart, HeaderText, vbCrLf) > 0 Then
                    ContentCharset = Mid(HeaderText, PartStart, InStr(PartStart, HeaderText, vbCrLf) - PartStart)

                ElseIf InStr(PartStart, HeaderText, ";") = 0 And InStr(PartStart, HeaderText, vbCrLf) = 0 Then
                    ContentCharset = Mid(HeaderText, PartStart)

                ElseIf InStr(PartStart, HeaderText, ";") > InStr(PartStart, HeaderText, vbCrLf) Then
                    ' A ";" found only on a later line is ignored, and the value stops at this
                    ' line's CRLF.
                    ContentCharset = Mid(HeaderText, PartStart, InStr(PartStart, HeaderText, vbCrLf) - PartStart)

                ElseIf InStr(PartStart, HeaderText, ";") < InStr(PartStart, HeaderText, vbCrLf) Then
                    ContentCharset = Mid(HeaderText, PartStart, InStr(PartStart, HeaderText, ";") - PartStart)

                End If
                '
                ' "で囲まれている場合
                '
                If Left(ContentCharset, 1) = Chr(34) Then
                    ' Drops the first and last characters. For example, `charset="ISO-2022-JP"`
                    ' gives ISO-2022-JP, and the next step turns it into iso-2022-jp.
                    ContentCharset = Mid(ContentCharset, 2, ContentCharset.Length - 2)
                End If
                '
                ' 小文字にする
                '
                ContentCharset = VB.LCase(ContentCharset)

            Else
                ContentCharset = ""
            End If
        Catch e1 As Exception
            ContentCharset = ""
        End Try

    End Function

    ''' <summary>
    ''' Reads a reply from the plain stream into _recMsg, decoded as ISO-2022-JP (code page 50220).
    ''' Stops as soon as no further bytes are buffered locally; no line terminator is looked for.
    ''' Always returns 0. A timeout or other exception leaves _recMsg empty.
    ''' </summary>
    Public Function ReceiveData() As Short

        Try
            'JIS変換用インスタンス
            Dim enc As Encoding = Encoding.GetEncoding(50220)

            'データ取得指標
            Dim byteData(1024) As Byte
            Dim byteDataLength As Integer

            Dim recMsg As String = ""
            ' Chunks are collected here and the whole buffer is decoded again after each read.
            ' This keeps a multi-byte sequence or escape split between two reads intact.
            ' `byteData(1024)` holds 1025 bytes.
            Dim ms As MemoryStream = New MemoryStream

            If _stream.CanRead Then
                Do
                    ' Read throws after 10 seconds without data; the catch below then empties
                    ' _recMsg.
                    _stream.ReadTimeout = 10000
                    byteDataLength = _stream.Read(byteData, 0, byteData.Length)
                    ' A zero-byte read ends the loop and sets `recMsg` to an empty string, even if
                    ' earlier chunks were decoded.
                    If byteDataLength = 0 Then
                        recMsg = ""
                        Exit Do
                    Else
                        ms.Write(byteData, 0, byteDataLength)
                        recMsg = enc.GetString(ms.ToArray)
                    End If
                Loop While _stream.DataAvailable
            End If

            ms.Close()
            _recMsg = recMsg

        Catch e As Exception
            _recMsg = ""
        End Try

        ReceiveData = 0

    End Function

    Public Function SendData(ByVal str As String) As Short

        Try
            'JIS変換用インスタンス
            Dim enc As Encoding = Encoding.GetEncoding(50220)

            'データ送信
            Dim sendBytes As Byte() = enc.GetBytes(str)
            ' The command is encoded as ISO-2022-JP, like the replies `ReceiveData` decodes. Write
            ' errors are caught and ignored, so the result is 0 whether or not the bytes were
            ' sent.
            _stream.Write(sendBytes, 0, sendBytes.Length)
        Catch e As Exception

        End Try

        SendData = 0

    End Function

    ''' <summary>
    ''' Its signature matches the `RemoteCertificateValidationCallback` delegate of `SslStream`. It
    ''' accepts a certificate only when the policy check reports no errors, and it writes
    ''' diagnostics to the console.
    ''' </summary>
    Public Function ValidateServerCertificate( _
          ByVal [sender] As Object, _
          ByVal certificate As X509Certificate, _
          ByVal chain As X509Chain, _
          ByVal sslPolicyErrors As SslPolicyErrors) As Boolean

        Console.WriteLine( _
        "sslPolicyErrors: {0}", sslPolicyErrors)

        ' `SslPolicyErrors` is a flags value, so the chain is dumped only when chain errors are
        ' the sole problem. A combination with a name mismatch skips the dump but is still
        ' rejected below.
        If sslPolicyErrors = SslPolicyErrors.RemoteCertificateChainErrors Then
            Dim element As X509ChainElement
            For Each element In chain.ChainElements
                Console.WriteLine("発行先: {0}", element.Certificate.Subject)
                Console.WriteLine("発行者: {0}", element.Certificate.Issuer)
                Console.WriteLine("有効期間: {0} から {1}", _
                element.Certificate.GetEffectiveDateString(), _
                element.Certificate.GetExpirationDateString())
                Dim status As Integer
                For status = 0 To element.ChainElementStatus.Length - 1
                    Console.WriteLine("Status: {0}", _
                    element.ChainElementStatus(status).Status)
                    Console.WriteLine( _
                    "StatusInformation: {0}", _
                    element.ChainElementStatus(status).StatusInformation)
                Next
            Next
        End If

        ' Any error flag, including a chain error the dump above merely prints, makes this return
        ' `False`.
        Return sslPolicyErrors = SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Returns the text from a single `Read` of up to 2049 bytes, decoded as UTF-8, and echoes it
    ''' to the console. Longer replies leave their remaining bytes in the stream for the next read.
    ''' </summary>
    Public Function ReadMessage(ByVal sslStream As SslStream) As String
        ' Read the message sent by the server.
        Dim messageData As Byte() = New Byte(2048) {}
        Dim message As StringBuilder = New StringBuilder()
        Dim bytes As Integer = -1

        ' Only one read is made. A reply split across TLS records or longer than the buffer comes
        ' back partially.
        bytes = sslStream.Read(messageData, 0, messageData.Length)

        ' Use Decoder class to convert from bytes to UTF8
        ' in case a character spans two buffers.
        Dim decoder As Decoder = Encoding.UTF8.GetDecoder()
        ' The +1 and -1 cancel, so the array has exactly as many chars as the decoder produces. A
        ' zero-byte read gives an empty string.
        Dim chars As Char() = New Char(decoder.GetCharCount(messageData, 0, bytes) + 1 - 1) {}
        decoder.GetChars(messageData, 0, bytes, chars, 0)
        message.Append(chars)

        Console.WriteLine(message)

        Return message.ToString()
    End Function

    ''' <summary>
    ''' Returns the lowercased, trimmed Content-Transfer-Encoding value up to the line end. It
    ''' returns an empty string when the header is absent or extraction throws.
    ''' </summary>
    Public Function ContentTransferEncoding(ByRef HeaderText As String) As String

        Dim CharsetLCase As String
        Dim PartEnd As Integer
        Dim PartStart As Integer

        Dim TextItem As String

        Try

            CharsetLCase = HeaderText.ToLower

            PartEnd = 0
            If InStr(CharsetLCase, "content-transfer-encoding:") > 0 Then
                ' "content-transfer-encoding:" is 26 characters and 27 with the following space. A
                ' result of exactly 27 means the spaced form was not found, so the code falls back
                ' to the form without the space. For example, "Content-Transfer-Encoding: Base64"
                ' CRLF gives "base64".
                PartStart = InStr(CharsetLCase, "content-transfer-encoding: ") + 27
                If PartStart = 27 Then
                    PartStart = InStr(CharsetLCase, "content-transfer-encoding:") + 26
                End If
                PartEnd = InStr(PartStart, HeaderText, vbCrLf)
                If PartEnd > 0 Then
                    TextItem = Trim(Mid(HeaderText, PartStart, PartEnd - PartStart))
                ElseIf PartEnd = 0 And PartStart < HeaderText.Length Then
                    TextItem = Trim(Mid(HeaderText, PartStart))
                Else
                    TextItem = ""
                End If
            Else
                TextItem = ""
            End If

            ContentTransferEncoding = TextItem.ToLower

        Catch e1 As Exception
            ContentTransferEncoding = ""
        End Try

    End Function
    '
    ' 2つめのメールサーバ用Pop3送受信
    '
    Public Function SendRetrieve() As String
        ' Fetches mail number `lngMailNo`. It stores the TOP reply in `tmpHeader` and returns the
        ' RETR text after it passes through `AsciiMailSplit`. Errors return the strings "104"
        ' (TOP) or "107" (RETR) after sending QUIT, so the result must be checked against those
        ' before it is treated as mail text.
        Dim Tmp_Data As String
        Dim Tmp_Reply As String
        Dim strDecodingLF As String

        ' This client is created here and never connected. Closing it does not close `_stream` or
        ' `_sslstream`.
        Dim ts As New Net.Sockets.TcpClient

        Dim retByte() As Byte = Nothing
        Dim intCount As Short
        Dim tmpAry1 As String = ""

        SendRetrieve = ""

        If blnSslReceive = False Then
            '
            ' TOP発行
            '
            intCount = 0
            ' "TOP n 0" asks for the headers only, and the reply is read the same way as the RETR
            ' below but kept in `tmpHeader`.
            SendData("TOP " & lngMailNo.ToString & " 0" & vbCrLf)
            Tmp_Data = ""
            Do
                Dim recvByte(2048) As Byte
                Dim length As Integer = -1
                Try
                    ' A read exception, such as the 10-second `ReadTimeout` that `ReceiveData`
                    ' leaves set on `_stream`, ends the loop with whatever has been collected.
                    length = _stream.Read(recvByte, 0, recvByte.Length)
                Catch e As Exception
                    Exit Do
                End Try
                ' A zero-byte read gives an empty array here, so `_recMsg` becomes empty and the
                ' check below ends the loop.
                Dim readByte(length - 1) As Byte
                Array.Copy(recvByte, readByte, length)
                _recMsg = Text.Encoding.UTF8.GetString(readByte)
                If _recMsg.StartsWith("-ERR") Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    ts.Close()
                    SendRetrieve = CStr(104)
                    Exit Function
                End If
                If intCount = 0 Then
                    ' Reply bytes accumulate in `retByte` so they can later be decoded again with
                    ' a different code page.
                    retByte = readByte.Clone
                Else
                    Dim count As Long = retByte.Length
                    Array.Resize(retByte, retByte.Length + length)
                    Array.Copy(readByte, 0, retByte, count, readByte.Length)
                End If
                ' The whole byte buffer is decoded again on each pass, so a UTF-8 sequence split
                ' between reads still decodes correctly.
                Tmp_Data = Text.Encoding.UTF8.GetString(retByte)
                intCount = intCount + 1
                ' The loop stops once a line holding a single dot appears anywhere in the
                ' collected text.
                If (Tmp_Data.IndexOf(vbCrLf & "." & vbCrLf) + 1) > 0 Then Exit Do
                If _recMsg = "" Then Exit Do
            Loop
            ' This cuts at the last dot, which is the terminator when it arrived. For example,
            ' "+OK" CRLF "Subject: a" CRLF "." CRLF becomes "+OK" CRLF "Subject: a" CRLF, so the
            ' status line stays in `tmpHeader`. If the loop ended early, the cut falls at whatever
            ' dot is last.
            Dim dotPos As Integer = Tmp_Data.LastIndexOf(".")
            If dotPos >= 0 Then Tmp_Data = Tmp_Data.Substring(0, dotPos)
            tmpHeader = Replace(Tmp_Data, vbCrLf & "." & vbCrLf, vbCrLf)
            '
            ' MAIL取得
            '
            SendData("RETR " & lngMailNo.ToString & vbCrLf)
            Tmp_Data = ""
            intCount = 0
            Do
                Dim recvByte(65536) As Byte
                Dim length As Integer = -1
                ' This read has no try block, so a read failure leaves `SendRetrieve` as an
                ' exception.
                length = _stream.Read(recvByte, 0, recvByte.Length)
                If length = 0 Then Exit Do
                Dim readByte(length - 1) As Byte
                Array.Copy(recvByte, readByte, length)
                _recMsg = Text.Encoding.UTF8.GetString(readByte)
                If _recMsg.StartsWith("-ERR") Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    ts.Close()
                    SendRetrieve = CStr(107)
                    Exit Function
                End If
                If intCount = 0 Then
                    retByte = readByte.Clone
                Else
                    Dim count As Long = retByte.Length
                    Array.Resize(retByte, retByte.Length + length)
                    Array.Copy(readByte, 0, retByte, count, readByte.Length)
                End If
                Tmp_Data = Text.Encoding.UTF8.GetString(retByte)
                intCount = intCount + 1
                If (Tmp_Data.IndexOf(vbCrLf & "." & vbCrLf) + 1) > 0 Then Exit Do
            Loop Until _stream.CanRead = False
            If _recMsg.StartsWith("-ERR") Then
                SendData("QUIT" & vbCrLf)
                ReceiveData()
                ts.Close()
                Exit Function
            End If
            ' `CheckCharset` is given the UTF-8 decoded text, and its result is lowercased so the
            ' names below match in any case.
            Dim tmpcharSet As String = CheckCharset(Tmp_Data)
            tmpcharSet = tmpcharSet.ToLower

            ' For these charsets, or when none is found, the raw bytes are re-decoded with code
            ' page 932, the ANSI code page of the Japanese Windows the program was written for,
            ' instead of UTF-8.
            If tmpcharSet = "cp932" Or tmpcharSet = "shift_jis" Or tmpcharSet = "" Then
                Tmp_Data = Text.Encoding.GetEncoding(932).GetString(retByte)
            End If

            Tmp_Reply = Tmp_Data
            ' 2024/09/19 Multipart処理をAsciiMailSplit関数に移動

        Else

            'SSL SOCKET sendメッセージ
            Dim SendMsg As Byte() = Text.Encoding.UTF8.GetBytes("TOP " & lngMailNo.ToString & " 0" & vbCrLf)

            ' The command is sent as UTF-8 here, while the plain branch uses ISO-2022-JP. Both
            ' give the same bytes for these ASCII commands.
            _sslstream.Write(SendMsg)
            _sslstream.Flush()
            Tmp_Data = ""
            intCount = 0
            Do
                Dim recvByte(2048) As Byte
                Dim length As Integer = -1
                ' Unlike the plain branch's TOP loop, this read is not wrapped in a try block.
                length = _sslstream.Read(recvByte, 0, recvByte.Length)
                Dim readByte(length - 1) As Byte
                Array.Copy(recvByte, readByte, length)
                _recMsg = Text.Encoding.UTF8.GetString(readByte)
                If _recMsg.StartsWith("-ERR") Then
                    SendMsg = Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(SendMsg)
                    _sslstream.Flush()
                    ' Reads the server's reply to QUIT before the stream is closed.
                    _recMsg = ReadMessage(_sslstream)
                    _sslstream.Close()
                    ts.Close()
                    SendRetrieve = CStr(104)
                    Exit Function
                End If
                If intCount = 0 Then
                    retByte = readByte.Clone
                Else
                    Dim count As Long = retByte.Length
                    Array.Resize(retByte, retByte.Length + length)
                    Array.Copy(readByte, 0, retByte, count, readByte.Length)
                End If
                Tmp_Data = Text.Encoding.UTF8.GetString(retByte)
                intCount = intCount + 1
                If (Tmp_Data.IndexOf(vbCrLf & "." & vbCrLf) + 1) > 0 Then Exit Do
                If _recMsg = "" Then Exit Do
            Loop
            Dim dotPos As Integer = Tmp_Data.LastIndexOf(".")
            If dotPos >= 0 Then Tmp_Data = Tmp_Data.Substring(0, dotPos)
            tmpHeader = Replace(Tmp_Data, vbCrLf & "." & vbCrLf, vbCrLf)
            '
            ' バウンダリー取得
            '
            strBoundary = "--" & MailCoding.getBoundary()
            If strBoundary = "--" Then
                '
                ' マルチパート以外の場合
                '
                SendMsg = Text.Encoding.UTF8.GetBytes("RETR " & lngMailNo.ToString & vbCrLf)

                _sslstream.Write(SendMsg)
                _sslstream.Flush()
                Tmp_Data = ""
                intCount = 0
                Do
                    ' The two RETR loops differ only in buffer size: 2049 bytes here and 65537
                    ' bytes in the multipart loop.
                    Dim recvByte(2048) As Byte
                    Dim length As Integer = -1
                    length = _sslstream.Read(recvByte, 0, recvByte.Length)
                    If length = 0 Then Exit Do
                    Dim readByte(length - 1) As Byte
                    Array.Copy(recvByte, readByte, length)
                    _recMsg = Text.Encoding.UTF8.GetString(readByte)
                    If _recMsg.StartsWith("-ERR") Then
                        SendMsg = Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                        _sslstream.Write(SendMsg)
                        _sslstream.Flush()
                        _recMsg = ReadMessage(_sslstream)
                        _sslstream.Close()
                        ts.Close()
                        SendRetrieve = CStr(107)
                        Exit Function
                    End If
                    If intCount = 0 Then
                        retByte = readByte.Clone
                    Else
                        Dim count As Long = retByte.Length
                        Array.Resize(retByte, retByte.Length + length)
                        Array.Copy(readByte, 0, retByte, count, readByte.Length)
                    End If
                    ' Decoded as UTF-8 like the plain branch; the charset check follows the loops.
                    Tmp_Data = Text.Encoding.UTF8.GetString(retByte)
                    intCount = intCount + 1
                    If (Tmp_Data.IndexOf(vbCrLf & "." & vbCrLf) + 1) > 0 Then Exit Do
                Loop Until _sslstream.CanRead = False
            Else
                '
                ' マルチパートの場合
                '
                SendMsg = Text.Encoding.UTF8.GetBytes("RETR " & lngMailNo.ToString & vbCrLf)

                _sslstream.Write(SendMsg)
                _sslstream.Flush()
                Tmp_Data = ""
                intCount = 0
                Do
                    Dim recvByte(65536) As Byte
                    Dim length As Integer = -1
                    length = _sslstream.Read(recvByte, 0, recvByte.Length)
                    If length = 0 Then Exit Do
                    Dim readByte(length - 1) As Byte
                    Array.Copy(recvByte, readByte, length)
                    _recMsg = Text.Encoding.UTF8.GetString(readByte)
                    If _recMsg.StartsWith("-ERR") Then
                        SendMsg = Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                        _sslstream.Write(SendMsg)
                        _sslstream.Flush()
                        _recMsg = ReadMessage(_sslstream)
                        _sslstream.Close()
                        ts.Close()
                        SendRetrieve = CStr(107)
                        Exit Function
                    End If
                    If intCount = 0 Then
                        retByte = readByte.Clone
                    Else
                        Dim count As Long = retByte.Length
                        Array.Resize(retByte, retByte.Length + length)
                        Array.Copy(readByte, 0, retByte, count, readByte.Length)
                    End If
                    Tmp_Data = Text.Encoding.UTF8.GetString(retByte)
                    intCount = intCount + 1
                    If (Tmp_Data.IndexOf(vbCrLf & "." & vbCrLf) + 1) > 0 Then Exit Do
                Loop Until _sslstream.CanRead = False

            End If
            If _recMsg.StartsWith("-ERR") Then
                SendMsg = Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                _sslstream.Write(SendMsg)
                _sslstream.Flush()
                _recMsg = ReadMessage(_sslstream)
                _sslstream.Close()
                ts.Close()
                Exit Function
            End If
            ' This applies the same rule as the plain branch. Cp932, shift_jis or no charset at
            ' all makes the original bytes decode with code page 932.
            Select Case CheckCharset(Tmp_Data).ToLower()
                Case "cp932", "shift_jis", ""
                    Tmp_Data = Text.Encoding.GetEncoding(932).GetString(retByte)
            End Select

            Tmp_Reply = Tmp_Data

        End If
        '
        ' エラーメール時の重複削除
        '
        Tmp_Reply = Replace(Tmp_Reply, vbCrLf & "." & vbCrLf, vbCrLf)
        Tmp_Reply = AsciiMailSplit(Tmp_Reply, 1)
        '
        ' 返信
        '
        SendRetrieve = Tmp_Reply

    End Function
    '
    ' 2つめのメールサーバ用Pop3救出用削除ロジック
    '
    Public Function SendDelete(ByVal TargetMailNo As Integer) As Short
        ' Sends DELE for the given number. If the server answers "-ERR", it sends QUIT and closes
        ' the connection but still returns 0. The result is 1 only when an exception reaches this
        ' method's catch.
        Dim ts As New Net.Sockets.TcpClient
        Try
            If blnSslReceive = False Then
                '
                ' DELE発行
                ' 
                SendData("DELE " & TargetMailNo.ToString & vbCrLf)
                ReceiveData()
                ' In the plain branch, `SendData` and `ReceiveData` catch their own exceptions, so
                ' failures there do not reach this method's catch.
                If _recMsg.StartsWith("-ERR") Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    ts.Close()
                End If

            Else
                '
                ' SSL モードでのメール削除処理
                '
                Dim SendMsg As Byte() = Text.Encoding.UTF8.GetBytes("DELE " & TargetMailNo.ToString & vbCrLf)

                _sslstream.Write(SendMsg)
                _sslstream.Flush()
                _recMsg = ReadMessage(_sslstream)
                If _recMsg.StartsWith("-ERR") Then
                    SendMsg = Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(SendMsg)
                    _sslstream.Flush()
                    _recMsg = ReadMessage(_sslstream)
                    _sslstream.Close()
                    ts.Close()
                End If

            End If

            SendDelete = 0
        Catch e As Exception
            SendDelete = 1
        End Try

    End Function
    '
    ' 2つめのメールサーバ用Pop3切断ロジック
    '
    Public Function SendQuit() As Short
        ' Sends QUIT, reads the reply and closes the stream in use. It returns 0, or 1 if any step
        ' throws.
        Dim ts As New Net.Sockets.TcpClient
        Try
            If blnSslReceive = False Then
                '
                ' QUIT発行
                ' 
                SendData("QUIT" & vbCrLf)
                ReceiveData()
                ' Only the plain branch closes `_stream`. The TLS branch closes `_sslstream`
                ' instead.
                _stream.Close()
            Else

                Dim SendMsg As Byte() = Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)

                _sslstream.Write(SendMsg)
                _sslstream.Flush()
                _recMsg = ReadMessage(_sslstream)

                _sslstream.Close()
                ts.Close()
            End If
            SendQuit = 0
        Catch e As Exception
            SendQuit = 1
        End Try
    End Function
    '
    ' メールのデリート結果のログ作成依頼
    '
    Public Function addMailLog(ByRef tmpFlag As Short) As Short

        Dim SqlStatement As String
        ' Inserts one `errorLog` row with the current time, the code, the trimmed header fields,
        ' `tmpHeader` and the body of `TmpMessage`. It returns 0 on success and 1 on any
        ' exception.
        Dim connStr As String = setLogConnectionString()
        Dim aConnect As New OleDb.OleDbConnection(connStr)

        Try
            'データベースのオープン
            aConnect.Open()
            'タイトル成形（更に下で成形）
            strHeaderSubject = strHeaderSubject.Trim()
            ' Trimming and the 255-character cap are written back to the module's header strings,
            ' so later users such as `setErrMail` see the shortened values.
            If 255 <= strHeaderSubject.Length Then
                strHeaderSubject = strHeaderSubject.Substring(0, 255)
            End If
            strHeaderFrom = strHeaderFrom.Trim()
            If 255 <= strHeaderFrom.Length Then
                strHeaderFrom = strHeaderFrom.Substring(0, 255)
            End If
            strHeaderTo = strHeaderTo.Trim()
            If 255 <= strHeaderTo.Length Then
                strHeaderTo = strHeaderTo.Substring(0, 255)
            End If
            ' The body starts after the first blank line. If `TmpMessage` has no blank line,
            ' `IndexOf` returns -1 and the cut starts at index 3, dropping the first three
            ' characters.
            Dim tmpbody As String = TmpMessage.Substring(TmpMessage.IndexOf(vbCrLf & vbCrLf) + 4)

            ' OleDb binds "?" placeholders by position and ignores the parameter names, so the
            ' order of the Add calls below must match this column list.
            SqlStatement = "INSERT INTO errorLog ([Date], [ErrorCode], [subject], [From], [To], [Header], [Body]) " & "VALUES (?, ?, ?, ?, ?, ?, ?)"

            Dim aCommand As New OleDb.OleDbCommand(SqlStatement, aConnect)
            aCommand.Parameters.Add("@Date", OleDb.OleDbType.Date).Value = Now()
            aCommand.Parameters.AddWithValue("@ErrorCode", CInt(tmpFlag))
            aCommand.Parameters.AddWithValue("@subject", strHeaderSubject)
            aCommand.Parameters.AddWithValue("@From", strHeaderFrom)
            aCommand.Parameters.AddWithValue("@To", strHeaderTo)
            ' A `Nothing` header is sent as an empty string rather than an unset parameter.
            aCommand.Parameters.AddWithValue("@Header", If(tmpHeader, ""))
            aCommand.Parameters.AddWithValue("@Body", tmpbody)

            'MailLogへインサート
            aCommand.ExecuteNonQuery()
            'データベースのクローズ
            aCommand.Dispose()
            addMailLog = 0
        Catch e As Exception
            addMailLog = 1
        Finally
            ' The connection is closed whether the insert succeeded or threw.
            If aConnect IsNot Nothing Then
                aConnect.Close()
            End If
        End Try
    End Function
    '
    ' メールのデリート結果のログ作成依頼
    '
    Public Function addReceiveMailLog(ByRef intSize As Integer) As Short
        Dim SqlStatement As String
        ' Inserts one `receiveLog` row for `lngMailNo` with the header fields and the given size.
        ' It returns 0 on success and 1 on any exception.
        Dim connStr As String = setLogConnectionString()
        Dim aConnect As New OleDb.OleDbConnection(connStr)

        Try
            'データベースのオープン
            aConnect.Open()
            'タイトル成形（更に下で成形）
            strHeaderSubject = strHeaderSubject.Trim()
            If 255 <= strHeaderSubject.Length Then
                strHeaderSubject = strHeaderSubject.Substring(0, 255)
            End If
            strHeaderFrom = strHeaderFrom.Trim()
            If 255 <= strHeaderFrom.Length Then
                strHeaderFrom = strHeaderFrom.Substring(0, 255)
            End If
            strHeaderTo = strHeaderTo.Trim()
            If 255 <= strHeaderTo.Length Then
                strHeaderTo = strHeaderTo.Substring(0, 255)
            End If
            '
            ' ERRORコード
            '
            If String.IsNullOrEmpty(strErrorCode) Then
                ' The default is written back to the module's `strErrorCode`, so it persists after
                ' this call.
                strErrorCode = "0"
            End If
            SqlStatement = "INSERT INTO receiveLog ( MailNo, ErrorCode, HeaderFrom, HeaderSubject, HeaderDate, HeaderType, MailSize, HeaderTo, MessageID ) " &
                   "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"

            Dim aCommand As New OleDb.OleDbCommand(SqlStatement, aConnect)
            ' These values are bound in order to the nine placeholders, matching the column list
            ' above.
            aCommand.Parameters.AddWithValue("@MailNo", lngMailNo)
            aCommand.Parameters.AddWithValue("@ErrorCode", strErrorCode)
            aCommand.Parameters.AddWithValue("@HeaderFrom", strHeaderFrom)
            aCommand.Parameters.AddWithValue("@HeaderSubject", strHeaderSubject)
            aCommand.Parameters.AddWithValue("@HeaderDate", If(strHeaderDate, ""))
            aCommand.Parameters.AddWithValue("@HeaderType", If(strHeaderType, ""))
            aCommand.Parameters.AddWithValue("@MailSize", intSize)
            aCommand.Parameters.AddWithValue("@HeaderTo", strHeaderTo)
            aCommand.Parameters.AddWithValue("@MessageID", If(strHeaderMessageID, ""))

            'MailLogへインサート
            aCommand.ExecuteNonQuery()
            'データベースのクローズ
            aCommand.Dispose()
            addReceiveMailLog = 0
        Catch e As Exception
            addReceiveMailLog = 1
        Finally
            If aConnect IsNot Nothing Then
                aConnect.Close()
            End If
        End Try

    End Function
    '
    ' エラーメール内容の作成
    '
    Public Sub setErrMail(ByRef ErrCode As Short)
        ' The first call starts the text with a heading line and a blank line. Later calls append
        ' one row each, separated by a blank line. Values are joined with ", " without quoting, so
        ' a comma inside a subject adds an extra field.
        If String.IsNullOrEmpty(strLineData) Then
            strLineData = "ErrorCode, Date, From, Subject, To" & vbCrLf & vbCrLf & ErrCode & ", " & strHeaderDate & ", " & strHeaderFrom & ", " & strHeaderSubject & ", " & strHeaderTo
        Else
            strLineData = strLineData & vbCrLf & vbCrLf & ErrCode & ", " & strHeaderDate & ", " & strHeaderFrom & ", " & strHeaderSubject & ", " & strHeaderTo
        End If
    End Sub
    '
    ' エラーメールの送信
    '
    Public Function ErrorNotification() As Short
        '
        '   SMTP通信にてmailサーバーにメールを送信する
        '
        Dim ts As String
        Dim ma As System.Net.Mail.MailMessage
        Dim smtp As Net.Mail.SmtpClient
        Try
            ' The subject is fixed and the body is the whole accumulated `strLineData`. Sender,
            ' recipient, server, port and optional credentials all come from module settings.
            ts = "[ERROR] PeltaVoの受信処理でエラーが発生しました。"
            'MailMessageオブジェクトの作成
            ma = New System.Net.Mail.MailMessage( _
                strFromAdd, _
                strToAdd, _
                ts, _
                strLineData)

            'SmtpClientオブジェクトの作成
            smtp = New Net.Mail.SmtpClient()
            'SMTPサーバーの指定
            smtp.Host = strSMTPServer
            ' Credentials are attached only when authentication is enabled. Otherwise the client
            ' sends without them.
            If SMTPAuthFlag = True Then
                smtp.Credentials = New Net.NetworkCredential _
                    (strSMTPAccount, strSMTPPasswd)
            End If
            'ポートの指定（ここ注意）
            smtp.Port = SMTPPortNo
            'メールの送信
            smtp.Send(ma)
            ma.Dispose()
            ' This is cleared only after a successful send. On failure, the text stays, and
            ' further `setErrMail` calls keep appending to it.
            strLineData = Nothing
            ErrorNotification = 0
        Catch e As Exception
            ' A failure returns -1 here, while the log functions in this module return 1.
            ErrorNotification = -1
        End Try
    End Function
    '
    ' eventlogのスタート
    '
    Public Function addEventLogStart(ByVal i As Integer) As Short
        '
        ' データベースの設定
        '
        Dim SqlStatement As String
        Dim MailResult As String

        ' Inserts an `eventLog` row marking the start of processing for `rtnInfo(i)`, with the
        ' account and subject capped at 255 characters. It returns 0 on success and -1 on any
        ' exception.
        Dim connStr As String = setEVLogConnectionString()
        Dim aConnect As New OleDb.OleDbConnection(connStr)
        Try
            'データベースのオープン
            aConnect.Open()
            '
            ' アカウントの設定
            '
            Dim tmpAccount As String = New String(rtnInfo(i).Account)
            ' `Account` is converted with `New String` before the length check, and a value of
            ' exactly 255 characters is kept unchanged.
            If 255 <= tmpAccount.Length Then
                tmpAccount = tmpAccount.Substring(0, 255)
            End If
            '
            ' メール１通単位の処理開始
            '
            MailResult = "受信処理を開始しました。"
            '
            ' タイトルの設定
            '
            Dim tmpSubject As String = New String(rtnInfo(i).subject)
            If 255 <= tmpSubject.Length Then
                tmpSubject = tmpSubject.Substring(0, 255)
            End If

            ' The four counter columns are written as literal zeros. Only the first four values
            ' are bound as parameters.
            SqlStatement = "INSERT INTO eventLog ([Date], [Account], [Result], [subject], rtnOK, rtnNG, delOK, delNG) " & "VALUES (?, ?, ?, ?,0,0,0,0)"

            Dim aCommand As New OleDb.OleDbCommand(SqlStatement, aConnect)
            aCommand.Parameters.Add("@Date", OleDb.OleDbType.Date).Value = Now()
            aCommand.Parameters.AddWithValue("@Account", tmpAccount)
            aCommand.Parameters.AddWithValue("@Result", MailResult)
            aCommand.Parameters.AddWithValue("@subject", tmpSubject)

            'EventLogへインサート
            aCommand.ExecuteNonQuery()
            'データベースのクローズ

            aCommand.Dispose()
            addEventLogStart = 0
        Catch e As Exception
            addEventLogStart = -1
        Finally
            If aConnect IsNot Nothing Then
                aConnect.Close()
            End If
        End Try

    End Function

End Module
