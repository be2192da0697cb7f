' Fills at most one database field value from a single text line by finding the configured
' separator, reading the label before it and matching that label against the field names in
' DBField. A matching line is filled either from a stored header string or from getMailStr, which
' is passed the next field's name, or an empty string for the last array entry. PickOutFlag picks
' whether address headers go through AddressPickOut and whether dates go through
' ConvertHeaderDate. Results go into the shared fieldData array at the same index as the matched
' field.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Linq
Imports System.Data.OleDb

Partial Module Module_Main

    ''' <summary>
    ''' tmpStr is ByRef, so the caller's string comes back with its leading whitespace trimmed.
    ''' tmpStr2 is read only for its length, which sizes the getMailStr buffer.
    ''' </summary>
    Public Sub setTextStr(ByRef tmpStr As String, ByRef tmpStr2 As String)
        Try
            Dim i As Integer
            Dim pos As Integer
            ' Space-filled buffer as long as tmpStr2. getMailStr receives it ByRef and its result
            ' is trimmed before use.
            Dim workStr As String = New String(" "c, tmpStr2.Length)
            ' Once a bracket separator sets this flag it is never cleared. That holds because
            ' Separator does not change inside the loop.
            Dim bracketFlag As Short = 0

            ' Scans fields from index 1 and stops at the first field with an empty name. Any
            ' fields after a gap are never tried.
            For i = 1 To fieldNum
                If String.IsNullOrEmpty(DBField(i).name) Then
                    Exit For
                End If

                ' Trimming on each pass makes index 0 the first non-blank character. The pos > 0
                ' test below relies on that.
                tmpStr = tmpStr.TrimStart()

                ' Separator values 1–5 pick ASCII characters, 11–15 their full-width forms, and 21
                ' a lenticular bracket. Any other value falls back to a colon.
                If Separator = 1 Then
                    pos = tmpStr.IndexOf(":")
                ElseIf Separator = 2 Then
                    pos = tmpStr.IndexOf(";")
                ElseIf Separator = 3 Then
                    pos = tmpStr.IndexOf("=")
                ElseIf Separator = 4 Then
                    pos = tmpStr.IndexOf("-")
                ElseIf Separator = 5 Then
                    pos = tmpStr.IndexOf("]")
                    bracketFlag = 1
                ElseIf Separator = 11 Then
                    pos = tmpStr.IndexOf("：")
                ElseIf Separator = 12 Then
                    pos = tmpStr.IndexOf("；")
                ElseIf Separator = 13 Then
                    pos = tmpStr.IndexOf("＝")
                ElseIf Separator = 14 Then
                    pos = tmpStr.IndexOf("－")
                ElseIf Separator = 15 Then
                    pos = tmpStr.IndexOf("］")
                    bracketFlag = 1
                ElseIf Separator = 21 Then
                    pos = tmpStr.IndexOf("】")
                    bracketFlag = 1
                Else
                    pos = tmpStr.IndexOf(":")
                End If

                ' Fields are matched against this upper bound. i = fieldCount - 1 is the last
                ' array slot, and it has no following field name to pass to getMailStr.
                Dim fieldCount As Integer = DBField.Length

                ' A separator at index 0, or no separator at all (-1), means the line has no label
                ' and is skipped for this field.
                If pos > 0 Then
                    If bracketFlag = 0 Then
                        Dim fieldName As String = DBField(i).name.Trim()
                        Dim keyName As String = tmpStr.Substring(0, pos).TrimEnd()
                        ' A label matches the field name in any case, with a leading underscore, or
                        ' with its hyphens turned into underscores, so "Reply-To" matches a field
                        ' named "reply-to", "_Reply-To" or "Reply_To".
                        If LCase(fieldName) = LCase(keyName) Or LCase(fieldName) = "_" & LCase(keyName) Or LCase(fieldName) = Replace(LCase(keyName), "-", "_") Then
                            ' Three branches follow. With PickOutFlag = 0, headers are copied
                            ' unchanged. Otherwise addresses are extracted and dates converted,
                            ' with the last-slot case split out so that DBField(i + 1) is never
                            ' read past the end.
                            If PickOutFlag = 0 Then
                                ' The Select uses the untrimmed name with exact spellings. A field
                                ' named "SUBJECT" passes the case-insensitive label test above but
                                ' lands in Case Else and is read through getMailStr.
                                Select Case DBField(i).name
                                    Case "Subject", "subject", "_subject"
                                        fieldData(i) = strHeaderSubject
                                    Case "From", "from", "_from"
                                        fieldData(i) = strHeaderFrom
                                    Case "To", "to", "_to"
                                        fieldData(i) = strHeaderTo
                                    Case "Reply-To", "reply-to", "_reply-to"
                                        fieldData(i) = strHeaderReplyTo
                                    Case "Date", "date", "_date"
                                        fieldData(i) = strHeaderDate
                                    Case Else
                                        If i = fieldCount - 1 Then
                                            ' The arguments are the field's name, Type and Size,
                                            ' the mode 2, the buffer, and the next field's name,
                                            ' which is empty for the last slot. fieldData(i) is
                                            ' only written when the call returns 0, so on any
                                            ' other result it keeps its previous value.
                                            If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, "") = 0 Then
                                                ' Both the ASCII space and the full-width space are
                                                ' trimmed from the ends.
                                                fieldData(i) = workStr.Trim(New Char() {" "c, "　"c})
                                            End If
                                        Else
                                            If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, DBField(i + 1).name) = 0 Then
                                                fieldData(i) = workStr.Trim(New Char() {" "c, "　"c})
                                            End If
                                        End If
                                End Select
                            ElseIf i = fieldCount - 1 Then
                                ' The field is in the last slot, so every getMailStr call here
                                ' passes "" as the following name.
                                Select Case DBField(i).name
                                    Case "Subject", "subject", "_subject"
                                        fieldData(i) = strHeaderSubject
                                    Case "From", "from", "_from"
                                        fieldData(i) = AddressPickOut(strHeaderFrom)
                                    Case "To", "to", "_to"
                                        fieldData(i) = AddressPickOut(strHeaderTo)
                                    Case "Reply-To", "reply-to", "_reply-to"
                                        fieldData(i) = AddressPickOut(strHeaderReplyTo)
                                    ' Return-Path has no stored header string and is always read
                                    ' through getMailStr before the address is extracted.
                                    Case "Return-Path", "Return-path", "return-path", "Return_Path", "Return_path", "return_path"
                                        If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, "") = 0 Then
                                            fieldData(i) = AddressPickOut(workStr)
                                        End If
                                    Case "Date", "date", "_date"
                                        If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, "") = 0 Then
                                            ' The date text is converted and then stored in its
                                            ' ToString form, not as the raw header text.
                                            fieldData(i) = ConvertHeaderDate(workStr).ToString()
                                        End If
                                    Case Else
                                        If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, "") = 0 Then
                                            fieldData(i) = workStr.Trim(New Char() {" "c, "　"c})
                                        End If
                                End Select
                            Else
                                ' This branch is for fields that are not in the last slot. It
                                ' mirrors the last-slot branch but passes DBField(i + 1).name to
                                ' getMailStr.
                                Select Case DBField(i).name
                                    Case "Subject", "subject", "_subject"
                                        fieldData(i) = strHeaderSubject
                                    Case "From", "from", "_from"
                                        fieldData(i) = AddressPickOut(strHeaderFrom)
                                    Case "To", "to", "_to"
                                        fieldData(i) = AddressPickOut(strHeaderTo)
                                    Case "Reply-To", "reply-to", "_reply-to"
                                        fieldData(i) = AddressPickOut(strHeaderReplyTo)
                                    Case "Return-Path", "Return-path", "return-path", "Return_Path", "Return_path", "return_path"
                                        If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, DBField(i + 1).name) = 0 Then
                                            fieldData(i) = AddressPickOut(workStr)
                                        End If
                                    Case "Date", "date", "_date"
                                        If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, DBField(i + 1).name) = 0 Then
                                            fieldData(i) = ConvertHeaderDate(workStr).ToString()
                                        End If
                                    Case Else
                                        If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, DBField(i + 1).name) = 0 Then
                                            fieldData(i) = workStr.Trim(New Char() {" "c, "　"c})
                                        End If
                                End Select
                            End If
                            ' After the first matching field the method returns, so one line fills
                            ' at most one field.
                            Return
                        End If
                    End If

                    If bracketFlag = 1 Then
                        Dim bracketName As String = DBField(i).name.Trim()
                        ' With leading whitespace trimmed, characters 2 through pos are taken. For
                        ' "[Name]" pos is 5, so Mid(…, 2, 4) gives "Name", skipping the first
                        ' character and stopping before the closing bracket.
                        Dim bracketKey As String = RTrim(Mid(LTrim(tmpStr), 2, pos - 1))
                        ' The same three label forms are accepted as in the colon-style branch.
                        ' Here header names get no special handling and are always read through
                        ' getMailStr.
                        If LCase(bracketName) = LCase(bracketKey) Or LCase(bracketName) = "_" & LCase(bracketKey) Or LCase(bracketName) = Replace(LCase(bracketKey), "-", "_") Then
                            ' The last slot passes an empty following name. The other slots pass
                            ' the next field's name.
                            If i = fieldCount - 1 Then
                                If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, "") = 0 Then
                                    fieldData(i) = workStr.Trim(New Char() {" "c, "　"c})
                                End If
                            Else
                                If getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, workStr, DBField(i + 1).name) = 0 Then
                                    fieldData(i) = workStr.Trim(New Char() {" "c, "　"c})
                                End If
                            End If
                            ' Returning here also ends the scan after the first bracketed label
                            ' that matches.
                            Return
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception only shows a message box. fieldData keeps whatever it held before the
            ' failure, and the caller gets no error back.
            MessageBox.Show("setTextStrの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

End Module
