' Decodes single MIME parts of a received mail and tests a POP3 login. PartDecode splits a part at
' its first blank line and reads the content type, charset, transfer encoding and disposition from
' the header. It then either returns text for the message body, or writes the part as a file named
' strAttachFolder & strFID & name and records that path in the first free slot of the five-entry
' AttachFilePath. AttachFileNameOnly cleans each file name before it goes into a path.
' POP3ConnectTest logs in over plain TCP or TLS, leaves the open stream in _stream or _sslstream
' for later commands, and returns 0 on success or -1 on failure.
Partial Module Module_Main


    ''' <summary>
    ''' charStr is one whole MIME part, header and body. With c = 0 attachments are written to disk;
    ''' with any other value only their paths are recorded, which are the same paths a c = 0 call
    ''' would write. Inline text parts return decoded text; parts saved as files return "".
    ''' </summary>
    Function PartDecode(ByVal charStr As String, ByVal c As Short) As String
        Dim wHeader, wBody As String
        Dim wStartPos As Integer
        Dim wContentType, wContentTypeLower, wCharSet, wTransferEncoding, wContentDisposition As String
        Dim wStrArry() As String
        Dim wAttachFileName As String = Nothing
        Dim i As Short

        ' This default is what Exit Function and any unmatched content type return.
        PartDecode = ""
        ' With no attachment folder set, every part returns "", inline text included.
        If strAttachFolder = "" Then
            PartDecode = ""
            Exit Function
        End If

        ' The part must contain a blank line, or IndexOf gives -1 and Substring(0, -1) throws. For
        ' "Content-Type: text/plain" & vbCrLf & vbCrLf & "Hi" the index is 24, so the header is
        ' the first 24 characters and the body starts at 28, giving "Hi".
        wStartPos = charStr.IndexOf(vbCrLf & vbCrLf)
        wHeader = charStr.Substring(0, wStartPos)
        wBody = charStr.Substring(wStartPos + 4)

        wContentTypeLower = wHeader.ToLower
        wContentType = getContentType(wHeader, wContentTypeLower)
        wCharSet = getCharset(wHeader, wContentTypeLower)
        wTransferEncoding = getTransferEncoding(wHeader, wContentTypeLower)
        getCodePage(wCharSet)
        wContentDisposition = getDisposition(wHeader, wContentTypeLower)
        ' "text/plain" splits to ("text", "plain"). VB's And and Or evaluate both sides, so
        ' wStrArry(1) is read in the next test for every part. The content type therefore needs a
        ' slash, or IndexOutOfRangeException escapes.
        wStrArry = wContentType.Split("/"c)

        ' The trailing backslash is added to the shared strAttachFolder, so it persists for later
        ' parts.
        If Not strAttachFolder.EndsWith("\") Then strAttachFolder &= "\"

        ' Routing by top-level type: text other than csv, and all message types, come here.
        ' text/csv and application go to the next branch. image, audio, video and model go to the
        ' last branch, and any other type returns "".
        If (wStrArry(0) = "text" And wStrArry(1) <> "csv") Or wStrArry(0) = "message" Then
            If wStrArry(1) = "plain" Then 'text/plain
                ' A text/plain part marked as an attachment is saved as a file instead of being
                ' returned.
                If wContentDisposition = "attachment" Then
                    ' If no file name is found and Nothing comes back, the EndsWith call below
                    ' throws outside any Try.
                    wAttachFileName = AttachFileNameOnly(getAttachFileName(wHeader, wContentTypeLower))
                    ' Only the exact endings ".txt" and ".TXT" are saved as text. Any other name,
                    ' ".Txt" included, goes to the binary branch below.
                    If wAttachFileName.EndsWith(".txt") Or wAttachFileName.EndsWith(".TXT") Then
                        If wTransferEncoding = "quoted-printable" Then
                            ' If decoding or writing throws, the Catch drops the error before the
                            ' path loop runs, so a failed part leaves neither a file nor an
                            ' AttachFilePath entry.
                            Try
                                ' The file is written in Shift-JIS whatever the part's charset;
                                ' wCharSet is only handed to DecodeQP2 to read the body.
                                Dim utf8Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
                                If c = 0 Then
                                    Dim sw As New IO.StreamWriter(strAttachFolder & strFID & wAttachFileName, False, utf8Enc)
                                    sw.Write(DecodeQP2(wBody, wCharSet))
                                    sw.Close()
                                End If
                                ' The path goes into the first Nothing or empty slot of
                                ' AttachFilePath(0..4). When all five are taken, the file may
                                ' still be written but its path is not recorded. The same loop
                                ' follows every save below.
                                For i = 0 To 4
                                    If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                        AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                            PartDecode = ""
                        ElseIf wTransferEncoding = "base64" Then
                            Try
                                Dim utf8Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
                                If c = 0 Then
                                    Dim sw As New IO.StreamWriter(strAttachFolder & strFID & wAttachFileName, False, utf8Enc)
                                    Dim wByt() As Byte = System.Convert.FromBase64String(wBody)
                                    ' The bytes are read with code page 932, the ANSI code page of
                                    ' the Japanese Windows the program was written for, and
                                    ' rewritten as Shift-JIS. The declared charset is not used here.
                                    sw.Write(System.Text.Encoding.GetEncoding(932).GetString(wByt))
                                    sw.Close()
                                End If
                                For i = 0 To 4
                                    If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                        AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                            PartDecode = ""
                        Else
                            ' For 7bit, 8bit or no encoding, the body is written unchanged.
                            Try
                                Dim utf8Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
                                If c = 0 Then
                                    Dim sw As New IO.StreamWriter(strAttachFolder & strFID & wAttachFileName, False, utf8Enc)
                                    sw.Write(wBody)
                                    sw.Close()
                                End If
                                For i = 0 To 4
                                    If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                        AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                            PartDecode = ""
                        End If
                    Else
                        ' Any attachment not named .txt is treated as base64 whatever its declared
                        ' encoding. A body that is not valid base64 makes FromBase64String throw,
                        ' and the part is dropped silently.
                        Try
                            Dim wByt() As Byte = System.Convert.FromBase64String(wBody)
                            Dim stream As IO.Stream = Nothing
                            Dim pricing As IO.BinaryWriter = Nothing

                            If c = 0 Then
                                ' FileMode.Create replaces an existing file of the same name, so
                                ' two parts with one name leave only the later one.
                                stream = IO.File.Open(strAttachFolder & strFID & wAttachFileName, IO.FileMode.Create)
                                pricing = New IO.BinaryWriter(stream)
                                pricing.Write(wByt)
                                pricing.Close()
                            End If
                            For i = 0 To 4
                                If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                    AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                                    Exit For
                                End If
                            Next

                        Catch ex As Exception
                        End Try
                        PartDecode = ""
                    End If

                Else
                    ' Inline text/plain is returned as the body text.
                    If wTransferEncoding = "quoted-printable" Then
                        ' DecodeQP receives the whole part, header included, whereas the
                        ' attachment paths pass only wBody to DecodeQP2.
                        PartDecode = DecodeQP(charStr)
                    ElseIf wTransferEncoding = "base64" Then
                        Dim wPart As String = Mid(charStr, 1, InStr(charStr, vbCrLf & vbCrLf))
                        ' InStr and Mid are 1-based. If the blank line starts at position 10, its
                        ' four characters fill positions 10 to 13, and the body starts at Mid(...,
                        ' 14). The decoded bytes are read in wCharSet, or as UTF-8 when the part names
                        ' no charset.
                        Dim data As Byte() = System.Convert.FromBase64String(Mid(charStr, InStr(charStr, vbCrLf & vbCrLf) + 4))
                        PartDecode = If(wCharSet = "", System.Text.Encoding.UTF8.GetString(data), ToSjis_ConvB(data, wCharSet))
                    Else
                        ' Without a known transfer encoding, the part is returned unchanged,
                        ' header included.
                        PartDecode = charStr
                    End If
                End If
            ElseIf wStrArry(1) = "html" Then 'text/html
                ' Inline HTML goes through UntaggedText after quoted-printable decoding.
                If wTransferEncoding = "quoted-printable" Then
                    PartDecode = UntaggedText(DecodeQP(charStr))
                ElseIf wTransferEncoding = "base64" Then
                    Dim wPart As String = Mid(charStr, 1, InStr(charStr, vbCrLf & vbCrLf))
                    Dim data As Byte() = System.Convert.FromBase64String(Mid(charStr, InStr(charStr, vbCrLf & vbCrLf) + 4))
                    ' Unlike the other two HTML paths, this result is not passed through
                    ' UntaggedText, which would remove the blank lines that AsciiMailSplit splits
                    ' it at.
                    PartDecode = If(wCharSet = "", System.Text.Encoding.UTF8.GetString(data), ToSjis_ConvB(data, wCharSet))
                Else
                    ' Unencoded HTML is passed to UntaggedText with its header still attached.
                    PartDecode = UntaggedText(charStr)
                End If
            ElseIf wStrArry(1) = "rfc822" Then 'message/rfc822
                ' An attached mail is saved undecoded as a Shift-JIS text file, whatever its
                ' disposition.
                wAttachFileName = AttachFileNameOnly(getAttachFileName(wHeader, wContentTypeLower))

                Try
                    Dim utf8Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
                    If c = 0 Then
                        Dim sw As New IO.StreamWriter(strAttachFolder & strFID & wAttachFileName, False, utf8Enc)
                        sw.Write(wBody)
                        sw.Close()
                    End If
                    For i = 0 To 4
                        If String.IsNullOrEmpty(AttachFilePath(i)) Then
                            AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                            Exit For
                        End If
                    Next

                Catch ex As Exception
                End Try
                PartDecode = ""
            Else
                ' Other text and message subtypes are returned as text and are not saved as files.
                If wTransferEncoding = "quoted-printable" Then
                    PartDecode = DecodeQP(charStr)
                Else
                    PartDecode = charStr
                End If
            End If
        ElseIf wStrArry(0) = "application" Or wStrArry(0) = "text" Then
            ' application parts and text/csv are saved as files. Only a name ending ".csv" or
            ' ".CSV" is written as text; every other name takes the base64 binary path.
            wAttachFileName = AttachFileNameOnly(getAttachFileName(wHeader, wContentTypeLower))

            If wAttachFileName.EndsWith(".csv") Or wAttachFileName.EndsWith(".CSV") Then
                If wTransferEncoding = "quoted-printable" Then
                    Try
                        ' Unlike the other text saves, this file uses the part's own charset. An
                        ' empty or unknown charset makes GetEncoding throw, and the Catch then
                        ' drops the part with no file and no path.
                        Dim utf8Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(wCharSet)
                        If c = 0 Then
                            Dim sw As New IO.StreamWriter(strAttachFolder & strFID & wAttachFileName, False, utf8Enc)
                            sw.Write(DecodeQP2(wBody, wCharSet))
                            sw.Close()
                        End If
                        For i = 0 To 4
                            If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                                Exit For
                            End If
                        Next

                    Catch ex As Exception
                    End Try
                    PartDecode = ""
                ElseIf wTransferEncoding = "base64" Then
                    Try
                        ' The base64 bytes are read as code page 932 and written as Shift-JIS, as
                        ' in the .txt branch above.
                        Dim utf8Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
                        If c = 0 Then
                            Dim sw As New IO.StreamWriter(strAttachFolder & strFID & wAttachFileName, False, utf8Enc)
                            Dim wByt() As Byte = System.Convert.FromBase64String(wBody)
                            sw.Write(System.Text.Encoding.GetEncoding(932).GetString(wByt))
                            sw.Close()
                        End If
                        For i = 0 To 4
                            If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                                Exit For
                            End If
                        Next

                    Catch ex As Exception
                    End Try
                    PartDecode = ""
                Else
                    Try
                        Dim utf8Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
                        If c = 0 Then
                            Dim sw As New IO.StreamWriter(strAttachFolder & strFID & wAttachFileName, False, utf8Enc)
                            sw.Write(wBody)
                            sw.Close()
                        End If
                        For i = 0 To 4
                            If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                                Exit For
                            End If
                        Next

                    Catch ex As Exception
                    End Try
                    PartDecode = ""
                End If
            Else
                ' This decode sits outside the Try, so a body that is not base64 throws out of
                ' PartDecode to its caller.
                Dim wByt() As Byte = System.Convert.FromBase64String(wBody)
                Dim stream As IO.Stream = Nothing
                Dim pricing As IO.BinaryWriter = Nothing

                Try
                    If c = 0 Then
                        stream = IO.File.Open(strAttachFolder & strFID & wAttachFileName, IO.FileMode.Create)
                        pricing = New IO.BinaryWriter(stream)
                        pricing.Write(wByt)
                    End If
                    For i = 0 To 4
                        If String.IsNullOrEmpty(AttachFilePath(i)) Then
                            AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                            Exit For
                        End If
                    Next
                Finally
                    ' Finally closes the writer and stream even when writing throws. With no Catch
                    ' here, that exception still reaches the caller.
                    If pricing IsNot Nothing Then pricing.Dispose()
                    If stream IsNot Nothing Then stream.Dispose()
                End Try
                PartDecode = ""
            End If
        Else
            ' For images, any error is shown in a message box and PartDecode returns the "" set at
            ' the start.
            If wStrArry(0) = "image" Then
                Try
                    wAttachFileName = AttachFileNameOnly(getAttachFileName(wHeader, wContentTypeLower))
                    Dim wByt() As Byte = System.Convert.FromBase64String(wBody)
                    Dim stream As IO.Stream = Nothing
                    Dim pricing As IO.BinaryWriter = Nothing

                    Try
                        If c = 0 Then
                            stream = IO.File.Open(strAttachFolder & strFID & wAttachFileName, IO.FileMode.Create)
                            pricing = New IO.BinaryWriter(stream)
                            pricing.Write(wByt)
                        End If
                        For i = 0 To 4
                            If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                                Exit For
                            End If
                        Next
                    Finally
                        If pricing IsNot Nothing Then pricing.Dispose()
                        If stream IsNot Nothing Then stream.Dispose()
                    End Try
                    PartDecode = ""
                Catch ex As Exception
                    MessageBox.Show(ex.ToString)
                    Exit Function
                End Try

            ElseIf wStrArry(0) = "audio" Or wStrArry(0) = "video" Or wStrArry(0) = "model" Then
                ' audio, video and model parts are handled like application parts, with base64
                ' decoding outside the Try.
                wAttachFileName = AttachFileNameOnly(getAttachFileName(wHeader, wContentTypeLower))
                Dim wByt() As Byte = System.Convert.FromBase64String(wBody)
                Dim stream As IO.Stream = Nothing
                Dim pricing As IO.BinaryWriter = Nothing

                Try
                    If c = 0 Then
                        stream = IO.File.Open(strAttachFolder & strFID & wAttachFileName, IO.FileMode.Create)
                        pricing = New IO.BinaryWriter(stream)
                        pricing.Write(wByt)
                    End If
                    For i = 0 To 4
                        If String.IsNullOrEmpty(AttachFilePath(i)) Then
                            AttachFilePath(i) = strAttachFolder & strFID & wAttachFileName
                            Exit For
                        End If
                    Next
                Finally
                    If pricing IsNot Nothing Then pricing.Dispose()
                    If stream IsNot Nothing Then stream.Dispose()
                End Try

                PartDecode = ""
            Else
                ' Types such as multipart produce no text and no file here.
                PartDecode = ""
            End If
        End If

        If wStrArry(0) = "text" Then
        ElseIf wContentType = "text/html" Then
        Else

        End If
    End Function

    ''' <summary>
    ''' Every character that is invalid in a file name becomes '_', so on Windows "a:b?.pdf" becomes
    ''' "a_b_.pdf". Because path separators are invalid too, the result stays a single name under
    ''' strAttachFolder. Nothing is passed through unchanged.
    ''' </summary>
    Private Function AttachFileNameOnly(ByVal name As String) As String
        If name Is Nothing Then Return name
        For Each ch As Char In IO.Path.GetInvalidFileNameChars()
            name = name.Replace(ch, "_"c)
        Next
        Return name
    End Function

    ''' <summary>
    ''' With m = 0, each failure is reported in a message box; any other m fails silently with -1.
    ''' On success the socket is left open, and its stream stays in _stream or _sslstream for the
    ''' commands that follow.
    ''' </summary>
    Function POP3ConnectTest(ByVal m As Short) As Short
        Dim objSocket As New System.Net.Sockets.TcpClient
        Dim wAPOP As String

        ' Plain TCP path: commands go out through SendData, and each reply is checked in _recMsg
        ' after ReceiveData.
        If blnSslReceive = False Then
            Try
                '１．POP3サーバに接続
                objSocket.Connect(strPOP3ServerName, POP3PortNum)
                _stream = objSocket.GetStream()
            Catch ex As Exception
                If m = 0 Then
                    MessageBox.Show("POP3サーバー名ならびにポート番号を確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                POP3ConnectTest = -1
                Exit Function
            End Try

            ' This reads the server greeting, which the APOP branch needs for its timestamp.
            ReceiveData()
            ' Apop = 0 selects USER/PASS; any other value selects APOP.
            If Apop = 0 Then
                '２．ユーザー名の送信
                SendData("USER " & strPop3Account & vbCrLf)
                ReceiveData()
                If _recMsg.StartsWith("+OK") Then
                    '３．パスワードの送信
                    SendData("PASS " & strPop3Password & vbCrLf)
                    ReceiveData()
                    ' The empty Then is the success case; it falls through to return 0.
                    If _recMsg.StartsWith("+OK") Then
                    Else
                        ' QUIT is sent and its reply read before the socket is closed, so the
                        ' server ends the session cleanly.
                        SendData("QUIT" & vbCrLf)
                        ReceiveData()
                        objSocket.Close()
                        If m = 0 Then
                            MessageBox.Show("アカウント・パスワードを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        POP3ConnectTest = -1
                        Exit Function
                    End If
                Else
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    objSocket.Close()
                    If m = 0 Then
                        MessageBox.Show("アカウントを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    POP3ConnectTest = -1
                    Exit Function
                End If
            Else
                'APOPにて送信

                Try
                    ' The timestamp is taken with its angle brackets. From "+OK POP3 ready
                    ' <1234.5678@srv>", '<' is at 15 and '>' at 29, so the length is 29 - 15 + 1 =
                    ' 15, which is the whole "<1234.5678@srv>". A greeting without '<' gives
                    ' IndexOf -1, Substring throws, and the Catch reports that APOP is not
                    ' supported.
                    wAPOP = _recMsg.Substring(_recMsg.IndexOf("<"c), _recMsg.IndexOf(">"c) - _recMsg.IndexOf("<"c) + 1)

                Catch ex As Exception
                    If m = 0 Then
                        MessageBox.Show("サーバーのAPOP対応を確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    POP3ConnectTest = -1
                    Exit Function
                End Try

                ' The digest is MD5 over the timestamp followed by the password, encoded with the
                ' system's default ANSI encoding. Each of the 16 bytes becomes two hex digits,
                ' giving 32 characters.
                wAPOP = wAPOP & strPop3Password
                Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
                Dim bs As Byte() = System.Text.Encoding.Default.GetBytes(wAPOP)
                Dim hash As Byte() = md5.ComputeHash(bs)
                Dim result As New System.Text.StringBuilder
                For Each b As Byte In hash
                    result.Append(b.ToString("x2"))
                Next
                wAPOP = result.ToString.ToLower

                ' The command takes the form "APOP user digest".
                SendData("APOP " & strPop3Account & " " & wAPOP & vbCrLf)
                ReceiveData()
                If _recMsg.StartsWith("+OK") Then

                Else
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    objSocket.Close()
                    If m = 0 Then
                        MessageBox.Show("ユーザー名・パスワードを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    POP3ConnectTest = -1
                    Exit Function
                End If
            End If
            ' This is reached only after every reply began with "+OK".
            POP3ConnectTest = 0

        Else
            Try
                ' With TLS on, only port 995 is accepted, where TLS starts right after connecting.
                ' The server name passed to AuthenticateAsClient is what the certificate is
                ' checked against, through ValidateServerCertificate.
                If POP3PortNum = 995 Then
                    objSocket.Connect(strPOP3ServerName, POP3PortNum)
                    _stream = objSocket.GetStream()
                    _sslstream = New System.Net.Security.SslStream(_stream, False, AddressOf ValidateServerCertificate, Nothing)
                    _sslstream.AuthenticateAsClient(strPOP3ServerName)
                Else
                    If m = 0 Then
                        MessageBox.Show("ポート番号を確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    POP3ConnectTest = -1
                    Exit Function
                End If
            Catch ex As Exception
                If m = 0 Then
                    MessageBox.Show("POP3サーバー名・ポート番号を確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                POP3ConnectTest = -1
                Exit Function
            End Try
            ' The greeting is read and discarded. This path always logs in with USER/PASS whatever
            ' Apop holds, and sends each command as UTF-8 bytes.
            ReadMessage(_sslstream)
            Dim sendBytes As Byte() = System.Text.Encoding.UTF8.GetBytes("USER " & strPop3Account & vbCrLf)
            _sslstream.Write(sendBytes)
            _sslstream.Flush()

            ' Each command is flushed before its reply is read, so the server has the full line
            ' before the code waits for an answer.
            If ReadMessage(_sslstream).StartsWith("+OK") Then
                sendBytes = System.Text.Encoding.UTF8.GetBytes("PASS " & strPop3Password & vbCrLf)
                _sslstream.Write(sendBytes)
                _sslstream.Flush()

                If ReadMessage(_sslstream).StartsWith("+OK") Then
                Else
                    ' Failed logins end with QUIT, then the TLS stream is closed before the
                    ' socket.
                    sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(sendBytes)
                    _sslstream.Flush()
                    ReadMessage(_sslstream)
                    _sslstream.Close()
                    objSocket.Close()
                    If m = 0 Then
                        MessageBox.Show("アカウント・パスワードを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    POP3ConnectTest = -1
                    Exit Function
                End If
            Else
                sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                _sslstream.Write(sendBytes)
                _sslstream.Flush()
                ReadMessage(_sslstream)
                _sslstream.Close()
                objSocket.Close()
                If m = 0 Then
                    MessageBox.Show("アカウントを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                POP3ConnectTest = -1
                Exit Function
            End If
            POP3ConnectTest = 0
        End If
    End Function

End Module
