' Keeps the application's Access log database: it records per-rule event rows, tracks
' already-handled message IDs in last_msgid, and maintains the uidl and last_uidl tables of
' message numbers and UIDLs. The UIDL steps run in order: LastReadMsgNo appends the server's
' number/UIDL pairs for a rule to uidl and reports the highest number also found in last_uidl,
' then UidlCopy moves uidl rows into last_uidl and empties uidl. Most functions return -1 on any
' exception; addEventLog returns 0. getAccountInfo separately fills the Account list with POP3
' accounts from valid rules.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports System.Reflection
Partial Module Module_Main

    Public Function addEventLog(ByVal n As Integer) As Short
        Dim rcd As String
        Dim lngSell As Integer
        Dim strText As String
        Dim strFrom As String
        Dim strSubject As String
        Dim connLog As OleDb.OleDbConnection = Nothing
        Dim cmd As OleDb.OleDbCommand
        Dim cnt As Short = 0
        ' Most functions open their own connection to the setEVLogConnectionString database and
        ' close it in Finally, so no connection is shared between calls.
        connLog = New OleDb.OleDbConnection(CStr(setEVLogConnectionString))
        Try
            connLog.Open()
            ' Writes the row of rule n and returns 1 when its rtnOK is above zero. Any failure
            ' returns 0, the same as no successes.
            For lngSell = n To n
                strFrom = New String(rtnInfo(lngSell).Account)
                ' Each text field is cut to its first 255 characters, so a 300-character subject
                ' is stored as 255.
                If 255 <= Len(strFrom) Then
                    strFrom = Mid(strFrom, 1, 255)
                End If
                strText = New String(rtnInfo(lngSell).Result)
                If 255 <= Len(strText) Then
                    strText = Mid(strText, 1, 255)
                End If
                strSubject = New String(rtnInfo(lngSell).subject)
                If 255 <= Len(strSubject) Then
                    strSubject = Mid(strSubject, 1, 255)
                End If
                rcd = "INSERT INTO " & _
                 "eventLog ([Date], [Account], [Result], [subject], rtnOK, rtnNG, delOK, delNG) " & _
                "VALUES (?, ?, ?, ?, ?, ?, ?, ?)"
                ' A rule with an empty account writes no row, but its rtnOK is still counted
                ' below.
                If strFrom.Length > 0 Then
                    cmd = New OleDb.OleDbCommand(rcd, connLog)
                    ' OLE DB binds "?" placeholders by position, not by name, so these Add calls
                    ' must stay in the same order as the column list.
                    cmd.Parameters.Add("@Date", OleDb.OleDbType.Date).Value = VB.DateAndTime.Now
                    cmd.Parameters.AddWithValue("@Account", strFrom)
                    cmd.Parameters.AddWithValue("@Result", strText)
                    cmd.Parameters.AddWithValue("@subject", strSubject)
                    cmd.Parameters.AddWithValue("@rtnOK", rtnInfo(lngSell).rtnOK)
                    cmd.Parameters.AddWithValue("@rtnNG", rtnInfo(lngSell).rtnNG)
                    cmd.Parameters.AddWithValue("@delOK", rtnInfo(lngSell).delOK)
                    cmd.Parameters.AddWithValue("@delNG", rtnInfo(lngSell).delNG)
                    cmd.ExecuteNonQuery()
                    cmd.Dispose()
                End If
                If rtnInfo(lngSell).rtnOK > 0 Then
                    cnt += 1
                End If

            Next

            Return cnt

        Catch ex As Exception

            Return 0

        Finally
            If connLog IsNot Nothing Then
                connLog.Close()
            End If
        End Try
    End Function

    ''' <returns>0=Success</returns>
    Public Function DelMessageID() As Short
        Dim rcd As String
        Dim CMD As OleDb.OleDbCommand
        Dim conn As OleDb.OleDbConnection = Nothing

        conn = New OleDb.OleDbConnection(setEVLogConnectionString)
        Try
            conn.Open()
            rcd = "DELETE FROM last_msgid"
            CMD = New OleDb.OleDbCommand(rcd, conn)
            CMD.ExecuteNonQuery()
            Return 0
        Catch ex As Exception
            Return -1

        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try

    End Function

    ''' <returns>0=Success</returns>
    Public Function AddMessageID(ByVal n As Integer) As Short
        ' The data adapter opens and closes the connection itself during Fill and Update, which is
        ' why this function never calls Open or Close.
        Dim da As OleDb.OleDbDataAdapter
        Dim ds As New DataSet("UIDL")
        Dim dr As DataRow
        Dim lngSell As Integer
        Dim connLog As OleDb.OleDbConnection = Nothing
        Dim cmdb As OleDb.OleDbCommandBuilder
        Dim strSSQL As String = "SELECT * FROM last_msgid"

        connLog = New OleDb.OleDbConnection(setEVLogConnectionString)
        Try
            da = New OleDb.OleDbDataAdapter(strSSQL, connLog)
            da.Fill(ds, "t_msgid")
            ' The loop is inclusive, so n is the last index used: n = 2 inserts aryMessageID(0)
            ' through aryMessageID(2), and n = -1 inserts nothing.
            For lngSell = 0 To n
                dr = ds.Tables("t_msgid").NewRow()
                dr.Item("MessageID") = aryMessageID(lngSell)
                ds.Tables("t_msgid").Rows.Add(dr)
            Next
            ' The command builder derives the INSERT from the SELECT, so it must exist before
            ' Update pushes the new rows.
            cmdb = New OleDb.OleDbCommandBuilder(da)
            da.Update(ds, "t_msgid")
            Return 0
        Catch ex As Exception
            Return -1
        End Try

    End Function

    Public Function CheckMessageID(ByRef msgid As String) As Short
        Dim con As OleDb.OleDbConnection
        Dim cmd As OleDb.OleDbCommand
        Dim rcd As String


        con = New OleDb.OleDbConnection(setEVLogConnectionString)
        Try
            con.Open()
            rcd = "SELECT COUNT(*) FROM last_msgid WHERE MessageID = ?"
            cmd = New OleDb.OleDbCommand(rcd, con)
            ' A Nothing msgid is sent as an empty string. The result is the number of stored
            ' matches: 0 means not yet seen, and -1 means the query failed.
            cmd.Parameters.AddWithValue("@MessageID", If(msgid, String.Empty))
            Dim i As Integer = cmd.ExecuteScalar()
            Return i
        Catch ex As Exception
            Return -1

        Finally
            If con IsNot Nothing Then
                con.Close()
            End If
        End Try

    End Function

    Public Function LastReadMsgNo(ByRef rid As Short, ByRef orgTextData As String) As Short
        Dim da As OleDb.OleDbDataAdapter
        Dim ds As New DataSet("UIDL")
        Dim dr As DataRow
        Dim lngSell As Integer
        Dim connLog As OleDb.OleDbConnection = Nothing
        Dim strSSQL As String = "SELECT * FROM uidl"
        Dim Sum As Integer
        Dim cnt As Integer
        Dim cmd As OleDb.OleDbCommand
        Dim dr2 As OleDb.OleDbDataReader
        Dim aryBuff() As String

        ' Spaces become line breaks so that "1 abc" CRLF "2 def" splits into "1","abc","2","def",
        ' giving alternating message numbers and UIDLs.
        orgTextData = Replace(orgTextData, " ", ControlChars.CrLf)
        aryBuff = Split(orgTextData, ControlChars.CrLf)

        connLog = New OleDb.OleDbConnection(setEVLogConnectionString)
        Try
            da = New OleDb.OleDbDataAdapter(strSSQL, connLog)
            da.Fill(ds, "t_uidl")

        Catch ex As Exception

        End Try


        Try
            ' The loop stops at UBound - 1 so that only complete pairs are read. For the four
            ' items above it reads indexes 0 and 2. A trailing empty item from a final CRLF, or a
            ' number without a UIDL, is skipped.
            For lngSell = 0 To UBound(aryBuff) - 1 Step 2
                dr = ds.Tables("t_uidl").NewRow()
                dr.Item("Ruleid") = rid
                dr.Item("MsgNo") = aryBuff(lngSell)
                dr.Item("UIDL") = aryBuff(lngSell + 1)
                ds.Tables("t_uidl").Rows.Add(dr)
            Next
        Catch ex As Exception

        End Try

        Try
            da = New OleDb.OleDbDataAdapter(strSSQL, connLog)
            Dim cmdb = New OleDb.OleDbCommandBuilder(da)
            da.Update(ds, "t_uidl")
            cmd = New OleDb.OleDbCommand
            connLog.Open()
            cmd.Connection = connLog
            ' Only uidl rows whose UIDL and rule also appear in last_uidl are considered. When
            ' none match, MAX yields NULL, GetInt32 throws, and the function returns -1.
            cmd.CommandText = "SELECT Max(uidl.MsgNo) " & _
                                  "FROM uidl INNER JOIN last_uidl ON (uidl.Uidl = last_uidl.Uidl) AND (uidl.Ruleid = last_uidl.Ruleid)"
            dr2 = cmd.ExecuteReader
            cnt = 0
            While dr2.Read()
                Sum = dr2.GetInt32(0)
            End While
            dr2.Close()

            Return Sum

        Catch ex As Exception
            Return -1

        Finally
            If connLog IsNot Nothing Then
                connLog.Close()
            End If
        End Try


    End Function

    ''' <returns>0=Success</returns>
    Public Function UidlCopy(ByRef rid As Short, ByRef lngMsgNo As Integer) As Integer
        Dim rcd As String
        Dim CMD As OleDb.OleDbCommand
        Dim conn As OleDb.OleDbConnection = Nothing

        conn = New OleDb.OleDbConnection(setEVLogConnectionString)
        Try
            conn.Open()
            ' The rule id is converted to an integer before being concatenated, so only digits
            ' enter the SQL text.
            rcd = "DELETE * From last_uidl WHERE Ruleid=" & CStr(CInt(rid))
            CMD = New OleDb.OleDbCommand(rcd, conn)
            CMD.ExecuteNonQuery()
            CMD.Dispose()
            ' A lngMsgNo of 0 copies every uidl row column for column, which needs both tables to
            ' have the same layout. Otherwise only rows with MsgNo up to the value are copied; for
            ' example, 5 copies MsgNo 1 through 5. Neither branch filters by Ruleid.
            If lngMsgNo = 0 Then
                rcd = "INSERT INTO last_uidl SELECT uidl.* FROM uidl"
            Else
                rcd = "INSERT INTO last_uidl ( Ruleid, MsgNo, Uidl ) SELECT uidl.Ruleid, uidl.MsgNo, uidl.Uidl From uidl WHERE uidl.MsgNo<=" & lngMsgNo
            End If
            CMD = New OleDb.OleDbCommand(rcd, conn)
            CMD.ExecuteNonQuery()
            CMD.Dispose()
            ' The statements run without a transaction. A failure after the first delete leaves
            ' last_uidl already cleared for rid and still returns -1.
            rcd = "DELETE * From uidl"
            CMD = New OleDb.OleDbCommand(rcd, conn)
            CMD.ExecuteNonQuery()
            CMD.Dispose()
            Return 0
        Catch ex As Exception
            Return -1

        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try

    End Function

    Public Sub UidlClear()
        Dim rcd As String
        Dim CMD As OleDb.OleDbCommand
        ' This connection uses setLogConnectionString, not setEVLogConnectionString like the other
        ' functions, and any error is ignored without a result.
        Dim conn As OleDb.OleDbConnection = New OleDb.OleDbConnection(setLogConnectionString)
        Try
            conn.Open()
            rcd = "DELETE * From uidl"
            CMD = New OleDb.OleDbCommand(rcd, conn)
            CMD.ExecuteNonQuery()
            CMD.Dispose()
            conn.Close()
        Catch ex As Exception

        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try

    End Sub

    Public Sub getAccountInfo()
        Dim conn As OleDb.OleDbConnection = New OleDb.OleDbConnection
        Try
            ' The rule database is opened from the defNbitFile path with the ACE provider, not
            ' from either log connection string.
            conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(defNbitFile)
            conn.Open()
            Dim command As OleDb.OleDbCommand = New OleDb.OleDbCommand With {
                .Connection = conn,
                .CommandText = "SELECT Pop3Account From ConnectRule WHERE Validity=Yes;"
            }
            Dim reader As OleDb.OleDbDataReader = command.ExecuteReader()
            While (reader.Read())
                ' Empty or null accounts are skipped and the rest are trimmed. Items are appended
                ' without clearing the list, so calling this twice lists each account twice.
                If Not String.IsNullOrEmpty(reader("Pop3Account").ToString()) Then
                    F_Calvibex.Account.Items.Add(reader("Pop3Account").ToString().Trim())
                End If
            End While
            reader.Close()
        Catch ex As Exception
            MessageBox.Show("テーブルを開くことができません。ファイルを確認してください", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
    End Sub
End Module
