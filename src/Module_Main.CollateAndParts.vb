' Marks rows in an Access, Excel or ODBC data source using the contents of an incoming mail, and
' pulls single header values out of raw mail header text. The two collate functions read
' module-level state set elsewhere in Module_Main: the message text, the From header, the table
' and field names, the data source type flag and the connection string. They build a parameterised
' UPDATE whose identifier syntax depends on dbFileTypeFlag, run it through OleDb or ODBC, and
' report the outcome as a Short status code. The header functions each take the raw header and a
' lowercased copy of it. They search the copy so that matching ignores case, then cut the value at
' the same positions, so both strings must have identical length and layout. All but
' getAttachFileName catch their own exceptions and return a fallback value.
Option Strict Off
Option Explicit On
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Globalization


Partial Module Module_Main

    ''' <summary>
    ''' Uses the lines of the message body as collation keys. When the mark field and the collate
    ''' field are the same, the first body line is written into the mark field of rows whose key
    ''' equals the second line. Otherwise every body line marks with 1 the rows whose collate field
    ''' equals it, with one UPDATE and one connection per line. Returns DB_CONNECT_ERR or
    ''' DB_EXECUTE_ERR at the first failing open or execute, DB_UNKNOWN for any other exception, and
    ''' otherwise DB_SUCCEED.
    ''' </summary>
    Public Function CollateMailData() As Short

        Dim TmpCollateMembers() As String
        Dim CollateMembers As String
        Dim il As Integer
        Dim ingressCounter As Integer

        ' The body starts after the first blank line (CRLF CRLF, hence +4). Splitting on CR alone
        ' leaves a leading LF on every line after the first; the .Trim calls below remove it
        ' before the values are bound.
        TmpCollateMembers = TmpMessage.Substring(TmpMessage.IndexOf(vbCrLf & vbCrLf) + 4).Split(ControlChars.Cr)

        F_Calvibex.ProgressBar1.Minimum = 0
        F_Calvibex.ProgressBar1.Maximum = 100

        Dim sqlText As String = Nothing
        ' Starts empty, so the bind loops add nothing when no type case matched.
        Dim sqlParams As String() = {}
        Dim strFrom As String

        strFromAddress = getFromAddress()

        ' Takes the text between '<' and '>' of the From header, so 'Name <addr>' gives 'addr';
        ' without a '<' the whole header is used.
        Dim st As Integer = strHeaderFrom.IndexOf("<")
        Dim ed As Integer = strHeaderFrom.IndexOf(">")

        If st >= 0 Then
            strFrom = strHeaderFrom.Substring(st + 1, ed - st - 1)
        Else
            strFrom = strHeaderFrom
        End If

        Try
            ' Upper bound, i.e. line count minus one. It is the divisor of the progress
            ' percentage, so a single-line body (bound 0) shows 100% directly instead of dividing
            ' by zero.
            ingressCounter = TmpCollateMembers.GetUpperBound(0)

            If CollateFldName = MarkFldName Then
                ' Only identifier quoting differs by type. Access types and 20, 21 bracket names,
                ' 30, 40 and 50 use bare names, and Excel brackets the sheet name with a trailing
                ' '$', as the Jet/ACE providers address worksheets. A flag outside these cases
                ' leaves sqlText Nothing, the second Select skips it too, and DB_SUCCEED is
                ' returned without any update.
                Select Case dbFileTypeFlag
                    Case MSACCESS_2000, MSACCESS, 20, 21
                        sqlText = "UPDATE [" & (Trim(tableName)) & "] SET [" &
                            MarkFldName & "]=? WHERE [" &
                            CollateFldName & "]=?"
                        sqlParams = New String() {TmpCollateMembers(0).Trim, TmpCollateMembers(1).Trim}
                        q = q + 1
                    Case 30
                        sqlText = "UPDATE " & (Trim(tableName)) & " SET " &
                            MarkFldName & "=? WHERE " &
                            CollateFldName & "=?"
                        sqlParams = New String() {TmpCollateMembers(0).Trim, TmpCollateMembers(1).Trim}
                        q = q + 1

                    Case 40, 50
                        sqlText = "UPDATE " & (Trim(tableName)) & " SET " &
                            MarkFldName & "=? WHERE " &
                            CollateFldName & "=?"
                        sqlParams = New String() {TmpCollateMembers(0).Trim, TmpCollateMembers(1).Trim}
                        q = q + 1

                    Case EXCEL_2000, EXCEL_2007
                        sqlText = "UPDATE [" & (Trim(tableName)) & "$] SET [" &
                             MarkFldName & "]=? WHERE [" &
                             CollateFldName & "]=?"
                        sqlParams = New String() {TmpCollateMembers(0).Trim, TmpCollateMembers(1).Trim}
                        q = q + 1
                End Select

                ' OleDb serves Access, Excel and types 20, 21 and 30; ODBC serves 40 and 50. Each
                ' branch opens its own connection from setConnectionString and closes it on both
                ' the success path and the execute-failure path.
                Select Case dbFileTypeFlag
                    Case MSACCESS_2000, MSACCESS, EXCEL_2000, EXCEL_2007, 30, 20, 21

                        Dim Connect As New OleDbConnection(setConnectionString)
                        Try
                            Connect.Open()
                        Catch e As Exception
                            ' Assigning the function name and exiting returns this code directly;
                            ' the outer Catch is not involved.
                            CollateMailData = DB_CONNECT_ERR

                            Exit Function
                        End Try

                        Dim DBcomm As New OleDbCommand(sqlText, Connect)
                        ' OleDb and ODBC bind '?' placeholders by position, not by the name passed
                        ' to AddWithValue, so sqlParams must list the mark value before the key.
                        For Each sqlParam As String In sqlParams
                            DBcomm.Parameters.AddWithValue("?", sqlParam)
                        Next
                        Try
                            DBcomm.ExecuteNonQuery()
                        Catch e As Exception
                            CollateMailData = DB_EXECUTE_ERR
                            Connect.Close()
                            Exit Function
                        End Try
                        If Connect IsNot Nothing Then
                            Connect.Close()
                        End If

                    Case 40, 50

                        Dim Connect As New OdbcConnection(setConnectionString)
                        Try
                            Connect.Open()
                        Catch e As Exception
                            CollateMailData = DB_CONNECT_ERR

                            Exit Function
                        End Try

                        Try
                            Dim DBcomm2 As New OdbcCommand(sqlText, Connect)
                            For Each sqlParam As String In sqlParams
                                DBcomm2.Parameters.AddWithValue("?", sqlParam)
                            Next
                            DBcomm2.ExecuteNonQuery()
                        Catch e As Exception
                            CollateMailData = DB_EXECUTE_ERR
                            Connect.Close()
                            Exit Function
                        End Try
                        If Connect IsNot Nothing Then
                            Connect.Close()
                        End If
                End Select
            Else

                ' Each body line becomes one key. il counts processed lines and indexes
                ' TmpCollateMembers in step with the For Each variable. An empty line, such as the
                ' one after a trailing CRLF, is still sent and bound as an empty string.
                For Each CollateMembers In TmpCollateMembers
                    ' DoEvents keeps the form responsive and lets the label and progress bar
                    ' repaint between the per-line database round trips.
                    System.Windows.Forms.Application.DoEvents()
                    ' The bar shows the module-level mailTextNo, while the label shows progress
                    ' within this body.
                    F_Calvibex.ProgressBar1.Value = mailTextNo

                    If ingressCounter = 0 Then
                        F_Calvibex.lblState.Text = "メールアドレス照合中　" & "100%"
                    Else
                        ' Int truncates. With 4 lines ingressCounter is 3, so il = 0, 1, 2, 3
                        ' shows 0%, 33%, 66% and 100%.
                        F_Calvibex.lblState.Text = "メールアドレス照合中　" & CStr(Int(il / ingressCounter * 100)) & "%"
                    End If

                    F_Calvibex.lblState.Refresh()

                    ' The mark is set to the literal 1, so the key is the only parameter.
                    Select Case dbFileTypeFlag
                        Case MSACCESS_2000, MSACCESS, 20, 21
                            sqlText = "UPDATE [" & (Trim(tableName)) & "] SET [" &
                         MarkFldName & "]= 1 WHERE [" &
                            CollateFldName & "]=?"
                            sqlParams = New String() {TmpCollateMembers(il).Trim}

                        Case 30
                            sqlText = "UPDATE " & (Trim(tableName)) & " SET " &
                            MarkFldName & "= 1 WHERE " &
                            CollateFldName & "=?"
                            sqlParams = New String() {TmpCollateMembers(il).Trim}
                            q = q + 1

                        Case 40, 50
                            sqlText = "UPDATE " & (Trim(tableName)) & " SET " &
                            MarkFldName & "= 1 WHERE " &
                            CollateFldName & "=?"
                            sqlParams = New String() {TmpCollateMembers(il).Trim}
                            q = q + 1

                        Case EXCEL_2000, EXCEL_2007
                            sqlText = "UPDATE [" & (Trim(tableName)) & "$] SET [" &
                             MarkFldName & "]= 1 WHERE [" &
                            CollateFldName & "]=?"
                            sqlParams = New String() {TmpCollateMembers(il).Trim}
                            q = q + 1
                    End Select

                    Select Case dbFileTypeFlag
                        Case MSACCESS_2000, MSACCESS, EXCEL_2000, EXCEL_2007, 30, 20, 21

                            ' A new connection is opened and closed for every line, and no
                            ' transaction spans the lines. A failure on one line returns at once,
                            ' and the updates made for earlier lines stay in place.
                            Dim Connect As New OleDbConnection(setConnectionString)
                            Try
                                Connect.Open()
                            Catch e As Exception
                                CollateMailData = DB_CONNECT_ERR

                                Exit Function
                            End Try

                            Dim DBcomm As New OleDbCommand(sqlText, Connect)
                            For Each sqlParam As String In sqlParams
                                DBcomm.Parameters.AddWithValue("?", sqlParam)
                            Next
                            Try
                                DBcomm.ExecuteNonQuery()
                            Catch e As Exception
                                CollateMailData = DB_EXECUTE_ERR
                                Connect.Close()
                                Exit Function
                            End Try
                            If Connect IsNot Nothing Then
                                Connect.Close()
                            End If

                        Case 40, 50

                            Dim Connect As New OdbcConnection(setConnectionString)
                            Try
                                Connect.Open()
                            Catch e As Exception
                                CollateMailData = DB_CONNECT_ERR

                                Exit Function
                            End Try

                            Try
                                Dim DBcomm2 As New OdbcCommand(sqlText, Connect)
                                For Each sqlParam As String In sqlParams
                                    DBcomm2.Parameters.AddWithValue("?", sqlParam)
                                Next
                                DBcomm2.ExecuteNonQuery()
                            Catch e As Exception
                                CollateMailData = DB_EXECUTE_ERR
                                Connect.Close()
                                Exit Function
                            End Try
                            If Connect IsNot Nothing Then
                                Connect.Close()
                            End If


                    End Select

                    ' Advanced only after the line's update succeeded, which keeps it aligned with
                    ' the current For Each element.
                    il = il + 1
                Next
            End If

            ' Reached only when no branch exited early.
            CollateMailData = DB_SUCCEED

        Catch e As Exception
            CollateMailData = DB_UNKNOWN

        End Try
        Return CollateMailData
    End Function


    ''' <summary>
    ''' Marks with 1 the rows whose collate field equals the sender address from the From header. It
    ''' uses the same per-type SQL and provider choice as CollateMailData and returns the same
    ''' status codes through the function name. Here the connection is closed in Finally, so it is
    ''' also released on the execute-failure exit.
    ''' </summary>
    Public Function CollateMailData2() As Short

        Dim sqlText As String = Nothing
        Dim strFrom As String

        strFromAddress = getFromAddress()

        ' Same angle-bracket extraction as in CollateMailData; here the result is the key bound to
        ' the UPDATE.
        Dim st As Integer = strHeaderFrom.IndexOf("<")
        Dim ed As Integer = strHeaderFrom.IndexOf(">")

        If st >= 0 Then
            strFrom = strHeaderFrom.Substring(st + 1, ed - st - 1)
        Else
            strFrom = strHeaderFrom
        End If

        Try

            Select Case dbFileTypeFlag
                Case MSACCESS_2000, MSACCESS, 20, 21
                    sqlText = "UPDATE [" & (tableName.Trim) & "] SET [" &
                 MarkFldName & "]= 1 WHERE [" &
                    CollateFldName & "]=?"
                    q = q + 1

                Case 30
                    sqlText = "UPDATE " & (tableName.Trim) & " SET " &
                    MarkFldName & "= 1 WHERE " &
                    CollateFldName & "=?"
                    q = q + 1

                Case 40, 50
                    sqlText = "UPDATE " & (tableName.Trim) & " SET " &
                    MarkFldName & "= 1 WHERE " &
                    CollateFldName & "=?"
                    q = q + 1

                Case EXCEL_2000, EXCEL_2007
                    sqlText = "UPDATE [" & (tableName.Trim) & "$] SET [" &
                     MarkFldName & "]= 1 WHERE [" &
                    CollateFldName & "]=?"
                    q = q + 1

            End Select

            Select Case dbFileTypeFlag
                Case MSACCESS_2000, MSACCESS, EXCEL_2000, EXCEL_2007, 30, 20, 21

                    Dim Connect As New OleDbConnection(setConnectionString)
                    Try
                        Connect.Open()
                    Catch e As Exception
                        CollateMailData2 = DB_CONNECT_ERR

                        Exit Function
                    End Try

                    Dim DBcomm As New OleDbCommand(sqlText, Connect)
                    ' The sender address is the single positional parameter.
                    DBcomm.Parameters.AddWithValue("?", strFrom)
                    ' The Finally below still runs when the Catch exits the function, so the
                    ' connection is closed on both paths.
                    Try
                        DBcomm.ExecuteNonQuery()
                    Catch e As Exception
                        CollateMailData2 = DB_EXECUTE_ERR
                        Exit Function
                    Finally
                        If Connect IsNot Nothing Then
                            Connect.Close()
                        End If
                    End Try

                Case 40, 50

                    Dim Connect As New OdbcConnection(setConnectionString)
                    Try
                        Connect.Open()
                    Catch e As Exception
                        CollateMailData2 = DB_CONNECT_ERR

                        Exit Function
                    End Try

                    Try
                        Dim DBcomm2 As New OdbcCommand(sqlText, Connect)
                        DBcomm2.Parameters.AddWithValue("?", strFrom)
                        DBcomm2.ExecuteNonQuery()
                    Catch e As Exception
                        CollateMailData2 = DB_EXECUTE_ERR
                        Exit Function
                    Finally
                        If Connect IsNot Nothing Then
                            Connect.Close()
                        End If
                    End Try
            End Select

            CollateMailData2 = DB_SUCCEED
        Catch ex As Exception
            CollateMailData2 = DB_UNKNOWN
        End Try

    End Function

    ''' <summary>
    ''' Returns the Date header value re-formatted through DateTime, or the raw value when it cannot
    ''' be parsed. Returns an empty string when there is no Date header. As a side effect, the raw
    ''' value without its weekday is kept in strHeaderOrgDate.
    ''' </summary>
    Public Function getDate(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String
        Try
            Dim iPos As Integer
            Dim iPos2 As Integer
            Dim strDateTime As String
            Dim istart As Short
            Dim iPosc As Integer

            ' The CRLF prefix limits the match to the start of a header line. istart is the
            ' matched length: 2 for CRLF plus 5 for 'date:', or 8 in the form with a space. A Date
            ' header on the very first line has no preceding CRLF and is not found.
            iPos = HeaderTxtLow.IndexOf(vbCrLf & "date:")
            istart = 7

            If iPos = -1 Then
                iPos = HeaderTxtLow.IndexOf(vbCrLf & "date :")
                istart = 8
            End If

            If iPos > 0 Then

                ' The end is searched from iPos + 2, which skips the CRLF that starts the match.
                ' Positions found in the lowercased copy index the original text.
                iPos2 = HeaderTxtLow.IndexOf(vbCrLf, iPos + 2)
                iPos = iPos + istart
                If iPos2 = -1 Then
                    strDateTime = HeaderTxt.Substring(iPos)
                Else
                    strDateTime = HeaderTxt.Substring(iPos, iPos2 - iPos)
                End If

                ' Drops a weekday prefix such as 'Tue,' by keeping everything after the first
                ' comma.
                iPosc = strDateTime.IndexOf(","c)
                If iPosc > 0 Then
                    strDateTime = strDateTime.Substring(iPosc + 1)
                End If

                strHeaderOrgDate = strDateTime
                Try
                    strDateTime = strDateTime.Trim
                    ' Expects 'day month year time [zone]' separated by single spaces; the zone
                    ' and any later parts are ignored. A day '5' pads to '05', and month 'Mar' is
                    ' index 2 of the abbreviated names, giving '03'. An unknown month gives 0,
                    ' i.e. '00', and doubled spaces produce empty parts; both make ParseExact
                    ' throw, and the raw value is returned.
                    Dim dateParts As String() = strDateTime.Split(" "c)
                    ' A new DateTimeFormatInfo is culture-invariant, so month names are English
                    ' abbreviations, and Array.IndexOf matches them case-sensitively.
                    Dim formatInfo As DateTimeFormatInfo = New DateTimeFormatInfo()
                    Dim str As String = dateParts(0).ToString.PadLeft(2, "0"c) & " " &
                        (Array.IndexOf(formatInfo.AbbreviatedMonthNames, dateParts(1)) + 1).ToString.PadLeft(2, "0"c) & " " &
                        dateParts(2) & " " & dateParts(3)
                    Dim format As String = "dd MM yyyy HH:mm:ss"

                    ' ParseExact with Nothing uses the current culture, and CStr formats the
                    ' result in the current culture, so the returned text depends on system
                    ' settings. The time stays as written in the header, with no zone conversion.
                    Return CStr(DateTime.ParseExact(str, format, Nothing))
                Catch
                    Return strHeaderOrgDate
                End Try
            End If

            getDate = ""

        Catch e As Exception
            getDate = ""

        End Try

        Return getDate
    End Function
    ''' <summary>
    ''' Returns the trimmed Message-ID value in its original case, or an empty string when it is
    ''' absent or an exception occurs.
    ''' </summary>
    Public Function getMessageID(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String

        Try
            Dim iPos As Integer
            Dim iPos2 As Integer

            'Message-ID:
            iPos = HeaderTxtLow.IndexOf(vbCrLf & "message-id:")
            ' Forms are tried in order. First the line-start forms: istart is 2 + 11 for
            ' 'message-id:', or 14 with the space. Then matches anywhere in the text (11 and 12),
            ' which also find a header on the first line.
            Dim istart As Short = 13

            If iPos = -1 Then
                iPos = HeaderTxtLow.IndexOf(vbCrLf & "message-id :")
                istart = 14

                If iPos = -1 Then
                    iPos = HeaderTxtLow.IndexOf("message-id:")
                    istart = 11

                    If iPos = -1 Then
                        iPos = HeaderTxtLow.IndexOf("message-id :")
                        istart = 12
                    End If
                End If
            End If

            If iPos >= 0 Then
                iPos = iPos + istart

                ' The value runs to the next CRLF, or to the end of the text; folded continuation
                ' lines are not included.
                iPos2 = HeaderTxt.IndexOf(vbCrLf, iPos)
                If iPos2 >= 0 Then
                    getMessageID = HeaderTxt.Substring(iPos, iPos2 - iPos).Trim
                Else
                    getMessageID = HeaderTxt.Substring(iPos).Trim
                End If

            Else
                getMessageID = ""

            End If
        Catch e As Exception
            getMessageID = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the media type of Content-Type in its original case, so 'text/plain; charset=...'
    ''' gives 'text/plain'. Returns 'text/plain' when the header is missing, the value cannot be
    ''' cut, or an exception occurs.
    ''' </summary>
    Public Function getContentType(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String

        Try
            Dim iPos As Integer
            Dim iPos2 As Integer
            Dim istart As Short

            'content-type:
            iPos = HeaderTxtLow.IndexOf(vbCrLf & "content-type:")
            istart = 15

            If iPos = -1 Then
                iPos = HeaderTxtLow.IndexOf(vbCrLf & "content-type :")
                istart = 16

                If iPos = -1 Then
                    iPos = HeaderTxtLow.IndexOf("content-type:")
                    istart = 13

                    If iPos = -1 Then
                        iPos = HeaderTxtLow.IndexOf("content-type :")
                        istart = 14
                    End If
                End If
            End If

            If iPos >= 0 Then

                ' ';' is searched from the match start and the line end from iPos + 2, past a
                ' leading CRLF. Both searches happen before iPos is moved past the header name.
                iPos2 = HeaderTxt.IndexOf(";"c, iPos)
                Dim intpos3 As Integer = HeaderTxt.IndexOf(vbCrLf, iPos + 2)

                iPos = iPos + istart

                ' The value ends at whichever comes first, ';' or the line end. When neither a
                ' CRLF nor a ';' follows the header, no branch applies and the default is returned
                ' rather than the remaining text.
                If iPos2 >= 0 And iPos2 < intpos3 Then
                    getContentType = HeaderTxt.Substring(iPos, iPos2 - iPos).Trim
                ElseIf intpos3 >= 0 And (iPos2 = -1 Or iPos2 > intpos3) Then
                    getContentType = HeaderTxt.Substring(iPos, intpos3 - iPos).Trim
                ElseIf iPos2 >= 0 And intpos3 = -1 Then
                    getContentType = HeaderTxt.Substring(iPos, iPos2 - iPos).Trim
                Else
                    getContentType = "text/plain"
                End If
            Else
                getContentType = "text/plain"
            End If
        Catch e As Exception
            getContentType = "text/plain"

        End Try


    End Function

    ''' <summary>
    ''' Returns the charset parameter in lower case with quotes removed. It is searched anywhere in
    ''' the header text, not only on the Content-Type line. Without a 'charset=' it returns the
    ''' module-level strCharset, which is also the result on any exception.
    ''' </summary>
    Public Function getCharset(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String

        Try
            Dim iPos As Integer
            Dim iPos2 As Integer

            Dim strCh As String
            Dim istart As Short
            iPos = HeaderTxtLow.IndexOf("charset=")
            istart = 8
            If iPos = -1 Then
                iPos = HeaderTxtLow.IndexOf("charset =")
                istart = 9
            End If

            If iPos >= 0 Then

                ' The value ends at ';' or CRLF, whichever comes first, or at the end of the text
                ' when neither follows. It is cut from the lowercased copy.
                iPos2 = HeaderTxt.IndexOf(";"c, iPos)
                Dim iPos_3 As Integer = HeaderTxt.IndexOf(vbCrLf, iPos)

                iPos = iPos + istart

                If iPos2 = -1 And iPos_3 >= 0 Then
                    strCh = HeaderTxtLow.Substring(iPos, iPos_3 - iPos).Trim
                ElseIf iPos2 = -1 And iPos_3 = -1 Then
                    strCh = HeaderTxtLow.Substring(iPos).Trim
                ElseIf iPos2 > iPos_3 And iPos_3 >= 0 Then
                    strCh = HeaderTxtLow.Substring(iPos, iPos_3 - iPos).Trim
                ElseIf iPos2 < iPos_3 Or iPos_3 = -1 Then
                    strCh = HeaderTxtLow.Substring(iPos, iPos2 - iPos).Trim
                Else
                    getCharset = ""
                    Exit Function
                End If

                ' 'iso-2022-jp-2' is cut to its first 11 characters, 'iso-2022-jp'.
                If strCh.ToLower = "iso-2022-jp-2" Then
                    strCh = strCh.Substring(0, 11)
                End If

                getCharset = strCh.Replace("""", "")
            Else
                getCharset = strCharset
            End If

        Catch e As Exception
            getCharset = strCharset
        End Try

    End Function
    ''' <summary>
    ''' Returns the decoded attachment file name from a part header, or an empty string when no
    ''' 'name=' occurs. It reads the value after the first name match and follows up to five folded
    ''' continuation lines. It decodes MIME encoded words (=?charset?B?...?= or =?charset?Q?...?=),
    ''' converts raw ISO-2022-JP text, and concatenates the pieces. The charset is taken from the
    ''' first line and applied to every line. There is no Try here, so exceptions from malformed
    ''' input reach the caller.
    ''' </summary>
    Public Function getAttachFileName(ByVal tmpHeader As String, ByVal tmpHeaderLow As String) As String

        getAttachFileName = ""

        Dim iPos_n As Integer
        Dim iPos_n_etx(6) As Integer
        Dim iLen_etx As Short
        Dim iPos_n_b64 As Integer
        Dim AttachFileName(6) As String
        Dim AttachFileName_Low(6) As String
        Dim iCnt As Integer
        Dim i_pre As Integer
        Dim tmpStr As String = ""
        Dim iPos_kwoted As Integer
        ' This local hides the module-level strCharset, so this function neither reads nor changes
        ' the default used by getCharset.
        Dim strCharset As String
        Dim iPos_q As Integer
        Dim iPos_p As Integer
        Dim iPos_q_b As Integer
        Dim tmpname As String = Nothing
        Dim flgEnd As Boolean
        Dim len_mm_str As Short

        ' The bare 'name=' forms also match inside 'filename='. When no name is at a line start,
        ' whichever of a Content-Type name or a Content-Disposition filename comes first in the
        ' text is used.
        iPos_n = tmpHeaderLow.IndexOf(vbCrLf & "name=")
        len_mm_str = 7

        If iPos_n = -1 Then
            iPos_n = tmpHeaderLow.IndexOf(vbCrLf & "name =")
            len_mm_str = 8

            If iPos_n = -1 Then
                iPos_n = tmpHeaderLow.IndexOf("name=")
                len_mm_str = 5

                If iPos_n = -1 Then
                    iPos_n = tmpHeaderLow.IndexOf("name =")
                    len_mm_str = 6
                End If
            End If
        End If

        If iPos_n = -1 Then
            Exit Function
        End If

        ' len_mm_str is the matched length (2 + 5 for CRLF 'name=', and so on), so iPos_n now
        ' points at the value.
        iPos_n = iPos_n + len_mm_str

        iPos_n_etx(0) = tmpHeader.IndexOf(vbCrLf, iPos_n)

        flgEnd = False  'ファイル名を最後まで読んだか判定

        ' With no CRLF after the value, it runs to the end of the text and no continuation lines
        ' can follow; flgEnd stops the loop after the first line.
        If iPos_n_etx(0) = -1 Then
            iPos_n_etx(0) = tmpHeader.Length()  '長さを保証
            flgEnd = True

        End If

        If iPos_n_etx(0) >= 0 Then
            AttachFileName(0) = tmpHeader.Substring(iPos_n, iPos_n_etx(0) - iPos_n).Trim
        Else
            AttachFileName(0) = tmpHeader.Substring(iPos_n).Trim
        End If

        ' An empty value (CRLF right after 'name=') means the name starts on the next, folded
        ' line. The value is then taken from the first '=?' after that line break up to its CRLF.
        If iPos_n_etx(0) = iPos_n Then
            iPos_n_etx(0) = tmpHeader.IndexOf(vbCrLf, iPos_n + 2)
            iPos_p = tmpHeader.IndexOf("=?", iPos_n + 2)
            AttachFileName(0) = tmpHeader.Substring(iPos_p, iPos_n_etx(0) - iPos_p).Trim()
        Else
            AttachFileName(0) = tmpHeader.Substring(iPos_n, iPos_n_etx(0) - iPos_n).Trim()
            iPos_p = iPos_n
        End If

        ' The charset is the text between '=?' and the next '?', so '=?UTF-8?B?...' gives 'UTF-8'.
        ' With no '=?', IndexOf returns -1, iPos_q becomes 1, and the charset is empty.
        iPos_q = AttachFileName(0).IndexOf("=?") + 2

        If iPos_q >= 2 Then
            strCharset = AttachFileName(0).Substring(iPos_q, AttachFileName(0).IndexOf("?", iPos_q) - iPos_q)
        Else
            strCharset = ""
        End If

        ' A UTF-8 Q-encoded word that does not close on the first line is extended to the first
        ' '?=' followed by CRLF, with the line breaks removed.
        If AttachFileName(0).ToLower.StartsWith("=?utf-8?q?=") AndAlso Not AttachFileName(0).EndsWith("?=" & vbCrLf) AndAlso tmpHeader.IndexOf("?=" & vbCrLf, iPos_n) >= 0 Then
            iPos_n_etx(0) = tmpHeader.IndexOf("?=" & vbCrLf, iPos_n) + 2
            AttachFileName(0) = tmpHeader.Substring(iPos_p, iPos_n_etx(0) - iPos_p).Trim()
            AttachFileName(0) = AttachFileName(0).Replace(vbCrLf, "")
        End If

        ' Length of the encoded-word prefix: 2 for '=?', the charset, and 3 for '?B?' or '?Q?'.
        ' For example, 'UTF-8' gives 5 + 5 = 10.
        iLen_etx = strCharset.Length + 5

        Dim strCharset_up As String = strCharset.ToUpper 'ECDのチェックよう
        ' At most six lines (indexes 0 to 5) are read; the arrays have seven slots, so iCnt + 1
        ' stays in range. tmpStr is never reset, so each AttachFileName(iCnt) holds the whole name
        ' decoded so far, and the last one read becomes the result.
        For iCnt = 0 To 5
            ' Upper-cased copy so the charset and B/Q markers match regardless of case; positions
            ' found in it index the original line.
            AttachFileName_Low(iCnt) = AttachFileName(iCnt).ToUpper 'B64のチェック用

            iPos_n_b64 = AttachFileName_Low(iCnt).IndexOf("=?" & strCharset_up & "?B?")

            iPos_q_b = AttachFileName_Low(iCnt).IndexOf("=?" & strCharset_up & "?Q?")

            If iPos_n_b64 >= 0 Then
                i_pre = 0
                ' Walks every B-encoded word on the line. It appends the trimmed literal text
                ' before the word, decodes the Base64 payload with the code page from getCodePage,
                ' and continues after the word's '?='. When no further word is found, the
                ' remaining literal text is appended and the loop ends. An unclosed word ends the
                ' loop without its text.
                Do
                    If iPos_n_b64 >= 0 Then
                        tmpStr = tmpStr & AttachFileName(iCnt).Substring(i_pre, iPos_n_b64 - i_pre).Trim
                    Else
                        tmpStr = tmpStr & AttachFileName(iCnt).Substring(i_pre).Trim
                    End If
                    If iPos_n_b64 >= 0 Then
                        iPos_kwoted = iPos_n_b64 + iLen_etx

                        iPos_q = AttachFileName(iCnt).IndexOf("?=", iPos_kwoted)

                        If iPos_q = -1 Then
                            iPos_n_b64 = -1
                        Else
                            Dim decbase64() As Byte
                            decbase64 = Base64Decode(AttachFileName(iCnt).Substring(iPos_kwoted, iPos_q - iPos_kwoted))
                            tmpStr = tmpStr & Encoding.GetEncoding(getCodePage(strCharset_up)).GetString(decbase64)

                        End If
                    End If

                    If iPos_n_b64 = -1 Then Exit Do

                    i_pre = AttachFileName_Low(iCnt).IndexOf("?=", iPos_n_b64) + 2
                    iPos_n_b64 = AttachFileName_Low(iCnt).IndexOf("=?" & strCharset_up & "?B?", i_pre)

                Loop
                AttachFileName(iCnt) = tmpStr.Replace(vbCrLf, "")
            ElseIf iPos_q_b >= 0 Then
                ' Only the first Q-encoded word on a line is decoded, through DecodeQPCharset with
                ' the charset in its original case; the text around it is not kept.
                tmpStr = tmpStr & DecodeQPCharset(AttachFileName(iCnt).Substring(iPos_q_b + iLen_etx, AttachFileName(iCnt).IndexOf("?=", iPos_q_b + iLen_etx) - (iPos_q_b + iLen_etx)), strCharset)
                AttachFileName(iCnt) = tmpStr.Replace(vbCrLf, "")
            Else
                ' ESC $B is the ISO-2022-JP switch into JIS X 0208, so raw text containing it is
                ' converted through ToSjis_Conv; any other text is appended as is.
                If AttachFileName(iCnt).IndexOf(Chr(27) & "$B") <> -1 Then
                    tmpStr = tmpStr & ToSjis_Conv(AttachFileName(iCnt), "iso-2022-jp")
                Else
                    tmpStr = tmpStr & AttachFileName(iCnt)
                End If
                AttachFileName(iCnt) = tmpStr.Replace(vbCrLf, "")

            End If
            tmpname = AttachFileName(iCnt)
            If flgEnd = True Then
                Exit For '全ファイルを読んだら、抜ける
            End If

            ' A space or tab right after the CRLF marks a folded continuation line of the header.
            ' Its text runs to the next CRLF; the substring length overshoots by two and takes in
            ' that CRLF, which Trim removes. In the tab case, tabs are stripped as well. Any other
            ' first character ends the name.
            If tmpHeader.Substring(iPos_n_etx(iCnt) + 2, 1) = " " Then
                iPos_n_etx(iCnt + 1) = tmpHeader.IndexOf(vbCrLf, iPos_n_etx(iCnt) + 3)
                AttachFileName(iCnt + 1) = tmpHeader.Substring(iPos_n_etx(iCnt) + 2, iPos_n_etx(iCnt + 1) - iPos_n_etx(iCnt)).Trim
            ElseIf tmpHeader.Substring(iPos_n_etx(iCnt) + 2, 1) = vbTab Then
                iPos_n_etx(iCnt + 1) = tmpHeader.IndexOf(vbCrLf, iPos_n_etx(iCnt) + 3)
                AttachFileName(iCnt + 1) = tmpHeader.Substring(iPos_n_etx(iCnt) + 2, iPos_n_etx(iCnt + 1) - iPos_n_etx(iCnt)).Trim
                AttachFileName(iCnt + 1) = AttachFileName(iCnt + 1).Replace(vbTab, "")
            Else
                Exit For
            End If

        Next

        ' Quotes and NUL characters are removed from the accumulated name before it is returned.
        tmpname = tmpname.Replace("""", "")
        getAttachFileName = tmpname.Trim.Replace(vbNullChar, "")
    End Function

    ''' <summary>
    ''' Returns the Content-Transfer-Encoding value lowercased and trimmed, such as 'base64' or
    ''' 'quoted-printable'. Returns 'unknown' when the header is absent and an empty string on an
    ''' exception.
    ''' </summary>
    Public Function getTransferEncoding(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String

        Try
            Dim iPos As Integer
            Dim iPos2 As Integer
            Dim istart As Short
            'content-transfer-encoding:
            iPos = HeaderTxtLow.IndexOf(vbCrLf & "content-transfer-encoding:")
            ' istart is the matched length: 2 for CRLF plus 26 for the name and colon, 29 with a
            ' space, and 26 or 27 for the forms without CRLF.
            istart = 28

            If iPos = -1 Then
                iPos = HeaderTxtLow.IndexOf(vbCrLf & "content-transfer-encoding :")
                istart = 29

                If iPos = -1 Then
                    iPos = HeaderTxtLow.IndexOf("content-transfer-encoding:")
                    istart = 26

                    If iPos = -1 Then
                        iPos = HeaderTxtLow.IndexOf("content-transfer-encoding :")
                        istart = 27
                    End If
                End If
            End If

            If iPos >= 0 Then
                iPos2 = HeaderTxt.IndexOf(vbCrLf, iPos + 2)
                iPos = iPos + istart
                ' iPos is at least 26 here, so iPos > 0 always holds, and the choice depends only
                ' on whether a CRLF follows. Without one, the rest of the text is the value.
                If iPos > 0 And Not iPos2 = -1 Then
                    getTransferEncoding = HeaderTxtLow.Substring(iPos, iPos2 - iPos).ToLower.Trim
                ElseIf iPos2 = -1 And iPos < HeaderTxt.Length Then
                    getTransferEncoding = HeaderTxtLow.Substring(iPos).ToLower.Trim
                Else
                    getTransferEncoding = "unknown"
                End If
            Else
                getTransferEncoding = "unknown"
            End If
        Catch e As Exception
            getTransferEncoding = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the Content-Disposition type, such as 'attachment' or 'inline', lowercased and
    ''' trimmed. Returns 'unknown' when no line-start Content-Disposition header exists and an empty
    ''' string on an exception. Only CRLF-prefixed forms are searched, so a header on the first line
    ''' is not found.
    ''' </summary>
    Public Function getDisposition(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String

        Try
            Dim iPos As Integer
            Dim iPos2 As Integer
            Dim istart As Short
            'content-disposition:
            iPos = HeaderTxtLow.IndexOf(vbCrLf & "content-disposition:")
            istart = 22

            If iPos = -1 Then
                iPos = HeaderTxtLow.IndexOf(vbCrLf & "content-disposition :")
                istart = 23
            End If

            If iPos >= 0 Then
                ' The type ends at the first ';' after the header name. Only when the rest of the
                ' text has no ';' at all does it end at the line's CRLF.
                iPos2 = HeaderTxt.IndexOf(";", iPos + 2)
                If iPos2 = -1 Then iPos2 = HeaderTxt.IndexOf(vbCrLf, iPos + 2)
                iPos = iPos + istart
                If iPos > 0 And iPos2 >= 0 Then
                    getDisposition = HeaderTxtLow.Substring(iPos, iPos2 - iPos).ToLower.Trim
                ElseIf iPos2 = -1 And iPos < HeaderTxt.Length Then
                    getDisposition = HeaderTxtLow.Substring(iPos).ToLower.Trim
                Else
                    getDisposition = "unknown"
                End If
            Else
                getDisposition = "unknown"
            End If

        Catch e As Exception
            getDisposition = ""

        End Try

    End Function


End Module
