' Looks up field values in the mail text held in the module-level arrays mailText and mailNo,
' where consecutive entries with the same mailNo value form one logical field spread over several
' lines. getMailStrE searches from a caller-supplied index for a line starting with a literal key
' and moves that index forward like a cursor, while getMailStrH matches a header name before a
' colon, ignoring case, over all lines. Both join continuation lines with line feeds, depending on
' the field type and dbFileTypeFlag. serchFieldName and serchFieldNameE map a line's label to an
' index into DBField or ExcelField and return 0 when nothing matches.
Option Strict Off
Option Explicit On

Partial Module Module_Main

    '******************************************************************************
    ' @(f)getMailStrE
    '******************************************************************************
    Function getMailStrE(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef rtnStr As Object, ByVal NextKey As String) As Short

        Dim tmpField As String
        Dim i, j As Integer
        Dim wkText As String
        Dim cNext As String

        ' Returns 0 on success and -1 only when an exception reaches the outer handler, in which
        ' case rtnStr is left untouched; when no line matches, rtnStr becomes an empty string.
        tmpField = "" : getMailStrE = 0 : cNext = ""


        Try
            For i = startNo To mailTextNo

                ' If tmpStr has leading or trailing whitespace, the line is compared untrimmed so
                ' that whitespace counts; otherwise the line is trimmed first, so key "Name:"
                ' matches "  Name: Bob".
                If (tmpStr.Length - Trim(tmpStr).Length) > 0 Then
                    wkText = mailText(i)
                Else
                    wkText = mailText(i).Trim
                End If

                ' A line shorter than the key cannot match, and checking this first keeps
                ' Substring from being asked for more characters than exist.
                If wkText.Length < tmpStr.Length Then
                    cNext = ""
                Else
                    Try
                        cNext = wkText.Substring(0, tmpStr.Length)
                    Catch ex As Exception
                        cNext = ""
                    End Try
                End If

                If cNext = tmpStr Then

                    j = mailNo(i)
                    ' The value is everything after the key, with leading spaces kept; only
                    ' trailing whitespace is removed at the end.
                    tmpField = wkText.Substring(tmpStr.Length, wkText.Length - tmpStr.Length)

                    ' Flag values not listed here have no case and no Exit For, so the scan goes
                    ' on and a later matching line overwrites tmpField; the last match wins.
                    Select Case dbFileTypeFlag
                        Case 0, 1, 20, 21, 30
                            If (tmpType = 201) Or (tmpType = 203) Then
                                For j = i + 1 To mailTextNo
                                    If mailNo(j) = mailNo(i) Then
                                        tmpField = tmpField & vbLf & mailText(j)
                                    Else
                                        ' On the first line of a different block, i is set back to
                                        ' the last line of the current block, and j = mailTextNo
                                        ' ends the inner loop. Example: a match at 5, with 6 and 7
                                        ' in the same block and 8 not, gives startNo = 7. If the
                                        ' block runs to the end of the text, i stays at the
                                        ' matched line.
                                        i = j - 1
                                        j = mailTextNo
                                    End If
                                Next
                                startNo = i : Exit For ' Return '
                            ElseIf (tmpType = 200) Or (tmpType = 202) Then
                                ' A size of 255 or less keeps only the first line and leaves
                                ' startNo unchanged.
                                If tmpSize <= 255 Then
                                    Exit For ' Return '
                                End If
                                For j = i + 1 To mailTextNo
                                    If mailNo(j) = mailNo(i) Then
                                        tmpField = tmpField & vbLf & mailText(j)
                                    Else
                                        i = j - 1
                                        j = mailTextNo
                                    End If
                                Next
                                startNo = i : Exit For ' Return '
                            End If
                            ' Any other field type takes a single line, and the cursor moves to
                            ' the line after it.
                            startNo = i + 1
                            Exit For ' Return '

                        Case 10, 11

                            ' In these formats lines end in a CR. A CR found after the first
                            ' character is taken to be the last character, and that last character
                            ' is dropped.
                            If tmpField.IndexOf(ControlChars.Cr) > 0 Then
                                tmpField = tmpField.Substring(0, tmpField.Length - 1)
                            End If
                            For j = i + 1 To mailTextNo
                                If mailNo(j) = mailNo(i) Then
                                    ' Each continuation line loses its last character, its CR; an
                                    ' empty continuation line makes Substring throw, and the outer
                                    ' handler then returns -1.
                                    If NextKey = "" Then
                                        If tmpField <> "" Then
                                            tmpField = tmpField & vbLf & mailText(j).Substring(0, mailText(j).Length - 1)
                                        Else
                                            tmpField = mailText(j).Substring(0, mailText(j).Length - 1)
                                        End If
                                    Else
                                        ' A non-empty NextKey ends the gathering at the first
                                        ' continuation line that contains it anywhere; i is not
                                        ' moved then, so startNo stays on the matched line.
                                        If mailText(j).IndexOf(NextKey) <> -1 Then
                                            Exit For
                                        End If
                                        If tmpField <> "" Then
                                            tmpField = tmpField & vbLf & mailText(j).Substring(0, mailText(j).Length - 1)
                                        Else
                                            tmpField = mailText(j).Substring(0, mailText(j).Length - 1)
                                        End If
                                    End If
                                Else
                                    i = j - 1
                                    j = mailTextNo
                                End If
                            Next
                            startNo = i : Exit For ' Return '

                        Case 40

                            ' Flag 40 uses types 12 and 13 in the same roles that 201/203 and
                            ' 200/202 have for the flags above.
                            If (tmpType = 12) Then
                                For j = i + 1 To mailTextNo
                                    If mailNo(j) = mailNo(i) Then
                                        tmpField = tmpField & vbLf & mailText(j)
                                    Else
                                        i = j - 1
                                        j = mailTextNo
                                    End If
                                Next
                                startNo = i : Exit For ' Return '
                            ElseIf (tmpType = 13) Then
                                If tmpSize <= 255 Then
                                    Exit For ' Return '
                                End If
                                For j = i + 1 To mailTextNo
                                    If mailNo(j) = mailNo(i) Then
                                        tmpField = tmpField & vbLf & mailText(j)
                                    Else
                                        i = j - 1
                                        j = mailTextNo
                                    End If
                                Next
                                startNo = i : Exit For ' Return '
                            End If
                            startNo = i + 1
                            Exit For ' Return '
                    End Select
                End If
            Next i

            ' Only flags 10 and 11 cap the result at 255 characters; Cut255 is set to 1 when this
            ' happens and is never reset here.
            If (dbFileTypeFlag = 10 Or dbFileTypeFlag = 11) Then

                If tmpField.Length > 255 Then
                    tmpField = tmpField.Substring(0, 255)
                    Cut255 = 1
                End If

            End If
            ' TrimEnd also removes trailing CR and LF characters left by the joins.
            rtnStr = tmpField.TrimEnd()
            getMailStrE = 0

        Catch ex As Exception
            ' The message box appears before -1 is returned.
            MessageBox.Show("getMailStrEの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            getMailStrE = -1
        End Try

    End Function

    '******************************************************************************
    ' @(f)getMailStrH
    '******************************************************************************
    Function getMailStrH(ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef tmpOfs As Short, ByRef rtnStr As Object) As Short
        Dim i, j As Integer, tmpField As String, WKStart As Integer
        Dim IYK As Short

        tmpField = ""
        Dim wkTmpStr As String = LCase(tmpStr)

        For i = 1 To mailTextNo
            ' IYK is the colon's position in the left-trimmed line; requiring it to be above 0
            ' skips lines without a colon or with nothing before it.
            IYK = mailText(i).TrimStart.IndexOf(":")

            If IYK > 0 Then
                ' The name before the colon is compared to tmpStr ignoring case in three forms: as
                ' written, with hyphens turned into underscores, and with an underscore in front,
                ' so "content-type" matches "content_type".
                If LCase(RTrim(Left(LTrim(mailText(i)), IYK))) = wkTmpStr Or
                    LCase(Replace(RTrim(Left(LTrim(mailText(i)), IYK)), "-", "_")) = wkTmpStr Or
                    LCase("_" & RTrim(Left(LTrim(mailText(i)), IYK))) = wkTmpStr Then

                    j = mailNo(i)
                    ' Mid is 1-based, so IYK + 2 starts right after the colon: for "Subject: Hi",
                    ' IYK is 7 and the value is " Hi".
                    tmpField = Mid(LTrim(mailText(i)), IYK + 2, mailText(i).Length)

                    ' Types 201 and 203 gather continuation lines for every flag, before the flag
                    ' 10/11 handling below.
                    If tmpType = 203 Or tmpType = 201 Then
                        For WKStart = i + 1 To mailTextNo
                            If mailNo(WKStart) = mailNo(i) Then
                                tmpField = tmpField & vbLf & mailText(WKStart)
                            Else
                                i = WKStart - 1
                                WKStart = mailTextNo
                            End If
                        Next
                        Exit For
                    End If

                    If (dbFileTypeFlag = 10 Or dbFileTypeFlag = 11) Then

                        ' InStr is 1-based, so a result above 1 means a CR after the first
                        ' character, which is then taken as the final character and removed.
                        If InStr(tmpField, ControlChars.Cr) > 1 Then
                            tmpField = Left(tmpField, tmpField.Length - 1)
                        End If

                        For WKStart = i + 1 To mailTextNo
                            If mailNo(WKStart) = mailNo(i) Then
                                ' Continuation lines without a CR after their first character are
                                ' skipped rather than appended.
                                If InStr(mailText(WKStart), ControlChars.Cr) > 1 Then
                                    If tmpField <> "" Then
                                        tmpField = tmpField & vbLf &
                                                    Left(mailText(WKStart), mailText(WKStart).Length - 1)
                                    Else
                                        tmpField = Left(mailText(WKStart), mailText(WKStart).Length - 1)
                                    End If
                                End If
                            Else
                                i = WKStart - 1
                                WKStart = mailTextNo
                            End If
                        Next
                        Exit For
                    End If

                    ' Type 202 keeps only the first line when the size is 255 or less, as in
                    ' getMailStrE.
                    If tmpType = 202 Then
                        If tmpSize <= 255 Then
                            Exit For ' Return '
                        End If
                        For WKStart = i + 1 To mailTextNo
                            If mailNo(WKStart) = mailNo(i) Then
                                tmpField = tmpField & vbLf & mailText(WKStart)
                            Else
                                i = WKStart - 1
                                WKStart = mailTextNo
                            End If
                        Next
                        Exit For
                    ElseIf tmpType = 12 And dbFileTypeFlag = 40 Then
                        For WKStart = i + 1 To mailTextNo
                            If mailNo(WKStart) = mailNo(i) Then
                                tmpField = tmpField & vbLf & mailText(WKStart)
                            Else
                                i = WKStart - 1
                                WKStart = mailTextNo
                            End If
                        Next
                        Exit For
                    ElseIf tmpType = 13 And dbFileTypeFlag = 40 Then
                        If tmpSize <= 255 Then
                            Exit For ' Return '
                        End If
                        For WKStart = i + 1 To mailTextNo
                            If mailNo(WKStart) = mailNo(i) Then
                                tmpField = tmpField & vbLf & mailText(WKStart)
                            Else
                                i = WKStart - 1
                                WKStart = mailTextNo
                            End If
                        Next
                        Exit For
                    End If
                    Exit For
                End If
            End If

        Next i

        ' RTrim removes only spaces, so a trailing CR left after it is removed here: "abc" & vbCr
        ' & " " becomes "abc".
        If Right(RTrim(tmpField), 1) = vbCr Then
            rtnStr = Left(RTrim(tmpField), RTrim(tmpField).Length - 1)
        Else
            rtnStr = RTrim(tmpField)
        End If
        ' Always returns 0; with no exception handler, any error reaches the caller.
        getMailStrH = 0

    End Function

    '******************************************************************************
    ' @(f)serchFieldName
    '******************************************************************************
    Function serchFieldName(ByRef tmpStr As String) As Short

        Dim tmp1, tmp2 As Short
        Dim spStr As Short

        ' Returns the 1-based DBField index, or 0 when no field matches or an exception is
        ' swallowed.
        spStr = 0 : serchFieldName = 0
        Try
            ' The separator depends only on Separator, so it is the same on each pass; codes 11 to
            ' 15 are the full-width forms of codes 1 to 5, and any unlisted code falls back to an
            ' ASCII colon.
            For tmp1 = 1 To fieldNum
                If Separator = 1 Then
                    tmp2 = tmpStr.IndexOf(":")
                ElseIf Separator = 2 Then
                    tmp2 = tmpStr.IndexOf(";")
                ElseIf Separator = 3 Then
                    tmp2 = tmpStr.IndexOf("=")
                ElseIf Separator = 4 Then
                    tmp2 = tmpStr.IndexOf("-")
                ElseIf Separator = 5 Then
                    tmp2 = tmpStr.IndexOf("]")
                    spStr = 1
                ElseIf Separator = 11 Then
                    tmp2 = tmpStr.IndexOf("：")
                ElseIf Separator = 12 Then
                    tmp2 = tmpStr.IndexOf("；")
                ElseIf Separator = 13 Then
                    tmp2 = tmpStr.IndexOf("＝")
                ElseIf Separator = 14 Then
                    tmp2 = tmpStr.IndexOf("－")
                ElseIf Separator = 15 Then
                    tmp2 = tmpStr.IndexOf("］")
                    spStr = 1
                ElseIf Separator = 21 Then
                    tmp2 = tmpStr.IndexOf("】")
                    spStr = 1
                Else
                    tmp2 = tmpStr.IndexOf(":")
                End If


                ' A separator at position 0, or none at all, never matches.
                If tmp2 > 0 Then
                    If spStr = 0 Then
                        Dim s1 As String
                        Dim s2 As String

                        s1 = DBField(tmp1).name.Trim
                        s2 = tmpStr.Substring(0, tmp2).TrimEnd()

                        ' These comparisons are case-sensitive, unlike getMailStrH: the trimmed
                        ' field name must equal the label, the label with an underscore in front,
                        ' or the label with hyphens turned into underscores.
                        If (s1 = s2) Or (s1 = "_" & s2) Or (s1 = Replace(s2, "-", "_")) Then
                            serchFieldName = tmp1
                            Exit For ' Return '
                        End If
                    ElseIf spStr = 1 Then
                        Dim s1 As String
                        Dim s2 As String

                        s1 = DBField(tmp1).name.Trim
                        ' Bracket separators skip the opening character: with Separator 5,
                        ' "[Name]x" gives tmp2 = 5 and label "Name".
                        s2 = tmpStr.Substring(1, tmp2 - 1).TrimEnd()

                        If (s1 = s2) Or (s1 = "_" & s2) Or (s1 = Replace(s2, "-", "_")) Then
                            serchFieldName = tmp1
                            Exit For ' Return '
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
        End Try

    End Function

    '******************************************************************************
    ' @(f)serchFieldNameE
    '******************************************************************************
    Function serchFieldNameE(ByRef tmpStr As String, ByRef ExcelCount As Short) As Short

        Dim tmp1 As Short

        Try
            ' The search starts at ExcelCount so the caller can skip earlier entries; the first
            ' ExcelName that is a prefix of tmpStr wins.
            For tmp1 = ExcelCount To ExcelFieldNum
                If tmpStr.StartsWith(ExcelField(tmp1).ExcelName) Then
                    serchFieldNameE = tmp1
                    Exit Function
                End If
            Next
            serchFieldNameE = 0

        Catch ex As Exception
            ' Any exception, such as a null tmpStr, gives -1, which is kept apart from the 0 that
            ' means no match.
            serchFieldNameE = -1
        End Try

    End Function

End Module
