Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Net.Sockets
Imports System.Net.Mail

Partial Module Module_Main

    ''' <summary>
    ''' Runs every valid ConnectRule in ID order. With ConnMode = 1 it runs only the rule whose
    ''' SettingName equals TargetRule. Results go to rtnInfo and the event log, and progress shows
    ''' on F_Calvibex.lblState.
    ''' </summary>
    Public Sub ExecCalvibex(ByRef ConnMode As Byte, ByVal TargetRule As String)
        ' rtnCnt starts at 0 and is raised once per row before it is used, so the first rule read
        ' fills rtnInfo(1), the second fills rtnInfo(2), and this loop never writes slot 0.
        Dim rtnCnt As Integer
        Dim Conn As New OleDbConnection
        Dim Comm As OleDbCommand
        Dim JComm As OleDbCommand
        Dim tempStr As String
        Dim state As Short
        Dim dbRet As Integer
        Dim readData As OleDbDataReader

        ' The wait cursor is set once for the whole run, before the rule database is opened.
        Cursor.Current = Cursors.WaitCursor
        ' StopFlag is cleared at the start so that a cancel left from an earlier run cannot stop
        ' this one. The loop tests it once per rule, after the rule's tables are loaded and before
        ' its mail is processed.
        StopFlag = 0

        ' Rules are read from the Access file named by defNbitFile through the ACE 12.0 provider.
        Conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(defNbitFile)
        ' The connection is opened before the Try, so if opening fails the Finally below is not
        ' reached and the exception goes straight to the caller.
        Conn.Open()
        Try
        Comm = New OleDbCommand()
        Comm.Connection = Conn
        ' JComm first runs the count and is then reused for the row query, so its CommandText is
        ' replaced only after ExecuteScalar has run.
        JComm = New OleDbCommand("SELECT COUNT(*) FROM ConnectRule WHERE Validity=True", Conn)

        Dim CommStr As String
        ' Only valid rules are counted. rtnInfo and rtnCount are sized from this count even when
        ' ConnMode = 1 selects one rule by name regardless of Validity.
        Dim recCount As Integer = JComm.ExecuteScalar

        ' Any ConnMode other than 1 reads all valid rules in ID order. Mode 1 reads the rows whose
        ' SettingName matches, with no ORDER BY and no Validity filter.
        If ConnMode = 1 Then
            CommStr = "SELECT * FROM ConnectRule WHERE SettingName = ?"
            ' OLE DB binds ? placeholders by position, so the parameter name is ignored. The
            ' parameter is added after the COUNT query has run, since that query has no
            ' placeholder. A Nothing TargetRule is sent as an empty string.
            JComm.Parameters.AddWithValue("@SettingName", If(TargetRule, ""))
        Else
            CommStr = "SELECT * FROM ConnectRule WHERE Validity=True ORDER BY ConnectRule.ID"
        End If

        JComm.CommandText = CommStr
        ' The reader stays open on Conn for the whole loop, while each target table below is read
        ' over a connection of its own.
        readData = JComm.ExecuteReader()

        ' The upper bound recCount + 1 gives recCount + 2 slots. With 3 valid rules the indexes
        ' run from 0 to 4.
        ReDim rtnInfo(recCount + 1)
        ' rtnCount holds the number of valid rules, not the number of rows this loop actually
        ' reads. In mode 1, or after an early Exit Do, fewer slots are filled.
        rtnCount = recCount
        ' Slot 1 gets a time before any row is read, so it carries one even when no rule is found.
        ' Each rule then replaces its own slot's time before its start entry is logged.
        rtnInfo(1).execDate = Now
        ' Each row overwrites the module-level settings that getMail and ConvertMail read. A
        ' setting assigned only under a condition (POP3 server and password, dbPassword, body and
        ' header fields, collation fields, PerSubject) keeps the value left by an earlier rule
        ' when that condition is false.
        Do While readData.Read()
            rtnCnt = rtnCnt + 1

            If IsDBNull(readData("POP3Port")) Then
                POP3PortNum = 110
            Else
                ' Only a null port column falls back to 110. Any stored value is used as given.
                POP3PortNum = readData("POP3Port").ToString()
            End If

            'Pop3Account　の取得
            If IsDBNull(readData("Pop3Account").ToString()) Then
                rtnInfo(rtnCnt).Result = "アカウント名が設定されておりません。"
                ' Setup problems like this one only set Result and the 1002 code. The rule is
                ' still run, and a nonzero result from getMail or ConvertMail can later replace
                ' both.
                rtnInfo(rtnCnt).rtnCode = 1002
            Else
                strPop3Account = readData("Pop3Account").ToString().Trim()
            End If

            'SSL使用
            If readData("POPSSL") = True Then
                ' blnSslReceive, like the other Boolean-driven flags in this loop, is assigned on
                ' both branches, so it never carries over from the previous rule.
                blnSslReceive = True
            Else
                blnSslReceive = False
            End If

            'SettingName
            If IsDBNull(readData("SettingName").ToString()) Then
                rtnInfo(rtnCnt).Result = "受信メール設定名が設定されておりません。"
                rtnInfo(rtnCnt).rtnCode = 1002
            Else
                ' SettingName is stored trimmed, while the mode-1 query above compares TargetRule
                ' with the column exactly as stored.
                SettingName = readData("SettingName").ToString().Trim()
            End If
            ' The subject text goes into the Char array of the result record. convSubject below
            ' keeps the same trimmed text as a String.
            rtnInfo(rtnCnt).subject = readData("MailSubject").ToString().Trim

            Dim ReceiveMethod As Short
            If IsDBNull(readData("ReceiveMethod")) = True Then
                ReceiveMethod = 0
            Else
                ReceiveMethod = readData("ReceiveMethod")
            End If

            ' A ReceiveMethod of 0, or a null one, fetches by POP3. Any other value converts files
            ' from ConvertFolder, so only the settings for that path are read.
            If ReceiveMethod = 0 Then
                rtnInfo(rtnCnt).Account = readData("Pop3Account").ToString().Trim()

                'Pop3Server　の取得
                If IsDBNull(readData("Pop3Server").ToString()) Then
                    rtnInfo(rtnCnt).Result = "受信メールサーバー名が設定されておりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    strPOP3ServerName = readData("Pop3Server").ToString().Trim()
                End If

                'Pop3Password　の取得
                CryptFlag = "Pass"
                ' CryptFlag is set to "Pass" before each Decrypt call in this loop, and the plain
                ' text is read from OrgPasswd right after. The flag, the call and the read must
                ' stay together in that order.
                tempStr = readData("Pop3Password").ToString().Trim()
                Decrypt(tempStr)
                strPop3Password = OrgPasswd

                ' Apop is stored as 1 or 0 rather than as a Boolean.
                If readData("Apop") = True Then
                    Apop = 1
                Else
                    Apop = 0
                End If

            Else
                If IsDBNull(readData("ConvertFolder").ToString()) Then
                    rtnInfo(rtnCnt).Result = "コンバートファイルフォルダーが設定されていません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    strConvertFolder = readData("ConvertFolder").ToString().Trim()
                End If

            End If

            'access file name 
            If IsDBNull(readData("FileName").ToString()) Then
                rtnInfo(rtnCnt).Result = "データベースファイル名が設定されておりません。"
                rtnInfo(rtnCnt).rtnCode = 1002
            Else
                ' tableFileName and tableName are stored trimmed. tableName is trimmed again when
                ' the main table name is built below.
                tableFileName = readData("FileName").ToString().Trim()
            End If

            'テーブル名
            If IsDBNull(readData("TableName").ToString()) Then
                rtnInfo(rtnCnt).Result = "テーブル名が設定されておりません。"
                rtnInfo(rtnCnt).rtnCode = 1002
            Else
                tableName = readData("TableName").ToString().Trim()
            End If

            'csvdefファイル名
            If Not (Trim(readData("ExcelFileName").ToString()).Length > 0) Then
                ' A blank or whitespace-only ExcelFileName clears csvDefFileName, so no definition
                ' file name carries over from an earlier rule.
                csvDefFileName = ""
            Else
                csvDefFileName = Trim(readData("ExcelFileName").ToString())
            End If

            'view mode
            If (readData("TableMode").ToString() = "3") Then
                'TableModeの設定
                If IsDBNull(readData("MessageFld").ToString()) Then
                    rtnInfo(rtnCnt).Result = "本文出力フィールド名が設定されておりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    ' Unlike most names in this loop, MessageFldName and HeaderFldName are kept
                    ' without trimming, and both are read only when TableMode is "3".
                    MessageFldName = readData("MessageFld").ToString()
                End If

                If Not IsDBNull(readData("HeaderFld").ToString()) Then
                    HeaderFldName = readData("HeaderFld").ToString()
                End If
            End If

            'check mode
            If (readData("TableMode").ToString() = "4") Then

                If IsDBNull(readData("CollateType").ToString()) Then
                    rtnInfo(rtnCnt).Result = "照合方法が設定されておりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    ' CollateType, CollateFldName and MarkFldName are read only for TableMode "4"
                    ' and are stored untrimmed.
                    CollateType = readData("CollateType").ToString()
                End If

                If IsDBNull(readData("CollateFld").ToString()) Then
                    rtnInfo(rtnCnt).Result = "照合対象フィールド名が設定されておりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    CollateFldName = readData("CollateFld").ToString()
                End If

                If IsDBNull(readData("MarkFld").ToString()) Then
                    rtnInfo(rtnCnt).Result = "照合結果反映フィールド名が設定されておりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    MarkFldName = readData("MarkFld").ToString()
                End If

            End If

            'per subject
            If readData("SubjectMode").ToString() = "1" Then
                ' SubjectMode is matched as text, so only "0", "1" and "2" are recognised.
                PerSubject = 1
            ElseIf readData("SubjectMode").ToString() = "0" Then
                PerSubject = 0
            ElseIf readData("SubjectMode").ToString() = "2" Then
                PerSubject = 2
            End If

            'dbFileType
            If IsDBNull(readData("dbFileType")) Then
                ' dbFileTypeFlag is compared with the strings "40" and "50" and also with numeric
                ' Case values below, so it must hold a numeric code. A null column becomes 0 and
                ' takes the OLE DB path.
                dbFileTypeFlag = 0
            Else
                dbFileTypeFlag = readData("dbFileType").ToString()
            End If

            'servername
            If IsDBNull(readData("ServerName").ToString()) Then
                ' ServerName, DatabaseName and dbUserID are stored without trimming.
                ServerName = ""
            Else
                ServerName = readData("ServerName").ToString()
            End If

            'database
            If IsDBNull(readData("DatabaseName").ToString()) Then
                DatabaseName = ""
            Else
                DatabaseName = readData("DatabaseName").ToString()
            End If

            'userid
            If IsDBNull(readData("dbUserID").ToString()) Then
                dbUserID = ""
            Else
                dbUserID = readData("dbUserID").ToString()
            End If

            'convSubject
            If Trim(readData("MailSubject").ToString()).Length > 0 Then
                ' convSubject holds the same trimmed MailSubject text that went into the result
                ' record above, or an empty string when that text is blank.
                convSubject = Trim(readData("MailSubject").ToString())
            Else
                convSubject = ""
            End If

            '#3.mail delete
            If readData("mailDelete") = True Then
                ' delMale and MsgReceiveFlag, like Apop, turn the Boolean columns into 1 or 0.
                delMale = 1
            Else
                delMale = 0
            End If

            If readData("NewMsgOnly") = True Then
                MsgReceiveFlag = 1
            Else
                MsgReceiveFlag = 0
            End If

            'content type check
            If readData("ContentTypeCheck") = True Then
                TypeCheckFlag = 1
                If IsDBNull(readData("CharsetText")) = True Then
                    ' When content-type checking is on but no charset is stored, DEFAULT_CHARASET
                    ' is used.
                    strCharset = DEFAULT_CHARASET
                Else
                    strCharset = readData("CharsetText").ToString()
                End If
            Else
                ' Without content-type checking the charset is cleared.
                TypeCheckFlag = 0
                strCharset = ""
            End If

            If readData("HeaderPickOut") = True Then
                ' PickOutFlag drives setTextStrE and setTextStrH. With 1, they reduce From, To,
                ' Reply-To and Return-Path to bare addresses and use the converted Date. With 0,
                ' they keep the header text.
                PickOutFlag = 1
            Else
                PickOutFlag = 0
            End If

            'パスワード取得
            If Trim(readData("dbPassword").ToString()) <> "" Then
                CryptFlag = "Pass"
                tempStr = Trim(readData("dbPassword").ToString())
                Decrypt(tempStr)
                dbPassword = OrgPasswd
            End If

            Separator = readData("Separator").ToString()

            ' A Separator of 0 is stored as 1, so later code never gets 0 from here.
            If Separator = 0 Then
                Separator = 1
            End If

            ' A blank TableMode becomes 0.
            If Trim(readData("TableMode").ToString()).Length > 0 Then
                TableMode = readData("TableMode").ToString()
            Else
                TableMode = 0
            End If

            '#19. 定義書修飾
            If readData("TeigiOption") = True Then
                ' TeigiOption is kept as a Boolean, unlike the 1 or 0 flags above.
                TeigiOption = True
            Else
                TeigiOption = False
            End If

            'For SubTable
            If readData("subTableFlag") = True Then
                ' True is kept as -1, the integer value of True in VB. The second sub table is
                ' considered only when the first is on.
                subTableFlag = -1
            Else
                ' subTableFlag2 is not reset on this branch. All code below reads it only after
                ' testing subTableFlag = -1.
                subTableFlag = 0
            End If

            If subTableFlag = -1 Then
                If IsDBNull(readData("subExcelFileName").ToString()) Then
                    rtnInfo(rtnCnt).Result = "定義ファイルが設定されておりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    ' For the first sub table, the definition file, the table name and both link
                    ' field names are each stored trimmed.
                    subExcelFileName = Trim(readData("subExcelFileName").ToString())
                End If

                If IsDBNull(readData("mainLinkName").ToString()) Then
                    rtnInfo(rtnCnt).Result = "リンクフィールド名が設定されておりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    mainLinkName = Trim(readData("mainLinkName").ToString())
                End If

                If IsDBNull(readData("subTableName").ToString()) Then
                    rtnInfo(rtnCnt).Result = "サブテーブル名が設定されておりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    subTableName = Trim(readData("subTableName").ToString())
                End If

                If IsDBNull(readData("subLinkName").ToString()) Then
                    rtnInfo(rtnCnt).Result = "リンクフィールド名が設定されておりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002
                Else
                    subLinkName = Trim(readData("subLinkName").ToString())
                End If

                If readData("subTableFlag2") = True Then
                    ' subTableFlag2 uses the same -1 and 0 values as subTableFlag.
                    subTableFlag2 = -1
                Else
                    subTableFlag2 = 0
                End If

                If subTableFlag2 = -1 Then

                    If IsDBNull(readData("subExcelFileName2").ToString()) Then
                        rtnInfo(rtnCnt).Result = "定義ファイルが設定されておりません。"
                        rtnInfo(rtnCnt).rtnCode = 1002
                    Else
                        subExcelFileName2 = Trim(readData("subExcelFileName2").ToString())
                    End If

                    If IsDBNull(readData("subTableName2").ToString()) Then
                        rtnInfo(rtnCnt).Result = "サブテーブル名が設定されておりません。"
                        rtnInfo(rtnCnt).rtnCode = 1002
                    Else
                        subTableName2 = Trim(readData("subTableName2").ToString())
                    End If

                    If IsDBNull(readData("subTable2LinkName").ToString()) Then
                        rtnInfo(rtnCnt).Result = "リンクフィールド名が設定されておりません。"
                        rtnInfo(rtnCnt).rtnCode = 1002
                    Else
                        ' The second sub table carries two link names, subTable2LinkName and
                        ' subTable1LinkName, and both are read only when this second sub table is
                        ' on.
                        subTable2LinkName = Trim(readData("subTable2LinkName").ToString())
                    End If

                    If IsDBNull(readData("subTable1LinkName").ToString()) Then
                        rtnInfo(rtnCnt).Result = "リンクフィールド名が設定されておりません。"
                        rtnInfo(rtnCnt).rtnCode = 1002
                    Else
                        subTable1LinkName = Trim(readData("subTable1LinkName").ToString())
                    End If

                Else

                    ' With the second sub table off, its four settings are cleared, so none of
                    ' them can come from an earlier rule.
                    subExcelFileName2 = ""
                    subTableName2 = ""
                    subTable2LinkName = ""
                    subTable1LinkName = ""

                End If

            Else

                ' Both sub-table sets are cleared, so an earlier rule's link settings cannot reach
                ' this one.
                subExcelFileName = ""
                mainLinkName = ""
                subTableName = ""
                subLinkName = ""

                subExcelFileName2 = ""
                subTableName2 = ""
                subTable2LinkName = ""
                subTable1LinkName = ""

            End If

            '#18. 添付ファイルフォルダー名
            If IsDBNull(readData("AttachFolder").ToString()) Then
                strAttachFolder = ""
            Else
                ' The attachment folder and the five attachment field names are stored untrimmed,
                ' and each one ends up as an empty string when its column is null.
                strAttachFolder = readData("AttachFolder").ToString()
            End If


            If IsDBNull(readData("AttachField1").ToString()) Then
                strAttachField1 = ""
            Else
                strAttachField1 = readData("AttachField1").ToString()
            End If
            If IsDBNull(readData("AttachField2").ToString()) Then
                strAttachField2 = ""
            Else
                strAttachField2 = readData("AttachField2").ToString()
            End If

            If IsDBNull(readData("AttachField3").ToString()) Then
                strAttachField3 = ""
            Else
                strAttachField3 = readData("AttachField3").ToString()
            End If

            If IsDBNull(readData("AttachField4").ToString()) Then
                strAttachField4 = ""
            Else
                strAttachField4 = readData("AttachField4").ToString()
            End If

            If IsDBNull(readData("AttachField5").ToString()) Then
                strAttachField5 = ""
            Else
                strAttachField5 = readData("AttachField5").ToString()
            End If

            '#20. Mail Error Function
            If readData("SendErrorMail") = True Then
                ' SendErrFlag and the SMTP settings that follow are read for every rule, whatever
                ' ReceiveMethod holds.
                SendErrFlag = True
            Else
                SendErrFlag = False

            End If

            ' DBNull.ToString() is an empty string, so a null column also takes the empty branch.
            If String.IsNullOrEmpty(readData("FromAddress").ToString()) = True Then
                strFromAdd = ""
            Else
                strFromAdd = readData("FromAddress").ToString()
            End If

            If String.IsNullOrEmpty(readData("ToAddress").ToString()) = True Then
                strToAdd = ""
            Else
                strToAdd = readData("ToAddress").ToString()
            End If

            If String.IsNullOrEmpty(readData("SMTPServer").ToString()) = True Then
                strSMTPServer = ""
            Else
                strSMTPServer = readData("SMTPServer").ToString()
            End If

            If readData("SMTPAuth") = True Then
                ' SMTPAuthFlag is a Boolean. The account and password below are read whether or
                ' not authentication is on.
                SMTPAuthFlag = True
            Else
                SMTPAuthFlag = False
            End If

            ' The SMTP account is stored untrimmed, while the password is trimmed before it is
            ' decrypted.
            If String.IsNullOrEmpty(readData("SMTPAccount").ToString()) = True Then
                strSMTPAccount = ""
            Else
                strSMTPAccount = readData("SMTPAccount").ToString()
            End If

            If String.IsNullOrEmpty(readData("SMTPPasswd").ToString()) = True Then
                strSMTPPasswd = ""
            Else
                ' The SMTP password goes through the same Decrypt and OrgPasswd sequence as the
                ' POP3 password. An empty column leaves it empty without calling Decrypt.
                CryptFlag = "Pass"
                tempStr = readData("SMTPPasswd").ToString().Trim()
                Decrypt(tempStr)
                strSMTPPasswd = OrgPasswd
            End If

            ' A missing port falls back to 25. A non-numeric value makes CInt throw.
            If String.IsNullOrEmpty(readData("SMTPPort").ToString()) = True Then
                SMTPPortNo = 25
            Else
                SMTPPortNo = CInt(readData("SMTPPort").ToString())
            End If

            ' This replaces the account set for POP3 rules with account@server. The server part
            ' comes from strPOP3ServerName, which conversion rules do not assign.
            rtnInfo(rtnCnt).Account = Trim(strPop3Account) & "@" & Trim(strPOP3ServerName)
            rtnInfo(rtnCnt).execDate = Now()

            'ADD EVENT LOG
            Try
                ' A failure writing the start entry is ignored, so the rule still runs.
                addEventLogStart(rtnCnt)
            Catch ex As Exception

            End Try

            ' Mode 4 loads no target tables, so tbl, schema and their sub-table counterparts are
            ' left as they were.
            If TableMode <> 4 Then

                ' A new DataSet is made for each rule, so after a successful load tbl points at a
                ' table that holds only this rule's rows.
                Dim dataSet As New DataSet("MainSet")

                ' Types 40 and 50 are read through ODBC. Every other type goes through OLE DB
                ' below.
                If dbFileTypeFlag = "40" Or dbFileTypeFlag = "50" Then

                    ' setConnectionString builds the connection string only after this row's
                    ' settings have been stored above.
                    Dim ODBCConn As New OdbcConnection(setConnectionString())

                    ' A failure while opening, filling or reading the schema shows no message. It
                    ' clears schema, so no earlier rule's columns are used and each mail of this
                    ' rule is then counted as an error.
                    Try

                        ' MainTableName is used as typed, with no brackets or sheet suffix on the
                        ' ODBC path.
                        MainTableName = tableName.Trim()

                        If subTableFlag = 0 Then
                            CommStr = "SELECT * FROM " & MainTableName
                        Else
                            ' With sub tables linked, main rows are ordered by the link field.
                            ' Table and field names cannot be parameters, so they are concatenated
                            ' exactly as stored in ConnectRule.
                            CommStr = "SELECT * FROM " & MainTableName & " ORDER BY " & subLinkName.ToString().Trim()
                        End If


                        Dim ODBCComm As New OdbcCommand(CommStr, ODBCConn)
                        Dim ODBCAdapt As New OdbcDataAdapter
                        ODBCAdapt.SelectCommand = ODBCComm
                        ODBCConn.Open()
                        ODBCAdapt.SelectCommand.Prepare()
                        ' Fill adds the rows as table TMain of this rule's DataSet, and the next
                        ' line reads the table back by that name.
                        ODBCAdapt.Fill(dataSet, "TMain")

                        ' tbl is replaced only when Fill succeeds. After a failure it still holds
                        ' an earlier table, while schema is cleared.
                        tbl = dataSet.Tables("TMain")

                        Dim ODBCReader As OdbcDataReader
                        ' Fill leaves a connection it did not open still open, so the same command
                        ' can run a second time here. This second execution only reads column
                        ' metadata through GetSchemaTable.
                        ODBCReader = ODBCAdapt.SelectCommand.ExecuteReader()
                        ' ODBC schema rows go through OdbcTextTypes, so narrow text columns are
                        ' reported with the Unicode types.
                        schema = OdbcTextTypes(ODBCReader.GetSchemaTable())
                        ODBCReader.Close()


                    Catch ex As Exception
                        schema = Nothing

                    Finally

                        If ODBCConn IsNot Nothing Then
                            ODBCConn.Close()
                        End If

                    End Try


                    ' Sub tables are loaded whether or not the main table load succeeded.
                    If subTableFlag = -1 Then

                        'sub table 1
                        Dim subDataSet1 As New DataSet("Sub1Set")
                        Dim ODBCConn1 As New OdbcConnection(setConnectionString())

                        ' Unlike the main table, a failure here shows nothing and clears nothing,
                        ' so tbl1 and schema1 can still hold an earlier rule's sub table.
                        Try

                            SubTable1Name = subTableName.Trim()

                            ' Sub-table queries have no ORDER BY. Only the main table is sorted,
                            ' and only when sub tables are on.
                            Dim ODBCComm1 As New OdbcCommand("SELECT * FROM " & SubTable1Name, ODBCConn1)
                            Dim ODBCAdapt1 As New OdbcDataAdapter
                            ODBCAdapt1.SelectCommand = ODBCComm1
                            ODBCConn1.Open()
                            ODBCAdapt1.SelectCommand.Prepare()
                            ODBCAdapt1.Fill(subDataSet1, "TSub1")
                            tbl1 = subDataSet1.Tables("TSub1")

                            Dim ODBCReader1 As OdbcDataReader
                            ODBCReader1 = ODBCAdapt1.SelectCommand.ExecuteReader()
                            schema1 = OdbcTextTypes(ODBCReader1.GetSchemaTable())
                            ODBCReader1.Close()

                        Catch ex As Exception

                        Finally

                            If ODBCConn1 IsNot Nothing Then
                                ODBCConn1.Close()
                            End If

                        End Try

                        ' The second sub table is loaded only inside the first sub-table branch,
                        ' over its own connection.
                        If subTableFlag2 = -1 Then

                            Dim subDataSet2 As New DataSet("Sub2Set")
                            Dim ODBCConn2 As New OdbcConnection(setConnectionString())

                            Try

                                SubTable2Name = Trim(subTableName2)

                                Dim ODBCComm2 As New OdbcCommand("SELECT * FROM " & SubTable2Name, ODBCConn2)
                                Dim ODBCAdapt2 As New OdbcDataAdapter
                                ODBCAdapt2.SelectCommand = ODBCComm2
                                ODBCConn2.Open()
                                ODBCAdapt2.SelectCommand.Prepare()
                                ODBCAdapt2.Fill(subDataSet2, "TSub2")
                                ' tbl2 and schema2 follow the same rule as the first sub table: a
                                ' failure leaves their earlier values in place.
                                tbl2 = subDataSet2.Tables("TSub2")

                                Dim ODBCReader2 As OdbcDataReader
                                ODBCReader2 = ODBCAdapt2.SelectCommand.ExecuteReader()
                                schema2 = OdbcTextTypes(ODBCReader2.GetSchemaTable())

                                ODBCReader2.Close()

                            Catch ex As Exception

                            Finally

                                If ODBCConn2 IsNot Nothing Then
                                    ODBCConn2.Close()
                                End If

                            End Try

                        End If

                    End If

                Else

                    ' Conn2 is built from setConnectionString, the same source as the ODBC path,
                    ' and the Finally closes it whether or not the load succeeds.
                    Dim Conn2 As New OleDbConnection(setConnectionString)

                    Try
                        'MainTable
                        Select Case dbFileTypeFlag
                            ' Only types 10 and 11 change the name. Every other type, listed here
                            ' or not, uses the trimmed table name as it stands.
                            Case 0, 1, 20, 21, 40
                                MainTableName = tableName.Trim()
                            Case 10, 11
                                ' Excel sheets (types 10 and 11) are addressed as [Name$] through
                                ' the ACE provider. A rule naming Sheet1 reads [Sheet1$].
                                MainTableName = "[" + tableName.Trim() + "$]"
                            Case 30

                                MainTableName = tableName.Trim()
                            Case Else
                                MainTableName = tableName.Trim()
                        End Select

                        Conn2.Open()

                        If subTableFlag = 0 Then
                            CommStr = "SELECT * FROM " & MainTableName

                        Else

                            CommStr = "SELECT * FROM " & MainTableName & " ORDER BY " & subLinkName.ToString().Trim()

                        End If

                        Dim Comm2 As New OleDbDataAdapter(CommStr, Conn2)
                        Comm2.SelectCommand.Prepare()
                        Comm2.Fill(dataSet, "TMain")
                        tbl = dataSet.Tables("TMain")

                        Dim readData2 As OleDbDataReader
                        ' As in the ODBC branch, the connection is still open after Fill, so the
                        ' command runs again only to read GetSchemaTable.
                        readData2 = Comm2.SelectCommand.ExecuteReader()
                        ' The OLE DB schema table is stored as returned. Only the ODBC path
                        ' rewrites ProviderType.
                        schema = readData2.GetSchemaTable()
                        readData2.Close()

                    Catch ex As Exception
                        schema = Nothing

                    Finally
                        If Not Conn2 Is Nothing Then
                            Conn2.Close()
                        End If
                    End Try

                    If subTableFlag = -1 Then

                        Dim subDataSet1 As New DataSet("Sub1Set")
                        Dim Conn3 As New OleDbConnection(setConnectionString)

                        Try
                            ' The sub-table name follows the same rule as the main table: brackets
                            ' and a $ suffix for types 10 and 11 only.
                            Select Case dbFileTypeFlag
                                Case 0, 1, 20, 21, 40
                                    SubTable1Name = subTableName.Trim()
                                Case 10, 11
                                    SubTable1Name = "[" + subTableName.Trim() + "$]"
                                Case 30
                                    SubTable1Name = subTableName.Trim()

                                Case Else
                                    SubTable1Name = subTableName.Trim()

                            End Select

                            ' Conn3 and Conn4 are separate from Conn2, which the main table's
                            ' Finally has already closed.
                            Conn3.Open()
                            Dim Comm3 As New OleDbDataAdapter("SELECT * FROM " & SubTable1Name, Conn3)
                            Comm3.SelectCommand.Prepare()
                            Comm3.Fill(subDataSet1, "TSub1")
                            tbl1 = subDataSet1.Tables("TSub1")

                            Dim readData3 As OleDbDataReader
                            readData3 = Comm3.SelectCommand.ExecuteReader()
                            schema1 = readData3.GetSchemaTable()

                            readData3.Close()

                        Catch ex As Exception

                        Finally
                            If Not Conn3 Is Nothing Then
                                Conn3.Close()
                            End If
                        End Try

                        If subTableFlag2 = -1 Then

                            Dim subDataSet2 As New DataSet("Sub2Set")
                            Dim Conn4 As New OleDbConnection(setConnectionString)

                            Try

                                ' Same naming rule for the second sub table: with types 10 and 11,
                                ' a sheet called Orders is read as [Orders$].
                                Select Case dbFileTypeFlag
                                    Case 0, 1, 20, 21, 40
                                        SubTable2Name = Trim(subTableName2)
                                    Case 10, 11
                                        SubTable2Name = "[" + Trim(subTableName2) + "$]"
                                    Case 30
                                        SubTable2Name = Trim(subTableName2)

                                    Case Else
                                        SubTable2Name = Trim(subTableName2)

                                End Select

                                Conn4.Open()
                                Dim Comm4 As New OleDbDataAdapter("SELECT * FROM " & SubTable2Name, Conn4)
                                Comm4.SelectCommand.Prepare()
                                Comm4.Fill(subDataSet2, "TSub2")
                                tbl2 = subDataSet2.Tables("TSub2")

                                Dim readData4 As OleDbDataReader
                                readData4 = Comm4.SelectCommand.ExecuteReader()
                                schema2 = readData4.GetSchemaTable()
                                readData4.Close()

                            Catch ex As Exception

                            Finally

                                If Not Conn4 Is Nothing Then
                                    Conn4.Close()
                                End If
                            End Try

                        End If

                    End If

                End If

            End If

            ' The rule's ID is handed to getMail or ConvertMail as state.
            state = readData("ID")
            'mainループの実行
            If StopFlag = 1 Then
                ' Exit Do here skips getMail or ConvertMail for this rule and its closing log
                ' entry, although the start entry has already been attempted.
                Exit Do
            End If

            'loop--
            If ReceiveMethod = 0 Then
                ' Only getMail receives ConnMode. ConvertMail gets the result slot and the rule
                ' ID.
                dbRet = getMail(rtnCnt, state, ConnMode)
            Else
                dbRet = ConvertMail(rtnCnt, state)
            End If

            '#46 getMail Errors01
            If dbRet <> 0 Then

                ' The texts for 100 to 107 describe POP3 failures, so a file-conversion rule gets
                ' an empty Result with the same 1002 code.
                If dbRet = 100 Then  'POP3Key
                    ' Codes 100 and 101, like -104, -110, -111, -112 and -113, end the whole run.
                    ' Each one logs its own entry first, because Exit Do skips the addEventLog
                    ' call at the end of the loop.
                    If ReceiveMethod = 0 Then
                        rtnInfo(rtnCnt).Result = "POP3サーバー名ならびにポート番号を確認してください"
                    Else
                        rtnInfo(rtnCnt).Result = ""
                    End If

                    rtnInfo(rtnCnt).rtnCode = 1002

                    addEventLog(rtnCnt)
                    ' The status label shows the code that stopped the run.
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。(100)"
                    Exit Do

                ElseIf dbRet = 101 Then  'PasswordKey
                    If ReceiveMethod = 0 Then
                        rtnInfo(rtnCnt).Result = "ユーザー名またはパスワードを確認してください。"
                    Else
                        rtnInfo(rtnCnt).Result = ""
                    End If
                    rtnInfo(rtnCnt).rtnCode = 1002

                    addEventLog(rtnCnt)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。(101)"
                    Exit Do
                ElseIf dbRet = 102 Then  'Mail Count
                    If ReceiveMethod = 0 Then
                        rtnInfo(rtnCnt).Result = "メールボックスにメールがありません。"
                    Else
                        rtnInfo(rtnCnt).Result = ""
                    End If

                    ' Codes 102, 103, 104, 107 and -105 do not stop the run. The rule's slot keeps
                    ' the message and is logged by the addEventLog call at the end of the loop,
                    ' and then the next rule runs.
                    rtnInfo(rtnCnt).rtnCode = 1002

                ElseIf dbRet = 103 Then  'Mail Count
                    If ReceiveMethod = 0 Then
                        rtnInfo(rtnCnt).Result = "メールの件数取得に失敗しました。"
                    Else
                        rtnInfo(rtnCnt).Result = ""
                    End If
                    rtnInfo(rtnCnt).rtnCode = 1002

                ElseIf dbRet = 104 Then  'Header
                    If ReceiveMethod = 0 Then
                        rtnInfo(rtnCnt).Result = "ヘッダーの取得に失敗しました。"
                    Else
                        rtnInfo(rtnCnt).Result = ""
                    End If
                    rtnInfo(rtnCnt).rtnCode = 1002

                ElseIf dbRet = 107 Then
                    If ReceiveMethod = 0 Then
                        rtnInfo(rtnCnt).Result = "メールの取得に失敗しました。"
                    Else
                        rtnInfo(rtnCnt).Result = ""
                    End If
                    rtnInfo(rtnCnt).rtnCode = 1002

                ElseIf dbRet = -104 Then

                    rtnInfo(rtnCnt).Result = "データベースファイルが存在しない可能性があります。"
                    rtnInfo(rtnCnt).rtnCode = 1002

                    addEventLog(rtnCnt)
                    ' The label shows this code as 104, without the minus sign that dbRet carries.
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。(104)"
                    Exit Do
                ElseIf dbRet = -105 Then

                    rtnInfo(rtnCnt).Result = "何らかの理由でメールの取得に失敗しました。"
                    rtnInfo(rtnCnt).rtnCode = 1002

                ElseIf dbRet = -110 Then

                    rtnInfo(rtnCnt).Result = "テータベースにテーブルが見つかりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002

                    addEventLog(rtnCnt)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。(-110)"
                    Exit Do

                ElseIf dbRet = -111 Then
                    rtnInfo(rtnCnt).Result = "定義ファイルが見つかりません。"
                    rtnInfo(rtnCnt).rtnCode = 1002

                    addEventLog(rtnCnt)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。(-111)"
                    Exit Do
                ElseIf dbRet = -112 Then
                    rtnInfo(rtnCnt).Result = "定義ファイルを確認してください。"
                    rtnInfo(rtnCnt).rtnCode = 1002

                    addEventLog(rtnCnt)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。(-112)"
                    Exit Do
                ElseIf dbRet = -113 Then
                    ' Any nonzero code not matched in this chain leaves Result and rtnCode as they
                    ' were, and the loop goes on to the final logging step.
                    rtnInfo(rtnCnt).Result = "サブテーブル1またはサブテーブル2のテーブル名に予約語が使用されている可能性があります。"
                    rtnInfo(rtnCnt).rtnCode = 1002

                    addEventLog(rtnCnt)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。(-113)"
                    Exit Do
                End If


            End If

            ' And does not short-circuit in VB, so addEventLog runs for every rule that reaches
            ' here, whatever ModeFlag and TrialLevel hold. Its result only gates the registry
            ' state and the trial-limit check, and setLicenseNote runs when setTrialLimitValue
            ' returns 0.
            If addEventLog(rtnCnt) > 0 And ModeFlag = 0 AndAlso TrialLevel = 0 Then
                ClassRegistry.setStateValue(1)
                If ClassRegistry.setTrialLimitValue() = 0 Then
                    setLicenseNote()
                End If

            End If

        Loop
        '#41. Inf Close
        Call readData.Close()

        ' This runs once after the loop, also when an error or a cancel leaves it early.
        setRASInterval()
        Finally
        ' Conn is closed on every way out of the Try, but exceptions are not caught here and reach
        ' the caller afterwards. readData.Close and setRASInterval run only when the loop ends
        ' without an exception.
        If Not (Conn Is Nothing) Then
            Conn.Close()
        End If
        End Try

    End Sub

    ''' <summary>
    ''' The MariaDB ODBC driver reports text columns as VarChar, Text and Char, which the writers
    ''' leave out; they are turned into the NVarChar, NText and NChar that the writers fill.
    ''' </summary>
    Private Function OdbcTextTypes(ByVal table As DataTable) As DataTable
        ' The ProviderType column is unlocked so its values can be rewritten in place.
        table.Columns("ProviderType").ReadOnly = False
        For Each r As DataRow In table.Rows
            ' Each row describes one result column. A column reported as OdbcType.VarChar leaves
            ' this loop as NVarChar, and any other type, such as Int, is left as it was.
            Select Case r("ProviderType")
                Case OdbcType.VarChar : r("ProviderType") = OdbcType.NVarChar
                Case OdbcType.Text : r("ProviderType") = OdbcType.NText
                Case OdbcType.Char : r("ProviderType") = OdbcType.NChar
            End Select
        Next
        ' The same table object that came in is returned, already changed.
        Return table
    End Function

End Module
