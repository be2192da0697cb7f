' Pulls the Subject, From, To, Reply-To and Message-ID fields and the multipart/mixed boundary out
' of the raw header text held in the module-level tmpHeader, and turns MIME encoded words into
' plain strings. Each getter finds its field by searching a lower-cased copy for CRLF plus the
' field name. It then takes the rest of that line from the original text and unfolds continuation
' lines that begin with a space or tab. It decodes "=?charset?B?...?=" words through Base64Decode
' and GetString (ADODB.Stream), and "=?charset?Q?...?=" words through DecodeQPCharset (CDO).
' getHeaderSubject is the only routine here that fills tmpHeaderLow, which the From, To, Reply-To
' and Message-ID getters search, so it has to run first for each new tmpHeader. The other routines
' filter a subject by convSubject and PerSubject, cut a body part between boundaries, strip HTML
' to text, and write a DataSet table to a Shift-JIS CSV file.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text

Module MailCoding
    Private Const Base64Chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/"
    Private Const Decode16Chars As String = "0123456789ABCDEF"
    ''' <summary>
    ''' Returns 0 when tmpSubject passes the subject filter and -1 when it does not. PerSubject 1
    ''' needs an exact match with the trimmed convSubject, 0 needs the trimmed convSubject to occur
    ''' anywhere in tmpSubject, 2 passes every subject, and any other value fails. tmpSubject itself
    ''' is not trimmed, so with PerSubject 1 a subject " A" does not equal "A". In the partial-match
    ''' case an empty or all-space convSubject trims to "", and IndexOf("") is 0, so every subject
    ''' passes.
    ''' </summary>
    Public Function checkSubject(ByVal tmpSubject As String) As Short
        Try

            If PerSubject = 1 Then  '================2017.03.14 add==============
                '件名フィルタリング設定（２）が「完全一致」の場合
                If tmpSubject = convSubject.Trim Then
                    '表示する件名があった場合
                    Return 0
                Else
                    Return -1
                End If

            ElseIf PerSubject = 0 Then
                '件名フィルタリング設定（２）が「部分一致」の場合
                If tmpSubject.IndexOf(convSubject.Trim) >= 0 Then
                    '表示する件名があった場合
                    Return 0
                Else
                    Return -1
                End If

            ElseIf PerSubject = 2 Then
                '件名フィルタリング設定（２）が「表示する」の場合

                '表示する件名があった場合
                Return 0
            Else
                Return -1
            End If
        Catch ex As Exception
            ' Any exception, for example convSubject being Nothing when Trim is called, counts as
            ' a non-match.
            Return -1
        End Try
    End Function

    '''''メール件名取得関数''''''
    Public Function getHeaderSubject() As String
        ' Assigning the function name sets the default result. When no Subject field is found,
        ' control falls past the If block and the caller gets "0", not the empty string the other
        ' getters return.
        getHeaderSubject = "0"
        Dim intSubject As Integer
        Dim sp As Integer   'データ空白位置
        ' Seven slots each for line ends and line texts. While handling line i the loop fills slot
        ' i+1 with the next folded line, so the last pass (i = 5) writes slot 6.
        Dim ep() = New Integer(6) {}    'データ終了位置
        Dim dataSubject() = New String(6) {}    'Subjectデータ格納配列
        ' Upper-cased copies used only to locate encoded-word markers whatever the case of the
        ' charset name and of the B/Q letter; the positions found are then applied to dataSubject.
        Dim dataSubjectUp() = New String(6) {}    '
        Dim tmpSubject As String = ""  '受け渡し用
        Dim tmpQP As Integer
        Dim tmpB64 As Integer
        Dim tmpEPos As Integer 'Base64,QP終了位置
        Dim CharSet As String   'データの文字コード格納
        Dim cs_sep As Integer

        Dim EndFlg As Boolean
        ' Length of the field-name pattern that matched. Adding it to the match position makes the
        ' value start right after the colon.
        Dim tmpCHR As Short
        Dim cs_adj As Integer

        Dim tmpS As String = Nothing
        ' Kept at module level: the From, To, Reply-To and Message-ID getters search this copy and
        ' never refresh it themselves.
        tmpHeaderLow = tmpHeader.ToLower


        'subject取得
        intSubject = tmpHeaderLow.IndexOf(Chr(13) & Chr(10) & "subject" & ":")
        tmpCHR = 10
        If intSubject = -1 Then
            intSubject = tmpHeaderLow.IndexOf(Chr(13) & Chr(10) & "subject" & " :")
            tmpCHR = 11
            If intSubject = -1 Then
                intSubject = tmpHeaderLow.IndexOf("subject" & ":")
                tmpCHR = 8
                If intSubject = -1 Then
                    intSubject = tmpHeaderLow.IndexOf("subject" & " :")
                    tmpCHR = 9

                End If
            End If
        End If

        If intSubject <> -1 Then
            intSubject = intSubject + tmpCHR

            ' End of the first physical line of the value. With no CRLF after it, the value runs
            ' to the end of the header, and EndFlg stops the loop below after this line so no
            ' continuation is looked for.
            ep(0) = tmpHeader.IndexOf(Chr(13) & Chr(10), intSubject)
            EndFlg = False

            If ep(0) = -1 Then
                '最後まで空白無し
                ep(0) = tmpHeader.Length
                EndFlg = True
            End If

            If ep(0) >= 0 Then
                dataSubject(0) = tmpHeader.Substring(intSubject, ep(0) - intSubject).Trim()
                '取得した次のデータ
            Else
                dataSubject(0) = tmpHeader.Substring(intSubject).Trim()
                '取得した次のデータ
            End If

            ' An empty first line (CRLF straight after the colon) means the value starts on the
            ' next line. It is taken from the first "=?" after the break up to the following CRLF,
            ' and ep(0) moves to that line's end so unfolding continues from there. With no "=?"
            ' there, Substring receives -1 and throws, and the catch leaves the value empty.
            If ep(0) = intSubject Then
                ep(0) = tmpHeader.IndexOf(Chr(13) & Chr(10), intSubject + 2)
                tmpQP = tmpHeader.IndexOf("=?", intSubject + 2)
                Try
                    dataSubject(0) = tmpHeader.Substring(tmpQP, ep(0) - tmpQP).Trim()
                Catch ex As Exception
                    dataSubject(0) = ""
                End Try
            Else
                dataSubject(0) = tmpHeader.Substring(intSubject, ep(0) - intSubject).Trim()
            End If

            ' IndexOf gives -1 when there is no "=?", making cs_sep 1, so the test on 2 or more
            ' means an encoded word exists. The charset lies between "=?" and the next "?": for
            ' "=?UTF-8?B?..." cs_sep is 2 and CharSet is "UTF-8". This first word's charset is the
            ' only one searched for on every folded line.
            cs_sep = dataSubject(0).IndexOf("=?") + 2

            If cs_sep >= 2 Then
                CharSet = dataSubject(0).Substring(cs_sep, dataSubject(0).IndexOf("?", cs_sep) - cs_sep)
            Else
                CharSet = ""
            End If

            '*****************ISO-2022-JP-2*******************
            If CharSet.ToUpper = "ISO-2022-JP-2" Then
                CharSet = "iso-2022-jp"
                cs_adj = dataSubject(0).IndexOf("?B?") + 3
                dataSubject(0) = "=?ISO-2022-JP?B?" & dataSubject(0).Substring(cs_adj)
            End If
            '*********************************************************************** QP　2

            If dataSubject(0).ToLower.StartsWith("=?utf-8?q?=") AndAlso
                dataSubject(0).IndexOf("?=", 11) = -1 Then
                '"=?utf-8?q?=~" で始まっていて "?=改行" で終わらない場合
                tmpQP = tmpHeader.IndexOf("=?", intSubject)
                ' A UTF-8 Q word whose first byte is escaped, with no "?=" after its prefix on the
                ' first line, was folded across lines. The value is re-read from the raw header,
                ' from its "=?" through the first "?=" directly followed by CRLF, and the inner
                ' CRLFs are removed so the pieces form one word. The +2 keeps the "?=" and leaves
                ' ep(0) on the CRLF, so the continuation check starts after the joined lines.
                ep(0) = tmpHeader.IndexOf("?=" & vbCrLf, intSubject) + 2
                dataSubject(0) = tmpHeader.Substring(tmpQP, ep(0) - tmpQP).Trim()

                '改行を削除
                dataSubject(0) = dataSubject(0).Replace(vbCrLf, "")
            End If

            Dim CStype As Short
            ' Length of the "=?charset?X?" prefix: 2 for "=?", the charset, and 3 for "?B?" or
            ' "?Q?". For UTF-8 that is 5 + 5 = 10, so the payload of a word found at position p
            ' starts at p + 10.
            CStype = CharSet.Length + 5
            Dim CharSetU As String
            CharSetU = CharSet.ToUpper

            ' Each pass decodes one physical line and appends it to tmpSubject, which therefore
            ' holds the whole value decoded so far. The pass then reads the next folded line into
            ' slot i+1 or stops. A value folded over more than six lines keeps only its first six.
            For i As Integer = 0 To 5


                dataSubjectUp(i) = dataSubject(i).ToUpper
                If CharSet.ToUpper = "ISO-2022-JP-2" Then
                    cs_adj = dataSubject(i).IndexOf("?B?") + 3
                    dataSubject(i) = "=?ISO-2022-JP?B?" & dataSubject(i).Substring(cs_adj)
                End If

                '＊＊＊＊＊＊＊＊＊＊＊＊　件名にBase64,QPがある場合　＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊

                tmpB64 = dataSubjectUp(i).IndexOf("=?" & CharSetU & "?B?")
                tmpQP = dataSubjectUp(i).IndexOf("=?" & CharSetU & "?Q?")
                If tmpB64 >= 0 Then
                    sp = 0
                    ' Each pass appends the trimmed plain text from sp up to the next word, then
                    ' the decoded payload, and then moves sp past the word's "?=". Trimming drops
                    ' the space between adjacent words, so "Re: =?UTF-8?B?QQ==?= =?UTF-8?B?Qg==?="
                    ' gives "Re:AB". When no word is left, the next pass appends the trimmed tail
                    ' and leaves the loop.
                    Do
                        '二回目以降の処理（最初は飛ばし＊＊＊
                        If tmpB64 >= 0 Then
                            tmpSubject = tmpSubject & dataSubject(i).Substring(sp, tmpB64 - sp).Trim()
                        Else
                            tmpSubject = tmpSubject & dataSubject(i).Substring(sp).Trim()
                        End If

                        If tmpB64 >= 0 Then
                            ' The closing "?=" is searched from the payload start. Without one,
                            ' the loop ends at once and nothing from this word's "=?" onward is
                            ' appended.
                            tmpEPos = dataSubject(i).IndexOf("?=", tmpB64 + CStype)
                            If tmpEPos = -1 Then
                                tmpB64 = -1
                                GoTo Base64_Pass
                            End If
                            'データを取得し、デコード後に結合

                            tmpSubject = tmpSubject & ToSjis_ConvB(Base64Decode(dataSubject(i).Substring(tmpB64 + CStype, tmpEPos - (tmpB64 + CStype))), CharSet)
Base64_Pass:
                        End If
                        If tmpB64 = -1 Then
                            Exit Do
                        End If
                        ' Searched in the upper-case copy; the offsets fit the original because
                        ' only letters change case.
                        sp = dataSubjectUp(i).IndexOf("?=", tmpB64) + 2
                        tmpB64 = dataSubjectUp(i).IndexOf("=?" & CharSetU & "?B?", sp)

                    Loop While 1 = 1
                    dataSubject(i) = tmpSubject.Replace(vbCrLf, "")

                ElseIf tmpQP >= 0 Then

                    ' Only the first Q word on the line is decoded. Its decoded payload and the
                    ' trimmed text after its "?=" are appended; text before the word is not. A
                    ' missing "?=" makes Substring throw, and since this function has no Try, the
                    ' exception reaches the caller.
                    tmpSubject = tmpSubject & DecodeQPCharset(dataSubject(i).Substring(tmpQP + CStype, dataSubject(i).IndexOf("?=", tmpQP + CStype) - (tmpQP + CStype)), CharSet) & dataSubject(i).Substring(dataSubject(i).IndexOf("?=", tmpQP + CStype) + 2).Trim()

                    dataSubject(i) = tmpSubject.Replace(vbCrLf, "")

                Else
                    ' A line without encoded words is appended as it is, unless it carries the ESC
                    ' $B sequence of raw ISO-2022-JP text, which ToSjis_Conv converts to readable
                    ' characters.
                    If dataSubject(i).IndexOf(Chr(27) & "$B") = -1 Then
                        tmpSubject = tmpSubject & dataSubject(i)
                    Else
                        'キャラクターセットがISO-2022-JPなら
                        tmpSubject = tmpSubject & ToSjis_Conv(dataSubject(i), "iso-2022-jp")
                    End If


                    dataSubject(i) = tmpSubject.Replace(vbCrLf, "")
                End If

                ' tmpS keeps the latest cumulative value; it is what the function returns.
                tmpS = dataSubject(i)

                'データの取得が終了していたら
                If EndFlg = True Then
                    Exit For
                End If

                '次の行が空白もしくはTabから始まっているか
                If Mid(tmpHeader, ep(i) + 3, 1) = " " Then
                    ep(i + 1) = tmpHeader.IndexOf(Chr(13) & Chr(10), ep(i) + 3)
                    ' With no further CRLF the line runs to the end. On the next pass Mid past the
                    ' end returns an empty string, so the continuation test fails and the loop
                    ' ends.
                    If ep(i + 1) = -1 Then ep(i + 1) = tmpHeader.Length
                    ' Takes ep(i+1) − ep(i) characters from index ep(i)+2, which ends at index
                    ' ep(i+1)+1 and so includes the next CRLF; Trim strips it together with the
                    ' folding space. Example: ep(i)=40 and ep(i+1)=60 take indexes 42 to 61.
                    dataSubject(i + 1) = Mid(tmpHeader, ep(i) + 3, ep(i + 1) - ep(i)).Trim()
                    '空白
                ElseIf Mid(tmpHeader, ep(i) + 3, 1) = Chr(9) Then
                    ep(i + 1) = tmpHeader.IndexOf(Chr(13) & Chr(10), ep(i) + 3)
                    If ep(i + 1) = -1 Then ep(i + 1) = tmpHeader.Length
                    dataSubject(i + 1) = Mid(tmpHeader, ep(i) + 3, ep(i + 1) - ep(i)).Trim()
                    'Tabは取り除く
                    dataSubject(i + 1) = dataSubject(i + 1).Replace(Chr(9), "")
                Else
                    Exit For
                End If

            Next
            ' Outer white space and every NUL character are removed from the joined value.
            Return tmpS.Trim.Replace(Chr(0), "")



        End If

    End Function
    ''' <summary>
    ''' Returns the text between the first occurrence of boundary at or after index s and the next
    ''' occurrence, without either marker; line breaks next to the markers stay in the result.
    ''' Example: AllStr "xB12yB", boundary "B" and s 0 give a start of 1 + 1 = 2, an end of 5, and
    ''' the result "12y". A missing marker, or an s outside the string that makes IndexOf throw,
    ''' gives "".
    ''' </summary>
    Public Function PartExtract(AllStr As String, boundary As String, s As Integer) As String

        Dim boundary_S As Integer
        Dim boundary_E As Integer
        Dim ReturnStr As String

        Try


            boundary_S = AllStr.IndexOf(boundary, s)

            If boundary_S = -1 Then
                Return ""
            End If
            boundary_S += boundary.Length

            ' The search starts one character past the first marker's end, so a second marker
            ' directly adjacent to the first is skipped and a later one is used.
            boundary_E = AllStr.IndexOf(boundary, boundary_S + 1)

            If boundary_E = -1 Then
                Return ""
            End If

            If boundary_S < boundary_E Then
                ReturnStr = AllStr.Substring(boundary_S, boundary_E - boundary_S)
                Return ReturnStr
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    '''''メールFROM取得関数''''''
    Public Function getHeaderFrom() As String
        ' Same extraction as getHeaderSubject applied to the From field, with six slots and at
        ' most five decoded lines. Every failure, including a missing field or a malformed encoded
        ' word, returns "" through the Catch.
        Try
            Dim intFrom As Integer
            Dim sp As Integer   'データ空白位置
            Dim ep() = New Integer(5) {}    'データ終了位置
            Dim dataFrom() = New String(5) {}    'Fromデータ格納配列
            Dim dataFromUp() = New String(5) {}    '
            Dim tmpFrom As String = ""  '受け渡し用
            Dim tmpQP As Integer
            Dim tmpB64 As Integer
            Dim CharSet As String   'データの文字コード格納
            Dim cs_sep As Integer

            Dim EndFlg As Boolean
            Dim tmpCHR As Short

            Dim cs_adj As Integer
            Dim tmpF As String = Nothing

            intFrom = 0
            tmpCHR = 0

            ' 7 is CRLF plus "from:". The fallbacks follow the Subject order: CRLF "from :" (8),
            ' bare "from:" (5), bare "from :" (6).
            intFrom = tmpHeaderLow.IndexOf(Chr(13) & Chr(10) & "from" & ":")
            tmpCHR = 7

            If intFrom = -1 Then
                intFrom = tmpHeaderLow.IndexOf(Chr(13) & Chr(10) & "from" & " :")
                tmpCHR = 8

                If intFrom = -1 Then
                    intFrom = tmpHeaderLow.IndexOf("from" & ":")
                    tmpCHR = 5

                    If intFrom = -1 Then
                        intFrom = tmpHeaderLow.IndexOf("from" & " :")
                        tmpCHR = 6
                    End If
                End If
            End If



            If intFrom = -1 Then
                Return ""
            End If


            intFrom = intFrom + tmpCHR


            ep(0) = tmpHeader.IndexOf(Chr(13) & Chr(10), intFrom)
            EndFlg = False

            If ep(0) = -1 Then
                '最後まで空白無し
                ep(0) = tmpHeader.Length
                EndFlg = True
            End If

            If ep(0) >= 0 Then
                dataFrom(0) = tmpHeader.Substring(intFrom, ep(0) - intFrom).Trim()
                '取得した次のデータ
            Else
                dataFrom(0) = tmpHeader.Substring(intFrom).Trim()
                '取得した次のデータ
            End If

            If ep(0) = intFrom Then
                ep(0) = tmpHeader.IndexOf(Chr(13) & Chr(10), intFrom + 2)
                tmpQP = tmpHeader.IndexOf("=?", intFrom + 2)
                ' On an empty first line the value runs from the next "=?" to the next CRLF.
                ' Without "=?" the Substring throws and the Catch returns "".
                dataFrom(0) = tmpHeader.Substring(tmpQP, ep(0) - tmpQP).Trim()

            Else
                dataFrom(0) = tmpHeader.Substring(intFrom, ep(0) - intFrom).Trim()

            End If

            ' cs_sep is 1 when there is no "=?", so CharSet stays empty and every line is handled
            ' as plain text.
            cs_sep = dataFrom(0).IndexOf("=?") + 2

            If cs_sep >= 2 Then
                CharSet = dataFrom(0).Substring(cs_sep, dataFrom(0).IndexOf("?", cs_sep) - cs_sep)
            Else
                CharSet = ""
            End If

            '*****************ISO-2022-JP-2*******************
            If CharSet.ToUpper = "ISO-2022-JP-2" Then
                CharSet = "iso-2022-jp"
                cs_adj = dataFrom(0).IndexOf("?B?") + 3
                dataFrom(0) = "=?ISO-2022-JP?B?" & dataFrom(0).Substring(cs_adj)
            End If
            '*********************************************************************** QP　2

            If dataFrom(0).ToLower.StartsWith("=?utf-8?q?=") AndAlso
                dataFrom(0).IndexOf("?=", 11) = -1 Then
                '"=?utf-8?q?=~" で始まっていて "?=改行" で終わらない場合
                'Fwmailのtoのように次行と連結する場合があるので
                tmpQP = tmpHeader.IndexOf("=?", intFrom)
                ' Joins a UTF-8 Q word folded across lines, as in getHeaderSubject, and leaves
                ' ep(0) on the CRLF after its closing "?=".
                ep(0) = tmpHeader.IndexOf("?=" & vbCrLf, intFrom) + 2
                dataFrom(0) = tmpHeader.Substring(tmpQP, ep(0) - tmpQP).Trim()

                '改行を削除
                dataFrom(0) = dataFrom(0).Replace(vbCrLf, "")
            End If


            '*********************************************************************** QP　2

            Dim CStype As Short
            ' Prefix length "=?" + charset + "?B?"; the payload starts this far after the word's
            ' "=?".
            CStype = CharSet.Length + 5
            Dim CharSetU As String
            CharSetU = CharSet.ToUpper

            ' Up to five physical lines are decoded into tmpFrom; each pass fills slot i+1 for the
            ' next one.
            For i As Integer = 0 To 4

                '*******************************************ISO-2022-JP-2***************************
                If CharSet.ToUpper = "ISO-2022-JP-2" Then
                    cs_adj = dataFrom(i).IndexOf("?B?") + 3
                    dataFrom(i) = "=?ISO-2022-JP?B?" & dataFrom(i).Substring(cs_adj)
                End If

                '
                dataFromUp(i) = dataFrom(i).ToUpper


                '＊＊＊＊＊＊＊＊＊＊＊＊　件名にBase64,QPがある場合　＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊

                tmpB64 = dataFromUp(i).IndexOf("=?" & CharSetU & "?B?")
                tmpQP = dataFromUp(i).IndexOf("=?" & CharSetU & "?Q?")

                If tmpB64 >= 0 Then
                    sp = 0
                    Do
                        '二回目以降の処理（最初は飛ばし＊＊＊
                        If tmpB64 >= 0 Then
                            tmpFrom = tmpFrom & dataFrom(i).Substring(sp, tmpB64 - sp).Trim()
                        Else
                            tmpFrom = tmpFrom & dataFrom(i).Substring(sp).Trim()
                        End If

                        If tmpB64 >= 0 Then


                            ' A word without a closing "?=" ends the loop; nothing from that word
                            ' onward is appended.
                            If dataFrom(i).IndexOf("?=", tmpB64) = -1 Then
                                tmpB64 = -1
                                GoTo Base64_Pass
                            End If
                            'データを取得し、デコード後に結合

                            tmpFrom = tmpFrom & ToSjis_ConvB(Base64Decode(dataFrom(i).Substring(tmpB64 + CStype, dataFrom(i).IndexOf("?=", tmpB64) - (tmpB64 + CStype))), CharSet)
Base64_Pass:
                        End If
                        If tmpB64 = -1 Then
                            Exit Do
                        End If
                        sp = dataFromUp(i).IndexOf("?=", tmpB64) + 2
                        tmpB64 = dataFromUp(i).IndexOf("=?" & CharSetU & "?B?", sp)

                    Loop While 1 = 1
                    dataFrom(i) = tmpFrom.Replace(vbCrLf, "")

                ElseIf tmpQP >= 0 Then

                    ' Only the first Q word and the trimmed text after its "?=" are appended for
                    ' this line.
                    tmpFrom = tmpFrom & DecodeQPCharset(dataFrom(i).Substring(tmpQP + CStype, dataFrom(i).IndexOf("?=", tmpQP + CStype) - (tmpQP + CStype)), CharSet) & dataFrom(i).Substring(dataFrom(i).IndexOf("?=", tmpQP + CStype) + 2).Trim()

                    dataFrom(i) = tmpFrom.Replace(vbCrLf, "")
                Else
                    ' Raw ISO-2022-JP text is recognised by its ESC $B sequence and converted; any
                    ' other line is appended unchanged.
                    If dataFrom(i).IndexOf(Chr(27) & "$B") = -1 Then
                        tmpFrom = tmpFrom & dataFrom(i)
                    Else
                        'キャラクターセットがISO-2022-JPなら
                        tmpFrom = tmpFrom & ToSjis_Conv(dataFrom(i), "iso-2022-jp")
                    End If

                    dataFrom(i) = tmpFrom.Replace(vbCrLf, "")
                End If

                tmpF = dataFrom(i)
                If EndFlg = True Then
                    Exit For
                End If

                '次の行が空白もしくはTabから始まっているか
                If Mid(tmpHeader, ep(i) + 3, 1) = " " Then
                    ep(i + 1) = tmpHeader.IndexOf(Chr(13) & Chr(10), ep(i) + 3)
                    If ep(i + 1) = -1 Then ep(i + 1) = tmpHeader.Length
                    dataFrom(i + 1) = Mid(tmpHeader, ep(i) + 3, ep(i + 1) - ep(i)).Trim()
                    '空白
                ElseIf Mid(tmpHeader, ep(i) + 3, 1) = Chr(9) Then
                    ep(i + 1) = tmpHeader.IndexOf(Chr(13) & Chr(10), ep(i) + 3)
                    If ep(i + 1) = -1 Then ep(i + 1) = tmpHeader.Length
                    dataFrom(i + 1) = Mid(tmpHeader, ep(i) + 3, ep(i + 1) - ep(i)).Trim()
                    'Tabは取り除く
                    dataFrom(i + 1) = dataFrom(i + 1).Replace(Chr(9), "")
                Else
                    Exit For
                End If

            Next
            ' Unlike getHeaderSubject, NUL characters are left in the result.
            Return tmpF.Trim()


        Catch ex As Exception
            Return ""


        End Try

    End Function
    '''''メールTo取得関数''''''
    Public Function getHeaderTo() As String
        ' Same decoding as getHeaderFrom for the To field, over at most five physical lines. Only
        ' a "to:" at a line start is accepted, which keeps "Reply-To:" from matching, so a To on
        ' the very first header line is not found. There is no Try, so a malformed value raises an
        ' exception to the caller.
        Dim tmpTo As String = ""
        Dim intTo As Integer    'To:の位置
        Dim sp As Integer   'データ空白位置
        Dim ep() = New Integer(5) {}    'データ終了位置
        Dim dataTo() = New String(5) {}    'Toデータ格納配列
        Dim dataToUp() = New String(5) {}    '

        Dim tmpQP As Integer
        Dim tmpB64 As Integer
        Dim tmpChr As Short 'To:の文字数を格納

        Dim CharSet As String   'データの文字コード格納
        Dim cs_sep As Integer
        Dim tmpT As String = Nothing

        Dim EndFlg As Boolean   'ヘッダーの終了判定フラグ

        Dim cs_adj As Integer

        ' 5 is CRLF (2) plus "to:" (3).
        intTo = tmpHeaderLow.IndexOf(Chr(13) & Chr(10) & "to" & ":")
        tmpChr = 5

        If intTo = -1 Then
            Return ""
        End If

        intTo = intTo + tmpChr
        ep(0) = tmpHeader.IndexOf(Chr(13) & Chr(10), intTo)
        EndFlg = False

        If ep(0) = -1 Then
            '最後まで空白無し
            ep(0) = tmpHeader.Length
            EndFlg = True
        End If

        If ep(0) >= 0 Then
            dataTo(0) = tmpHeader.Substring(intTo, ep(0) - intTo).Trim()
            '取得した次のデータ
        Else
            dataTo(0) = tmpHeader.Substring(intTo).Trim()
            '取得した次のデータ
        End If

        If ep(0) = intTo Then
            ep(0) = tmpHeader.IndexOf(Chr(13) & Chr(10), intTo + 2)
            tmpQP = tmpHeader.IndexOf("=?", intTo + 2)
            ' The value starts on the next line. With no "=?" there, tmpQP is -1 and Substring
            ' throws to the caller.
            dataTo(0) = tmpHeader.Substring(tmpQP, ep(0) - tmpQP).Trim()

        Else
            dataTo(0) = tmpHeader.Substring(intTo, ep(0) - intTo).Trim()

        End If

        ' The charset of the first encoded word is taken for every folded line.
        cs_sep = dataTo(0).IndexOf("=?") + 2

        If cs_sep >= 2 Then
            CharSet = dataTo(0).Substring(cs_sep, dataTo(0).IndexOf("?", cs_sep) - cs_sep)
        Else
            CharSet = ""
        End If

        '*****************ISO-2022-JP-2*******************
        If CharSet.ToUpper = "ISO-2022-JP-2" Then
            CharSet = "iso-2022-jp"
            cs_adj = dataTo(0).IndexOf("?B?") + 3
            dataTo(0) = "=?ISO-2022-JP?B?" & dataTo(0).Substring(cs_adj)
        End If
        '*********************************************************************** QP　2

        If dataTo(0).ToLower.StartsWith("=?utf-8?q?=") AndAlso
            dataTo(0).IndexOf("?=", 11) = -1 Then
            '"=?utf-8?q?=~" で始まっていて "?=改行" で終わらない場合
            'Fwmailのtoのように次行と連結する場合があるので
            tmpQP = tmpHeader.IndexOf("=?", intTo)
            ' Joins a UTF-8 Q word folded across lines into one word and moves ep(0) to the CRLF
            ' after it.
            ep(0) = tmpHeader.IndexOf("?=" & vbCrLf, intTo) + 2
            dataTo(0) = tmpHeader.Substring(tmpQP, ep(0) - tmpQP).Trim()

            '改行を削除
            dataTo(0) = dataTo(0).Replace(vbCrLf, "")
        End If
        Dim CStype As Short
        ' For "ISO-2022-JP" this is 11 + 5 = 16, the length of "=?ISO-2022-JP?B?".
        CStype = CharSet.Length + 5
        Dim CharSetU As String
        CharSetU = CharSet.ToUpper

        ' Each pass appends one decoded physical line to tmpTo and then reads the next folded
        ' line, if any, into slot i+1.
        For i As Integer = 0 To 4

            If CharSet.ToUpper = "ISO-2022-JP-2" Then
                cs_adj = dataTo(0).IndexOf("?B?") + 3
                dataTo(0) = "=?ISO-2022-JP?B?" & dataTo(0).Substring(cs_adj)
            End If

            '

            dataToUp(i) = dataTo(i).ToUpper


            '＊＊＊＊＊＊＊＊＊＊＊＊　件名にBase64,QPがある場合　＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊

            tmpB64 = dataToUp(i).IndexOf("=?" & CharSetU & "?B?")
            tmpQP = dataToUp(i).IndexOf("=?" & CharSetU & "?Q?")

            If tmpB64 >= 0 Then
                '途中にBase64がある場合
                '**************Base64があった場合の処理*************
                'イメージ
                'To：アイウエオ =?CharSet?B?base64==? 行の終わり

                sp = 0
                ' Plain text before each word is trimmed and appended, then the decoded payload,
                ' then sp moves past "?=". The last pass appends the tail after the final word.
                Do
                    '二回目以降の処理（最初は飛ばし＊＊＊
                    If tmpB64 >= 0 Then
                        tmpTo = tmpTo & dataTo(i).Substring(sp, tmpB64 - sp).Trim()
                    Else
                        tmpTo = tmpTo & dataTo(i).Substring(sp).Trim()
                    End If

                    If tmpB64 >= 0 Then


                        ' An unterminated word stops the loop without appending it or anything
                        ' after it.
                        If dataTo(i).IndexOf("?=", tmpB64) = -1 Then
                            tmpB64 = -1
                            GoTo Base64_Pass
                        End If
                        'データを取得し、デコード後に結合


                        tmpTo = tmpTo & ToSjis_ConvB(Base64Decode(dataTo(i).Substring(tmpB64 + CStype, dataTo(i).IndexOf("?=", tmpB64) - (tmpB64 + CStype))), CharSet)
Base64_Pass:
                    End If
                    If tmpB64 = -1 Then
                        Exit Do
                    End If
                    sp = dataToUp(i).IndexOf("?=", tmpB64) + 2
                    tmpB64 = dataToUp(i).IndexOf("=?" & CharSetU & "?B?", sp)


                Loop While 1 = 1
                dataTo(i) = tmpTo.Replace(vbCrLf, "")


            ElseIf tmpQP >= 0 Then
                '途中にQPがある場合
                '**************QPがあった場合の処理*************
                'イメージ
                'To：アイウエオ =?CharSet?Q?QUOTEDPRINTABLE?= 行の終わり

                tmpTo = tmpTo & DecodeQPCharset(dataTo(i).Substring(tmpQP + CStype, dataTo(i).IndexOf("?=", tmpQP + CStype) - (tmpQP + CStype)), CharSet) & dataTo(i).Substring(dataTo(i).IndexOf("?=", tmpQP + CStype) + 2).Trim()

                ' tmpTo now holds every line decoded so far, with CRLFs removed.
                dataTo(i) = tmpTo.Replace(vbCrLf, "")
            Else
                If dataTo(i).IndexOf(Chr(27) & "$B") = -1 Then

                    tmpTo = tmpTo & dataTo(i)
                Else
                    'キャラクターセットがISO-2022-JPなら
                    tmpTo = tmpTo & ToSjis_Conv(dataTo(i), "iso-2022-jp")
                End If
                dataTo(i) = tmpTo.Replace(vbCrLf, "")
            End If


            tmpT = dataTo(i)
            If EndFlg = True Then
                Exit For
            End If

            '次の行が空白もしくはTabから始まっているか
            If Mid(tmpHeader, ep(i) + 3, 1) = " " Then
                ' A leading space continues the value; the taken text includes the next CRLF,
                ' which Trim removes.
                ep(i + 1) = tmpHeader.IndexOf(Chr(13) & Chr(10), ep(i) + 3)
                If ep(i + 1) = -1 Then ep(i + 1) = tmpHeader.Length
                dataTo(i + 1) = Mid(tmpHeader, ep(i) + 3, ep(i + 1) - ep(i)).Trim()
                '空白
            ElseIf Mid(tmpHeader, ep(i) + 3, 1) = Chr(9) Then
                ep(i + 1) = tmpHeader.IndexOf(Chr(13) & Chr(10), ep(i) + 3)
                If ep(i + 1) = -1 Then ep(i + 1) = tmpHeader.Length
                dataTo(i + 1) = Mid(tmpHeader, ep(i) + 3, ep(i + 1) - ep(i)).Trim()
                'Tabは取り除く
                dataTo(i + 1) = dataTo(i + 1).Replace(Chr(9), "")
            Else
                Exit For
            End If
        Next
        ' Returns the cumulative value of the last line handled, trimmed.
        Return tmpT.Trim()

    End Function
    ''' <summary>
    ''' Same code path as getHeaderTo, keyed on a "reply-to:" at a line start. There is no Try, so
    ''' malformed values raise exceptions to the caller.
    ''' </summary>
    Public Function getHeaderReplyTo() As String
        Dim tmpTo As String = ""
        Dim intTo As Integer    'Reply-To:の位置
        Dim sp As Integer   'データ空白位置
        Dim ep() = New Integer(5) {}    'データ終了位置
        Dim dataTo() = New String(5) {}    'Reply-Toデータ格納配列
        Dim dataToUp() = New String(5) {}    '

        Dim tmpQP As Integer
        Dim tmpB64 As Integer
        Dim tmpChr As Short 'Reply-To:の文字数を格納

        Dim CharSet As String   'データの文字コード格納
        Dim cs_sep As Integer
        Dim tmpT As String = Nothing

        Dim EndFlg As Boolean   'ヘッダーの終了判定フラグ

        Dim cs_adj As Integer

        intTo = tmpHeaderLow.IndexOf(Chr(13) & Chr(10) & "reply-to" & ":")
        ' 11 is CRLF (2) plus "reply-to:" (9).
        tmpChr = 11

        If intTo = -1 Then
            Return ""
        End If

        intTo = intTo + tmpChr
        ep(0) = tmpHeader.IndexOf(Chr(13) & Chr(10), intTo)
        EndFlg = False

        If ep(0) = -1 Then
            '最後まで空白無し
            ep(0) = tmpHeader.Length
            EndFlg = True
        End If

        If ep(0) >= 0 Then
            dataTo(0) = tmpHeader.Substring(intTo, ep(0) - intTo).Trim()
            '取得した次のデータ
        Else
            dataTo(0) = tmpHeader.Substring(intTo).Trim()
            '取得した次のデータ
        End If

        If ep(0) = intTo Then
            ep(0) = tmpHeader.IndexOf(Chr(13) & Chr(10), intTo + 2)
            tmpQP = tmpHeader.IndexOf("=?", intTo + 2)
            ' The value starts on the next line. With no "=?" there, Substring receives -1 and
            ' throws.
            dataTo(0) = tmpHeader.Substring(tmpQP, ep(0) - tmpQP).Trim()

        Else
            dataTo(0) = tmpHeader.Substring(intTo, ep(0) - intTo).Trim()

        End If

        cs_sep = dataTo(0).IndexOf("=?") + 2

        If cs_sep >= 2 Then
            CharSet = dataTo(0).Substring(cs_sep, dataTo(0).IndexOf("?", cs_sep) - cs_sep)
        Else
            CharSet = ""
        End If

        '*****************ISO-2022-JP-2*******************
        If CharSet.ToUpper = "ISO-2022-JP-2" Then
            CharSet = "iso-2022-jp"
            cs_adj = dataTo(0).IndexOf("?B?") + 3
            dataTo(0) = "=?ISO-2022-JP?B?" & dataTo(0).Substring(cs_adj)
        End If
        '*********************************************************************** QP　2

        If dataTo(0).ToLower.StartsWith("=?utf-8?q?=") AndAlso
            dataTo(0).IndexOf("?=", 11) = -1 Then
            '"=?utf-8?q?=~" で始まっていて "?=改行" で終わらない場合
            'Fwmailのtoのように次行と連結する場合があるので
            tmpQP = tmpHeader.IndexOf("=?", intTo)
            ' Joins a UTF-8 Q word folded across lines and moves ep(0) to the CRLF after its "?=".
            ep(0) = tmpHeader.IndexOf("?=" & vbCrLf, intTo) + 2
            dataTo(0) = tmpHeader.Substring(tmpQP, ep(0) - tmpQP).Trim()

            '改行を削除
            dataTo(0) = dataTo(0).Replace(vbCrLf, "")
        End If
        Dim CStype As Short
        CStype = CharSet.Length + 5
        Dim CharSetU As String
        CharSetU = CharSet.ToUpper

        ' Decodes up to five physical lines into tmpTo, filling slot i+1 with each continuation.
        For i As Integer = 0 To 4

            If CharSet.ToUpper = "ISO-2022-JP-2" Then
                cs_adj = dataTo(0).IndexOf("?B?") + 3
                dataTo(0) = "=?ISO-2022-JP?B?" & dataTo(0).Substring(cs_adj)
            End If

            '

            dataToUp(i) = dataTo(i).ToUpper


            '＊＊＊＊＊＊＊＊＊＊＊＊　件名にBase64,QPがある場合　＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊

            tmpB64 = dataToUp(i).IndexOf("=?" & CharSetU & "?B?")
            tmpQP = dataToUp(i).IndexOf("=?" & CharSetU & "?Q?")

            If tmpB64 >= 0 Then
                '途中にBase64がある場合
                '**************Base64があった場合の処理*************
                'イメージ
                'Reply-To：アイウエオ =?CharSet?B?base64==? 行の終わり

                sp = 0
                Do
                    '二回目以降の処理（最初は飛ばし＊＊＊
                    If tmpB64 >= 0 Then
                        tmpTo = tmpTo & dataTo(i).Substring(sp, tmpB64 - sp).Trim()
                    Else
                        tmpTo = tmpTo & dataTo(i).Substring(sp).Trim()
                    End If

                    If tmpB64 >= 0 Then


                        ' A word without "?=" ends the loop; it and the text after it are not
                        ' appended.
                        If dataTo(i).IndexOf("?=", tmpB64) = -1 Then
                            tmpB64 = -1
                            GoTo Base64_Pass
                        End If
                        'データを取得し、デコード後に結合


                        tmpTo = tmpTo & ToSjis_ConvB(Base64Decode(dataTo(i).Substring(tmpB64 + CStype, dataTo(i).IndexOf("?=", tmpB64) - (tmpB64 + CStype))), CharSet)
Base64_Pass:
                    End If
                    If tmpB64 = -1 Then
                        Exit Do
                    End If
                    sp = dataToUp(i).IndexOf("?=", tmpB64) + 2
                    tmpB64 = dataToUp(i).IndexOf("=?" & CharSetU & "?B?", sp)


                Loop While 1 = 1
                dataTo(i) = tmpTo.Replace(vbCrLf, "")


            ElseIf tmpQP >= 0 Then
                '途中にQPがある場合
                '**************QPがあった場合の処理*************
                'イメージ
                'Reply-To：アイウエオ =?CharSet?Q?QUOTEDPRINTABLE?= 行の終わり

                tmpTo = tmpTo & DecodeQPCharset(dataTo(i).Substring(tmpQP + CStype, dataTo(i).IndexOf("?=", tmpQP + CStype) - (tmpQP + CStype)), CharSet) & dataTo(i).Substring(dataTo(i).IndexOf("?=", tmpQP + CStype) + 2).Trim()

                dataTo(i) = tmpTo.Replace(vbCrLf, "")
            Else
                If dataTo(i).IndexOf(Chr(27) & "$B") = -1 Then

                    tmpTo = tmpTo & dataTo(i)
                Else
                    'キャラクターセットがISO-2022-JPなら
                    tmpTo = tmpTo & ToSjis_Conv(dataTo(i), "iso-2022-jp")
                End If
                dataTo(i) = tmpTo.Replace(vbCrLf, "")
            End If


            tmpT = dataTo(i)
            If EndFlg = True Then
                Exit For
            End If

            '次の行が空白もしくはTabから始まっているか
            If Mid(tmpHeader, ep(i) + 3, 1) = " " Then
                ' Continuation line: text from after the CRLF through the next CRLF, trimmed.
                ep(i + 1) = tmpHeader.IndexOf(Chr(13) & Chr(10), ep(i) + 3)
                If ep(i + 1) = -1 Then ep(i + 1) = tmpHeader.Length
                dataTo(i + 1) = Mid(tmpHeader, ep(i) + 3, ep(i + 1) - ep(i)).Trim()
                '空白
            ElseIf Mid(tmpHeader, ep(i) + 3, 1) = Chr(9) Then
                ep(i + 1) = tmpHeader.IndexOf(Chr(13) & Chr(10), ep(i) + 3)
                If ep(i + 1) = -1 Then ep(i + 1) = tmpHeader.Length
                dataTo(i + 1) = Mid(tmpHeader, ep(i) + 3, ep(i + 1) - ep(i)).Trim()
                'Tabは取り除く
                dataTo(i + 1) = dataTo(i + 1).Replace(Chr(9), "")
            Else
                Exit For
            End If
        Next
        ' The cumulative decoded value, trimmed.
        Return tmpT.Trim()


    End Function

    ''' <summary>
    ''' Returns the first line of the Message-ID value with every angle bracket removed, so
    ''' "&lt;x&gt;" becomes "x"; folded continuation lines are not read. A missing field or any
    ''' exception gives "".
    ''' </summary>
    Public Function getHeaderMessageID() As String
        Try
            Dim intMId As Integer    'Message-ID:の位置
            Dim ep As Integer    'データ終了位置
            Dim dataMId As String    'Message-IDデータ
            Dim tmpChr As Short 'Message-ID:の文字数を格納

            intMId = tmpHeaderLow.IndexOf(Chr(13) & Chr(10) & "message-id:")
            ' 13 is CRLF (2) plus "message-id:" (11).
            tmpChr = 13

            If intMId = -1 Then
                Return ""
            End If

            intMId = intMId + tmpChr
            ep = tmpHeader.IndexOf(Chr(13) & Chr(10), intMId)

            If ep = -1 Then
                '最後まで空白無し
                ep = tmpHeader.Length
            End If

            If ep >= 0 Then
                dataMId = tmpHeader.Substring(intMId, ep - intMId).Trim()
                '取得した次のデータ
            Else
                dataMId = tmpHeader.Substring(intMId).Trim()
                '取得した次のデータ
            End If

            dataMId = dataMId.Replace("<", "")
            dataMId = dataMId.Replace(">", "")


            Return dataMId


        Catch ex As Exception
            Return ""
        End Try


    End Function

    ''' <summary>
    ''' Writes inpText to an ADODB text stream as Shift_JIS bytes, rewinds, and reads the same bytes
    ''' back decoded with inpCharset. Characters in the ASCII range keep their byte values in
    ''' Shift_JIS, so 7-bit ISO-2022-JP text carried as characters comes back decoded. Any failure,
    ''' such as an unknown charset name, returns "".
    ''' </summary>
    Public Function ToSjis_Conv(ByRef inpText As String, ByRef inpCharset As String) As String
        Try
            Dim m_strm As ADODB.Stream
            Dim tmpText As String
            m_strm = New ADODB.Stream
            m_strm.Open()
            m_strm.Type = ADODB.StreamTypeEnum.adTypeText
            m_strm.Charset = "Shift_JIS"
            m_strm.WriteText(inpText, ADODB.StreamWriteEnum.adWriteChar)
            ' ADODB.Stream lets Type and Charset change only at position 0, so the stream is
            ' rewound before switching to reading.
            m_strm.Position = 0
            m_strm.Type = ADODB.StreamTypeEnum.adTypeText
            m_strm.Charset = inpCharset
            ' -1 is adReadAll: the whole remaining stream is read.
            tmpText = m_strm.ReadText(-1)
            m_strm.Close()
            Return tmpText
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Thin wrapper that returns Nothing on failure instead of throwing.
    ''' </summary>
    Public Function ToSjis_ConvB(ByRef Bin As Byte(), ByRef inpCharset As String) As String
        Try
            Return GetString(Bin, inpCharset)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes the bytes to a binary ADODB stream, rewinds, and switches to text with the given
    ''' charset so that ReadText decodes them. Any failure, including an unknown charset name,
    ''' returns Nothing.
    ''' </summary>
    Public Function GetString(ByRef Bin() As Byte, ByVal encoding As String) As String
        Try
            Dim m_strm As ADODB.Stream
            Dim tmpText As String
            m_strm = New ADODB.Stream
            m_strm.Open()
            m_strm.Type = ADODB.StreamTypeEnum.adTypeBinary
            m_strm.Write(Bin)
            m_strm.Position = 0
            m_strm.Type = ADODB.StreamTypeEnum.adTypeText
            m_strm.Charset = encoding
            tmpText = m_strm.ReadText(-1)
            m_strm.Close()
            Return tmpText

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Invalid Base64, for example a payload whose length is not a multiple of four, shows the
    ''' exception text in a dialog box and returns Nothing.
    ''' </summary>
    Public Function Base64Decode(strData As String) As Byte()
        Try
            Return System.Convert.FromBase64String(strData)
        Catch ex As Exception
            MessageBox.Show(ex.ToString())
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses a CDO body part set to UTF-8 and quoted-printable. Plain text written to the decoded
    ''' stream is read back encoded from the encoded stream. Flush pushes the written text through
    ''' before the read. Late-bound, so the result is typed Object.
    ''' </summary>
    Public Function EncodeQP(ByVal s As String)
        With CreateObject("CDO.Message").BodyPart
            .Charset = "UTF-8"
            .ContentTransferEncoding = "quoted-printable"
            With .GetDecodedContentStream
                .WriteText(s)
                .Flush()
            End With
            Return .GetEncodedContentStream.ReadText()
        End With
    End Function

    ''' <summary>
    ''' The quoted-printable bytes are decoded with strCharset. An unknown strCharset makes
    ''' getCodePage return -1, and Encoding.GetEncoding throws for it.
    ''' </summary>
    Public Function DecodeQPCharset(ByVal qp As String, ByVal strCharset As String)

        Dim tmp As String   '受け渡し用
        Dim tmp1 As String

        ' The reverse of EncodeQP: the QP text is written as ASCII into the encoded stream, then
        ' the body part's charset is set and the decoded stream reads it as text.
        With CreateObject("CDO.Message").BodyPart
            .Charset = "ascii"
            .ContentTransferEncoding = "quoted-printable"
            With .GetEncodedContentStream
                .WriteText(qp)
                .Flush()
            End With

            .Charset = strCharset
            Dim rs = .GetDecodedContentStream
            tmp = rs.ReadText(1)
            ' A leading byte-order mark, U+FEFF, is dropped; any other first character is put back
            ' in front of the rest.
            If tmp = ChrW(&HFEFF) Then
                tmp1 = rs.ReadText
            Else
                tmp1 = tmp & rs.ReadText
            End If

            ' Upper-cased so the UTF-8 comparison ignores case; getCodePage also compares
            ' case-insensitively.
            strCharset = strCharset.ToUpper


            If strCharset = "UTF-8" Then
                Return tmp1

            Else
                '文字列をbyte配列に変換し、指定の文字コードの文字列に変換


                Dim encoding1 As Encoding = Encoding.UTF8
                ' The text is converted to UTF-8 bytes, then to the target encoding, and decoded
                ' with that same encoding. Characters the target cannot represent come back as its
                ' replacement character; the rest is unchanged.
                Dim toEncoding As Encoding = Encoding.GetEncoding(getCodePage(strCharset))

                Dim byt_str As Byte() = Encoding.UTF8.GetBytes(tmp1)
                Dim Convbytes As Byte() = Encoding.Convert(encoding1, toEncoding, byt_str)

                Return toEncoding.GetString(Convbytes)
            End If
        End With

    End Function


    ''' <summary>
    ''' Decodes quoted-printable text as UTF-8 through CDO and returns the text as read, with the
    ''' first characters read separately and joined back to the rest.
    ''' </summary>
    Public Function DecodeQP(ByVal qp As String)


        Dim tmp As String   '受け渡し用

        With CreateObject("CDO.Message").BodyPart
            .Charset = "ascii"
            .ContentTransferEncoding = "quoted-printable"
            With .GetEncodedContentStream
                .WriteText(qp)
                .Flush()
            End With
            .Charset = "UTF-8"
            With .GetDecodedContentStream
                tmp = .ReadText(2)
                If tmp = ChrW(&HFEFF) Then


                    Return .ReadText
                Else

                    Return tmp & .ReadText
                End If
            End With

        End With
    End Function

    ''' <summary>
    ''' Same as DecodeQP with the decoding charset given by cs.
    ''' </summary>
    Public Function DecodeQP2(ByVal qp As String, ByVal cs As String)


        Dim tmp As String   '受け渡し用


        With CreateObject("CDO.Message").BodyPart
            .Charset = "ascii"
            .ContentTransferEncoding = "quoted-printable"
            With .GetEncodedContentStream
                .WriteText(qp)
                .Flush()
            End With
            .Charset = cs
            With .GetDecodedContentStream
                tmp = .ReadText(2)
                If tmp = ChrW(&HFEFF) Then
                    Return .ReadText

                Else

                    Return tmp & .ReadText
                End If
            End With

        End With
    End Function

    '''''''''コードページ=チャーコードの取得
    Public Function getCodePage(ByVal CharCode As String) As Integer
        Dim enc As Encoding
        Dim ei As EncodingInfo
        ' Linear search of the installed encodings by exact name, ignoring case; "shift_jis" gives
        ' 932. Aliases not equal to an encoding's Name give -1.
        For Each ei In Encoding.GetEncodings
            enc = ei.GetEncoding
            If (ei.Name.ToLower = CharCode.ToLower) Then
                Return ei.CodePage
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Strips script and noscript elements, then every tag, then empty lines, so "a\n\nb" becomes
    ''' "a\nb". Any exception returns "".
    ''' </summary>
    Public Function UntaggedText(ByVal strHtml As String) As String
        Try
            UntaggedText = ""
            ' Lazy and single-line: each match runs from "<script" or "<noscript" to the nearest
            ' following "script>", across line breaks.
            Dim regScript As Regex = New Regex("<(no)?script.*?script>",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            ' Each tag is removed up to its first ">". Entities such as "&amp;" are left as they
            ' are, and lines holding only spaces survive the blank-line pass.
            Dim regTag As Regex = New Regex("<.*?>", RegexOptions.Singleline)
            ' Script要素を除去
            strHtml = regScript.Replace(strHtml, "")
            ' タグを除去
            strHtml = regTag.Replace(strHtml, "")
            ' 空行を除去
            strHtml = Regex.Replace(strHtml, "^\r?\n", "", RegexOptions.Multiline)
            Return strHtml
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Writes column names as the first line, then one line per row, comma-separated with CRLF
    ''' endings. Values use their default string form, quoted when they hold a comma, quote or line
    ''' break, and DBNull becomes empty. The file is overwritten in Shift-JIS, so characters it
    ''' cannot represent are replaced.
    ''' </summary>
    Public Sub ExportCSV(ByVal DataSource As System.Data.DataSet,
   ByVal DataMember As String, ByVal DataTarget As String)

        Dim objSb As New System.Text.StringBuilder()
        Dim objDt As System.Data.DataTable
        Dim ix As Integer
        Dim iy As Integer
        ' The table is looked up by name; all values are written as text with no type formatting
        ' beyond ToString.
        objDt = DataSource.Tables(DataMember)

        '出力するための文字列を組み立てる
        'ヘッダーの出力
        For ix = 0 To objDt.Columns.Count - 1
            ' Column names are written as they are, without CsvValue quoting.
            objSb.Append(objDt.Columns(ix).ColumnName)
            If ix < objDt.Columns.Count - 1 Then
                objSb.Append(",")
            End If
        Next ix
        objSb.Append(vbCrLf)
        'データ行の出力
        For ix = 0 To objDt.Rows.Count - 1
            For iy = 0 To objDt.Columns.Count - 1
                ' DBNull.ToString() is "", so null cells come out empty.
                objSb.Append(CsvValue(objDt.Rows(ix).Item(iy).ToString()))
                If iy < objDt.Columns.Count - 1 Then
                    objSb.Append(",")
                End If
            Next iy
            objSb.Append(vbCrLf)
        Next ix
        Dim newfile As System.IO.StreamWriter = Nothing
        ' The whole CSV is built in memory first; the file is opened only for a single write,
        ' replacing any existing file.
        Try
            ' 出力するCSVファイル作成
            newfile = New System.IO.StreamWriter(DataTarget, False,
                    System.Text.Encoding.GetEncoding("shift-jis"))

            newfile.Write(objSb.ToString())
            newfile.Flush()
            newfile.Close()
        Catch ex As Exception
            Throw ex
        Finally
            ' Also runs after a successful write. A second Close on a StreamWriter has no further
            ' effect.
            If newfile IsNot Nothing Then newfile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Quotes a value only when it contains a comma, a double quote, CR or LF, doubling inner
    ''' quotes: a"b becomes "a""b" and 1,2 becomes "1,2". Leading and trailing spaces are not
    ''' quoted.
    ''' </summary>
    Public Function CsvValue(ByVal value As String) As String
        If value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & value.Replace("""", """""") & """"
        End If
        Return value
    End Function

    ''' <summary>
    ''' Returns the boundary parameter of a multipart/mixed Content-Type, quotes removed, or "" when
    ''' there is none. It makes its own lower-cased copy, so it does not depend on tmpHeaderLow.
    ''' </summary>
    Public Function getBoundary() As String

        Dim sp As Integer
        Dim ep As Integer
        Dim tmpStr As String
        Dim tmpHeaderl As String = Nothing


        tmpHeaderl = tmpHeader.ToLower


        Try

            ' Needs exactly one space after the colon and the type as written; any other multipart
            ' type, or other spacing, gives "".
            sp = tmpHeaderl.IndexOf(Chr(13) & Chr(10) & "content-type: multipart/mixed;")
            Dim tmpS As Short = 30
            If sp = -1 Then
                Return ""
            End If

            ' The search starts 30 characters after the match start, still inside the matched
            ' text, so "boundary=" on the same line or on a folded line below is found.
            sp = tmpHeaderl.IndexOf("boundary=", sp + 30)
            tmpS = 9
            If sp = -1 Then
                Return ""
            End If
            sp = sp + tmpS

            ' The value is cut from the original header, so its case is kept; it runs to the end
            ' of that line.
            ep = tmpHeader.IndexOf(Chr(13) & Chr(10), sp)

            If ep = -1 Then
                '最後まで空白無し
                ep = tmpHeader.Length
            End If

            If ep >= 0 Then
                tmpStr = tmpHeader.Substring(sp, ep - sp).Trim()
                '取得した次のデータ
            Else
                tmpStr = tmpHeader.Substring(sp).Trim()
                '取得した次のデータ
            End If

            ' Removes every double quote, so boundary="abc" gives abc.
            tmpStr = tmpStr.Replace("""", "")

            Return tmpStr

        Catch ex As Exception
            Return ""
        End Try

    End Function
End Module
