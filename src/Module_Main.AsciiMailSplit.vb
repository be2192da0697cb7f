' Splits a raw mail message s, whose top-level header must already be in the shared tmpHeader,
' into a header and a text body to display. It returns them joined by a blank line with the body
' decoded, or "" when no body was chosen or any step throws. The outer Content-Type picks the
' path: multipart/mixed and related walk every boundary-delimited part through PartExtract,
' alternative and report look only at their first two parts, message/rfc822 looks inside the
' enclosed message, and anything else splits s at its first blank line. Afterwards the transfer
' encoding and charset are read from the chosen text and stored in the shared strTransferEncoding
' and strHeaderChar. They select conversion through ToSjis_Conv, DecodeQPCharset or Base64Decode
' with ToSjis_ConvB; strHeaderType and AttachFilePath are also overwritten.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Partial Module Module_Main

    ''' <summary>
    ''' s is the whole raw message, with the outer header first. c is used only as the second
    ''' argument of PartDecode.
    ''' </summary>
    Public Function AsciiMailSplit(ByVal s As String, ByVal c As Byte) As String

        Try
            ' tmp keeps the outer header so that each chosen part header is appended to it, and
            ' the returned header block starts with the message header.
            Dim tmp As String = tmpHeader
            Dim headerLower As String = tmpHeader.ToLower
            ' headerLength is used after the branches to skip the outer header at the front of
            ' SaveFileTemp when looking for the part's own encoding and charset.
            Dim headerLength As Integer = tmpHeader.Length

            Dim AllHeader As String = Nothing
            Dim AllBoby As String = Nothing
            Dim SaveFileTemp As String = Nothing

            Dim file As String
            ' The shared results are reset so values from an earlier message do not carry over; an
            ' empty strHeaderChar triggers the charset lookup near the end.
            strHeaderChar = ""
            strTransferEncoding = ""
            ' strHeaderType comes from the outer header only and decides which of the branches
            ' below runs.
            strHeaderType = getContentType(tmpHeader, headerLower)

            Dim tmpPart() As String = Nothing
            ' AttachFilePath slots 0 to 4 are cleared before any part is processed.
            For i As Int16 = 0 To 4
                AttachFilePath(i) = ""
            Next

            'スプリット後の処理
            If strHeaderType = "multipart/mixed" OrElse strHeaderType = "multipart/related" Then

                ' "boundary=" is searched after "content-type", and 9 is the length of
                ' "boundary=". The offset comes from the lowercase copy, but the text is cut from
                ' tmpHeader, so the boundary keeps its case; ASCII lowercasing keeps the lengths
                ' equal.
                Dim iBoundary As Integer = headerLower.IndexOf("boundary=", headerLower.IndexOf("content-type")) + 9
                Dim iBoundaryEND As Integer = headerLower.IndexOf(vbCrLf, iBoundary)
                ' When the boundary parameter ends the header, no CRLF follows it, so the value
                ' runs to the end of the header.
                If iBoundaryEND = -1 Then iBoundaryEND = headerLower.Length
                file = tmpHeader.Substring(iBoundary, iBoundaryEND - iBoundary)
                AllHeader = tmp
                ' For example, boundary="XyZ" gives the value "XyZ" with quotes, which becomes the
                ' delimiter marker "--XyZ".
                file = "--" & file.Replace("""", "")


                ' The last occurrence is the closing delimiter "--XyZ--", because it begins with
                ' the marker. If the marker is absent, iEnd is -1, the loop never runs, and
                ' SaveFileTemp stays Nothing, so the function returns "".
                Dim iEnd As Integer = s.LastIndexOf(file)
                Dim iPos As Integer = 0
                Dim iCount As Short = 0
                While iPos <= iEnd
                    If iCount = 0 Then
                        ' The first pass searches from the start of s; later passes search from
                        ' just past the previous marker.
                        iPos = s.IndexOf(file)
                        ' tmpPart grows by one slot per part, keeping the earlier parts.
                        ReDim tmpPart(iCount)
                    Else
                        iPos = s.IndexOf(file, iPos + file.Length)
                        ReDim Preserve tmpPart(iCount)
                    End If
                    ' Reaching the closing delimiter ends the walk before an empty trailing part
                    ' is extracted.
                    If iPos = iEnd Then 'remain last boundary
                        Exit While
                    End If

                    tmpPart(iCount) = PartExtract(s, file, iPos)
                    Dim ctmp As String = getContentType(tmpPart(iCount), tmpPart(iCount).ToLower)
                    ' For a nested multipart/alternative, only its first two subparts are
                    ' examined, and the first text/plain one is used. The header becomes the outer
                    ' header plus the subpart header, and the body is whatever follows the
                    ' subpart's first blank line.
                    If ctmp = "multipart/alternative" Then
                        Dim tmpPart2(1) As String
                        ' This is the same boundary lookup as for the outer header, but without
                        ' the end-of-text fallback, so a CRLF must follow the boundary value.
                        Dim iBoundary2 As Integer = tmpPart(iCount).IndexOf("boundary=", tmpPart(iCount).ToLower.IndexOf("content-type")) + 9

                        Dim iBoundaryEND2 As Integer = tmpPart(iCount).IndexOf(vbCrLf, iBoundary2)

                        Dim file2 As String = tmpPart(iCount).Substring(iBoundary2, iBoundaryEND2 - iBoundary2)

                        file2 = "--" & file2.Replace("""", "")
                        ' The second subpart is searched from an offset equal to the first
                        ' subpart's length.
                        tmpPart2(0) = PartExtract(tmpPart(iCount), file2, 0)
                        If getContentType(tmpPart2(0), tmpPart2(0).ToLower) = "text/plain" Then
                            AllHeader = tmp & tmpPart2(0).Substring(0, tmpPart2(0).IndexOf(vbCrLf & vbCrLf))
                            AllBoby = tmpPart2(0).Substring(tmpPart2(0).IndexOf(vbCrLf & vbCrLf) + 4)
                            SaveFileTemp = tmp & tmpPart2(0)
                        Else
                            tmpPart2(1) = PartExtract(tmpPart(iCount), file2, tmpPart2(0).Length)
                            If getContentType(tmpPart2(1), tmpPart2(1).ToLower) = "text/plain" Then
                                AllHeader = tmp & tmpPart2(1).Substring(0, tmpPart2(1).IndexOf(vbCrLf & vbCrLf))
                                AllBoby = tmpPart2(1).Substring(tmpPart2(1).IndexOf(vbCrLf & vbCrLf) + 4)
                                SaveFileTemp = tmp & tmpPart2(1)
                            End If
                        End If

                    ElseIf ctmp = "multipart/related" Then
                        ' A nested multipart/related may itself begin with a
                        ' multipart/alternative, which adds a third level of the same two-subpart
                        ' search.
                        Dim tmpPart2(1) As String
                        Dim iBoundary2 As Integer = tmpPart(iCount).IndexOf("boundary=", tmpPart(iCount).ToLower.IndexOf("content-type")) + 9

                        Dim iBoundaryEND2 As Integer = tmpPart(iCount).IndexOf(vbCrLf, iBoundary2)

                        Dim file2 As String = tmpPart(iCount).Substring(iBoundary2, iBoundaryEND2 - iBoundary2)

                        file2 = "--" & file2.Replace("""", "")
                        tmpPart2(0) = PartExtract(tmpPart(iCount), file2, 0)
                        If getContentType(tmpPart2(0), tmpPart2(0).ToLower) = "text/plain" Then
                            AllHeader = tmp & tmpPart2(0).Substring(0, tmpPart2(0).IndexOf(vbCrLf & vbCrLf))
                            AllBoby = tmpPart2(0).Substring(tmpPart2(0).IndexOf(vbCrLf & vbCrLf) + 4)
                            SaveFileTemp = tmp & tmpPart2(0)
                        ElseIf getContentType(tmpPart2(0), tmpPart2(0).ToLower) = "multipart/alternative" Then
                            Dim tmpPart3(1) As String
                            Dim iBoundary3 As Integer = tmpPart2(0).IndexOf("boundary=", tmpPart2(0).ToLower.IndexOf("content-type")) + 9
                            Dim iBoundaryEND3 As Integer = tmpPart2(0).IndexOf(vbCrLf, iBoundary3)
                            Dim file3 As String = tmpPart2(0).Substring(iBoundary3, iBoundaryEND3 - iBoundary3)
                            file3 = "--" & file3.Replace("""", "")
                            ' The third level repeats the two-subpart rule: the first subpart is
                            ' used if it is text/plain, otherwise the second is tried.
                            tmpPart3(0) = PartExtract(tmpPart2(0), file3, 0)

                            If getContentType(tmpPart3(0), tmpPart3(0).ToLower) = "text/plain" Then
                                AllHeader = tmp & tmpPart3(0).Substring(0, tmpPart3(0).IndexOf(vbCrLf & vbCrLf))
                                AllBoby = tmpPart3(0).Substring(tmpPart3(0).IndexOf(vbCrLf & vbCrLf) + 4)
                                SaveFileTemp = tmp & tmpPart3(0)
                            Else
                                tmpPart3(1) = PartExtract(tmpPart2(0), file3, tmpPart3(0).Length)
                                If getContentType(tmpPart3(1), tmpPart3(1).ToLower) = "text/plain" Then
                                    AllHeader = tmp & tmpPart3(1).Substring(0, tmpPart3(1).IndexOf(vbCrLf & vbCrLf))
                                    AllBoby = tmpPart3(1).Substring(tmpPart3(1).IndexOf(vbCrLf & vbCrLf) + 4)
                                    SaveFileTemp = tmp & tmpPart3(1)
                                End If
                            End If
                        Else
                            ' The first subpart is neither text/plain nor alternative, so only the
                            ' second subpart is checked for text/plain.
                            tmpPart2(1) = PartExtract(tmpPart(iCount), file2, tmpPart2(0).Length)
                            If getContentType(tmpPart2(1), tmpPart2(1).ToLower) = "text/plain" Then
                                AllHeader = tmp & tmpPart2(1).Substring(0, tmpPart2(1).IndexOf(vbCrLf & vbCrLf))
                                AllBoby = tmpPart2(1).Substring(tmpPart2(1).IndexOf(vbCrLf & vbCrLf) + 4)
                                SaveFileTemp = tmp & tmpPart2(1)
                            End If
                        End If

                    ElseIf ctmp = "text/plain" AndAlso getDisposition(tmpPart(iCount), tmpPart(iCount).ToLower) <> "attachment" Then
                        ' A top-level text/plain part does not update AllHeader, which keeps the
                        ' value set earlier (tmp at first). A text/plain attachment goes to
                        ' PartDecode below, so it is saved instead of replacing the body.
                        AllBoby = tmpPart(iCount).Substring(tmpPart(iCount).IndexOf(vbCrLf & vbCrLf) + 4)
                        ' SaveFileTemp is replaced rather than extended here, which discards any
                        ' PartDecode output gathered from earlier parts.
                        SaveFileTemp = tmp & tmpPart(iCount)
                    Else
                        ' Every other part goes through PartDecode. A non-empty result must
                        ' contain a blank line, or the Substring calls throw. Results accumulate
                        ' into SaveFileTemp after tmp, which leads it once.
                        Dim tmpSaveFileTemp As String = PartDecode(tmpPart(iCount), c)
                        If tmpSaveFileTemp <> "" Then
                            AllHeader = tmp & tmpSaveFileTemp.Substring(0, tmpSaveFileTemp.IndexOf(vbCrLf & vbCrLf))
                            AllBoby = tmpSaveFileTemp.Substring(tmpSaveFileTemp.IndexOf(vbCrLf & vbCrLf) + 4)

                            If String.IsNullOrEmpty(SaveFileTemp) Then
                                SaveFileTemp = tmp & vbCrLf & vbCrLf & tmpSaveFileTemp
                            Else
                                SaveFileTemp = SaveFileTemp & vbCrLf & vbCrLf & tmpSaveFileTemp
                            End If
                        End If
                    End If
                    ' Each text/plain or decoded part found later replaces AllHeader and AllBoby,
                    ' so the last one chosen in part order is the body that is returned.
                    iCount += 1S
                End While
            ElseIf strHeaderType = "multipart/alternative" OrElse strHeaderType = "multipart/report" Then

                ' A top-level alternative or report message has no part loop. If neither of its
                ' first two parts is text/plain, SaveFileTemp stays Nothing and "" is returned.
                AllHeader = tmp
                Dim iBoundary As Integer = headerLower.IndexOf("boundary=", headerLower.IndexOf("content-type")) + 9
                Dim iBoundaryEND As Integer = headerLower.IndexOf(vbCrLf, iBoundary)
                If iBoundaryEND = -1 Then
                    iBoundaryEND = headerLower.Length
                End If
                file = tmpHeader.Substring(iBoundary, iBoundaryEND - iBoundary)

                file = "--" & file.Replace("""", "")
                ReDim tmpPart(1)
                ' PartExtract is given the whole message s and starts its search at offset 0 for
                ' the first part.
                tmpPart(0) = PartExtract(s, file, 0)
                If getContentType(tmpPart(0), tmpPart(0).ToLower) = "text/plain" Then
                    AllHeader = tmp & tmpPart(0).Substring(0, tmpPart(0).IndexOf(vbCrLf & vbCrLf))
                    AllBoby = tmpPart(0).Substring(tmpPart(0).IndexOf(vbCrLf & vbCrLf) + 4)
                    SaveFileTemp = tmp & tmpPart(0)
                Else
                    tmpPart(1) = PartExtract(s, file, tmpPart(0).Length)
                    If getContentType(tmpPart(1), tmpPart(1).ToLower) = "text/plain" Then
                        AllHeader = tmp & tmpPart(1).Substring(0, tmpPart(1).IndexOf(vbCrLf & vbCrLf))
                        AllBoby = tmpPart(1).Substring(tmpPart(1).IndexOf(vbCrLf & vbCrLf) + 4)
                        SaveFileTemp = tmp & tmpPart(1)
                    End If
                End If

            ElseIf strHeaderType = "message/rfc822" Then
                ' s starts with the outer header, so the enclosed message begins after the first
                ' blank line. Its own header ends at the next blank line; if there is none,
                ' Substring throws and the function returns "".
                Dim bodySep As Integer = s.IndexOf(vbCrLf & vbCrLf)
                Dim bodyContent As String = s.Substring(bodySep + 4).Trim
                Dim bodySep2 As Integer = bodyContent.IndexOf(vbCrLf & vbCrLf)
                Dim tmpHeader2 As String = bodyContent.Substring(0, bodySep2)
                Dim tmp2 As String = tmpHeader2
                Dim headerLower2 As String = tmp2.ToLower
                ' Only an enclosed multipart/alternative is split. In that case the result's
                ' header starts with the enclosed header tmp2 instead of the outer one.
                Select Case getContentType(tmp2, headerLower2)
                    Case "multipart/alternative"
                        Dim iBoundary As Integer = headerLower2.IndexOf("boundary=", headerLower2.IndexOf("content-type")) + 9
                        Dim iBoundaryEND As Integer = headerLower2.IndexOf(vbCrLf, iBoundary)
                        If iBoundaryEND = -1 Then iBoundaryEND = headerLower2.Length
                        file = tmpHeader2.Substring(iBoundary, iBoundaryEND - iBoundary)

                        file = "--" & file.Replace("""", "")
                        ReDim tmpPart(1)
                        tmpPart(0) = PartExtract(bodyContent, file, 0)
                        If getContentType(tmpPart(0), tmpPart(0).ToLower) = "text/plain" Then
                            AllHeader = tmp2 & tmpPart(0).Substring(0, tmpPart(0).IndexOf(vbCrLf & vbCrLf))
                            AllBoby = tmpPart(0).Substring(tmpPart(0).IndexOf(vbCrLf & vbCrLf) + 4)
                            SaveFileTemp = tmp2 & tmpPart(0)
                        Else
                            tmpPart(1) = PartExtract(bodyContent, file, tmpPart(0).Length)
                            If getContentType(tmpPart(1), tmpPart(1).ToLower) = "text/plain" Then
                                AllHeader = tmp2 & tmpPart(1).Substring(0, tmpPart(1).IndexOf(vbCrLf & vbCrLf))
                                AllBoby = tmpPart(1).Substring(tmpPart(1).IndexOf(vbCrLf & vbCrLf) + 4)
                                SaveFileTemp = tmp2 & tmpPart(1)
                            End If
                        End If
                    Case Else
                        ' Any other enclosed type keeps the whole message. AllHeader is tmp
                        ' followed by s's own header block, so the outer header appears twice.
                        AllHeader = tmp & s.Substring(0, s.IndexOf(vbCrLf & vbCrLf))
                        AllBoby = s.Substring(s.IndexOf(vbCrLf & vbCrLf) + 4)
                        SaveFileTemp = s

                End Select

            Else
                ' For a single-part message, the header and body are split at the first blank
                ' line. If s has no blank line, Substring throws and the result is "".
                AllHeader = s.Substring(0, s.IndexOf(vbCrLf & vbCrLf))
                AllBoby = s.Substring(s.IndexOf(vbCrLf & vbCrLf) + 4)
                SaveFileTemp = s
            End If

            If Not String.IsNullOrEmpty(SaveFileTemp) Then
                ' Trailing whitespace is trimmed first, so that one final "." can then be removed.
                SaveFileTemp = SaveFileTemp.TrimEnd()
                If SaveFileTemp.EndsWith(".") Then
                    SaveFileTemp = SaveFileTemp.Substring(0, SaveFileTemp.Length - 1)
                End If
                Dim smalltmpHeader As String = Nothing
                Dim smalltmpHeaderLower As String = Nothing
                ' Most paths start SaveFileTemp with tmp, so skipping headerLength characters
                ' leaves the chosen part's own headers first. For example, with a 300-character
                ' header and 1000 characters of text, characters 300 onward are searched.
                If SaveFileTemp.Length > headerLength Then
                    smalltmpHeader = SaveFileTemp.Substring(headerLength)
                    smalltmpHeaderLower = smalltmpHeader.ToLower
                Else
                    smalltmpHeader = ""
                    smalltmpHeaderLower = ""
                End If

                ' The part's headers are tried first; the full text, including the outer header,
                ' is searched only when the result is "unknown".
                strTransferEncoding = getTransferEncoding(smalltmpHeader, smalltmpHeaderLower)
                If strTransferEncoding = "unknown" Then
                    strTransferEncoding = getTransferEncoding(SaveFileTemp, SaveFileTemp.ToLower)
                End If


                ' The charset follows the same order: part headers first, then the full text.
                If strHeaderChar = "" Then
                    strHeaderChar = getCharset(smalltmpHeader, smalltmpHeaderLower)
                    If strHeaderChar = "" Then
                        strHeaderChar = getCharset(SaveFileTemp, SaveFileTemp.ToLower)
                    End If
                End If
                If strTransferEncoding = "unknown" Then
                    strTransferEncoding = getTransferEncoding(SaveFileTemp, SaveFileTemp.ToLower)
                End If

                ' Changing utf-8 text from 7bit to 8bit means none of the conversion branches
                ' below matches. The trimmed text is then returned without conversion.
                If strHeaderChar = "utf-8" And strTransferEncoding = "7bit" Then
                    strTransferEncoding = "8bit"
                End If

                ' For 7bit, the result is rebuilt from AllHeader and the converted AllBoby,
                ' replacing the trimmed SaveFileTemp.
                If strTransferEncoding = "7bit" Then
                    SaveFileTemp = AllHeader & vbCrLf & vbCrLf & ToSjis_Conv(AllBoby, strHeaderChar)
                ElseIf strTransferEncoding = "quoted-printable" Then
                    ' For quoted-printable, the result is rebuilt in the same way, with the body
                    ' decoded using the detected charset.
                    SaveFileTemp = AllHeader + vbCrLf + vbCrLf + DecodeQPCharset(AllBoby, strHeaderChar)

                ElseIf strTransferEncoding = "base64" Then


                    ' Mid and InStr are 1-based. bX takes the text up to and including the first
                    ' character of the blank-line sequence, and bX2 takes everything after it. If
                    ' SaveFileTemp has no blank line, s is split instead.
                    Dim bX As String = Mid(SaveFileTemp, 1, InStr(SaveFileTemp, vbCrLf & vbCrLf))
                    Dim bX2 As String = Mid(SaveFileTemp, InStr(SaveFileTemp, vbCrLf & vbCrLf) + 4)
                    If InStr(SaveFileTemp, vbCrLf & vbCrLf) = 0 Then
                        bX = Mid(s, 1, InStr(s, vbCrLf & vbCrLf))
                        bX2 = Mid(s, InStr(s, vbCrLf & vbCrLf) + 4)
                    End If

                    bX2 = bX2.Trim
                    ' The body may start with another header block. If that block mentions base64
                    ' past its first character, it is removed from the data and kept in lowercase
                    ' so it can be put back above the decoded text.
                    Dim iSepTmp As Integer = bX2.IndexOf(vbCrLf & vbCrLf)

                    Dim AdditionalHeader As String = Nothing
                    If iSepTmp > 0 Then
                        AdditionalHeader = bX2.Substring(0, iSepTmp).ToLower
                        If AdditionalHeader.IndexOf("base64") > 0 Then
                            bX2 = bX2.Substring(iSepTmp + 4)
                        Else
                            AdditionalHeader = ""
                        End If
                    End If
                    ' Line breaks are removed so that Base64Decode gets one continuous string;
                    ' empty data leaves aAllBoby as "".
                    bX2 = Replace(bX2, vbCrLf, "")
                    Dim aAllBoby As String = ""
                    If Not String.IsNullOrEmpty(bX2) Then

                        aAllBoby = ToSjis_ConvB(Base64Decode(bX2), strHeaderChar)
                    End If
                    ' Decoded text that uses bare LF line ends is converted to CRLF, so it matches
                    ' the rest of the result.
                    If aAllBoby.IndexOf(vbCrLf) = -1 Then
                        aAllBoby = aAllBoby.Replace(vbLf, vbCrLf)
                    End If

                    If AdditionalHeader = "" Then

                        ' The result is the header part, a blank line, and the decoded body with a
                        ' trailing CRLF.
                        SaveFileTemp = bX & vbCrLf & vbCrLf & aAllBoby & vbCrLf
                    Else
                        SaveFileTemp = bX & vbCrLf & vbCrLf & AdditionalHeader & vbCrLf & vbCrLf & aAllBoby & vbCrLf
                    End If
                ElseIf strHeaderChar = "iso-2022-jp" Then
                    ' An iso-2022-jp body with any other encoding, such as 8bit, is still
                    ' converted from AllBoby.
                    SaveFileTemp = AllHeader & vbCrLf & vbCrLf & ToSjis_Conv(AllBoby, strHeaderChar)
                End If

                Return SaveFileTemp
            Else
                ' No branch chose a body or any decoded part, so the caller gets "".
                Return ""
            End If

        Catch ex As Exception

            ' Any exception, including one from the Substring calls on text without a blank line,
            ' also yields "". The caller cannot tell a failure from a message with no body.
            Return ""
        End Try



    End Function

End Module
