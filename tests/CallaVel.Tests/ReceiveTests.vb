Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite
Imports CallaVel

Namespace Receive

    ' Shared setup of the receive and mailbox tests: a new user with the main form open, the test
    ' dovecot's mailbox (POP3_DIR, POP3_PORT; user alice / secret) holding the mails a test puts there,
    ' rules inserted into the user's bppRule.nbs, and the target Access file made in the stand-in's
    ' storage (plain SQLite with the stored types named in stubs/OleDbConnection.vb).
    Friend Module Rx
        ''' <summary>
        ''' The mail user's maildir; the POP3_DIR and POP3_PORT environment variables choose the
        ''' server, and a local default is used when they are missing.
        ''' </summary>
        Public ReadOnly Box As String = Path.Combine(If(Environment.GetEnvironmentVariable("POP3_DIR"), "/tmp/callavel-pop3"), "mail", "alice")
        Public ReadOnly Port As String = If(Environment.GetEnvironmentVariable("POP3_PORT"), "11110")
        ''' <summary>
        ''' The process ID in the folder name keeps separate test processes from sharing one work
        ''' folder.
        ''' </summary>
        Public ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "callavel-rx-" & Process.GetCurrentProcess().Id)
        Public ReadOnly Target As String = Path.Combine(Work, "target.accdb")
        Public ReadOnly RuleFile As String = Path.Combine(App.UserData, "bppRule.nbs")
        Public ReadOnly LogFile As String = Path.Combine(App.UserData, "bppLog.nbs")
        ''' <summary>
        ''' The number in the last mail file's name; Put keeps these numbers increasing.
        ''' </summary>
        Private seq As Long

        ''' <summary>New user with the main form open, an empty mailbox and work folder, the target file made by ddl.</summary>
        Public Function Setup(ByVal ddl As String) As F_Calvibex
            ' The timer mode is cleared before NewUser and Start, as Dispose also does after each
            ' test.
            autoConnectMode = 0
            App.NewUser()
            Dim main = App.Start()
            ' Every file in the mailbox is removed except the ones whose names begin with
            ' 'dovecot', which belong to the server rather than to the mails.
            For Each f In Directory.GetFiles(Box, "*", SearchOption.AllDirectories).Where(Function(x) Not Path.GetFileName(x).StartsWith("dovecot"))
                File.Delete(f)
            Next
            If Directory.Exists(Work) Then Directory.Delete(Work, True)
            Directory.CreateDirectory(Work)
            ' Rows runs the DDL, which also creates the target file in the freshly emptied work
            ' folder.
            Rows(Target, ddl)
            Return main
        End Function

        ''' <summary>Puts mails (LF line ends become CRLF) into the mailbox in this order, encoded by enc (UTF-8 if Nothing).</summary>
        Public Sub Put(ByVal enc As Encoding, ByVal ParamArray mails As String())
            For Each m In mails
                ' Each name is strictly greater than the last, even when two mails are written in
                ' the same tick: if the ticks read 100 twice, the names are 100 and 101. Names
                ' therefore sort in the order the mails are given.
                seq = Math.Max(seq + 1, Date.UtcNow.Ticks)
                ' Files go into the maildir's 'new' folder, and each line end is written as CRLF,
                ' as mail requires.
                File.WriteAllBytes(Path.Combine(Box, "new", seq & ".test"), If(enc, Encoding.UTF8).GetBytes(m.Replace(vbLf, vbCrLf)))
            Next
        End Sub

        ''' <summary>A mail from Taro dated 2024/03/05 10:00 +0900 with the subject, body and content headers given.</summary>
        Public Function Mail(ByVal subject As String, ByVal body As String, Optional ByVal headers As String = "Content-Type: text/plain; charset=utf-8" & vbLf & "Content-Transfer-Encoding: 8bit") As String
            ' The Message-ID comes from the subject's hash, so two mails with the same subject in
            ' one run share an ID.
            Return "From: Taro <taro@example.com>" & vbLf & "To: orders@example.com" & vbLf & "Subject: " & subject & vbLf &
                "Date: Tue, 05 Mar 2024 10:00:00 +0900" & vbLf & "Message-ID: <" & subject.GetHashCode() & "@example.com>" & vbLf &
                headers & vbLf & vbLf & body & vbLf
        End Function

        ''' <summary>Inserts a valid POP3 rule for alice into the user's rule file: TableMode 1, separator ':', all subjects, target table T; pairs of column name and value override. Returns its ID.</summary>
        Public Function Rule(ByVal ParamArray pairs As Object()) As Integer
            ' CryptPasswd is read right after Encrypt and stored as the rule's POP3 password.
            CryptFlag = "Pass"
            Cryptogram.Encrypt("secret")
            Dim v As New Dictionary(Of String, Object) From {{"SettingName", "受信1"}, {"Validity", 1}, {"Pop3Server", "127.0.0.1"},
                {"Pop3Account", "alice"}, {"Pop3Password", CryptPasswd}, {"POP3Port", Port}, {"FileName", Target}, {"TableName", "T"},
                {"TableMode", 1}, {"Separator", 1}, {"SubjectMode", 2}, {"dbFileType", 1}}
            ' pairs alternates column name and value; a pair overwrites a default or adds a
            ' column. For example, ('Separator', 11) replaces the default 1 with 11.
            For i = 0 To pairs.Length - 1 Step 2
                v(CStr(pairs(i))) = pairs(i + 1)
            Next
            ' One '?' placeholder is built per key, bound in the same order as the keys. The
            ' INSERT returns no rows, so the only row Rows collects is last_insert_rowid(), which
            ' CInt turns into the new rule's ID.
            Return CInt(Rows(RuleFile, "INSERT INTO ConnectRule (" & String.Join(",", v.Keys) & ") VALUES (" & String.Join(",", v.Keys.Select(Function(k) "?")) & "); SELECT last_insert_rowid()", v.Values.ToArray()))
        End Function

        ''' <summary>Runs SQL on a stand-in file and returns the rows as "a,b|c,d" (the first column of the first row for a scalar use).</summary>
        Public Function Rows(ByVal file As String, ByVal text As String, ByVal ParamArray args As Object()) As String
            Using cn As New SqliteConnection("Data Source=" & file), cmd = cn.CreateCommand()
                cn.Open()
                cmd.CommandText = text
                For Each a In args
                    cmd.Parameters.Add(New SqliteParameter With {.Value = a})
                Next
                Dim found As New List(Of String)
                Using r = cmd.ExecuteReader()
                    Do
                        While r.Read()
                            ' DATETIME columns are read with GetString so the stored text, such as
                            ' '2024/03/05 10:00:00', is compared as written. NULLs go through
                            ' Convert.ToString and give an empty field.
                            found.Add(String.Join(",", Enumerable.Range(0, r.FieldCount).Select(Function(i) If(r.GetDataTypeName(i) = "DATETIME" AndAlso Not r.IsDBNull(i), r.GetString(i), Convert.ToString(r.GetValue(i))))))
                        End While
                    Loop While r.NextResult()
                End Using
                Return String.Join("|", found)
            End Using
        End Function

        ''' <summary>The number of mails left on the server.</summary>
        Public Function Kept() As Integer
            ' Mails the server still holds are the files in both the 'cur' and 'new' maildir
            ' folders.
            Return Directory.GetFiles(Path.Combine(Box, "cur")).Length + Directory.GetFiles(Path.Combine(Box, "new")).Length
        End Function
    End Module

    Public Class ReceiveTests
        Implements IDisposable
        ''' <summary>
        ''' The table of most tests: Subject and Date are filled from the mail header, Name and Qty
        ''' from labelled body lines, and Comment from a label whose value can run over several
        ''' lines.
        ''' </summary>
        Private Const Orders As String = "CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Subject VARCHAR(255), [Date] DATETIME, Name VARCHAR(50), Qty LONG, Comment MEMO TEXT)"

        <Fact>
        Public Sub ReceiveNowStoresEachMailAndLogsIt()
            Dim main = Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田" & vbLf & "Qty: 3" & vbLf & "Comment: 一行目" & vbLf & "二行目"), Mail("注文2", "Name: 佐藤" & vbLf & "Qty: 5"))
            ' The first rule takes every subject, and the second takes only subject '注文2'. One run
            ' of both rules therefore stores the second mail twice, as IDs 2 and 3.
            Rule()
            Rule("SettingName", "受信2", "SubjectMode", 1, "MailSubject", "注文2")
            Ui.Run(Sub() Ui.Click(main, "ToolStripButton1"))
            ' The line after 'Comment:' is joined to Comment with LF. The second mail has no
            ' Comment, so its last field is empty.
            Assert.Equal("1,注文1,2024/03/05 10:00:00,山田,3,一行目" & vbLf & "二行目|2,注文2,2024/03/05 10:00:00,佐藤,5,|3,注文2,2024/03/05 10:00:00,佐藤,5,", Rows(Target, "SELECT * FROM T"))
            Assert.Equal("1,0,注文1|2,0,注文2|2,0,注文2", Rows(LogFile, "SELECT MailNo,ErrorCode,HeaderSubject FROM receiveLog"))
            ' Each rule logs a start line and a result line; only the second rule, which filters
            ' on a subject, logs that subject.
            Assert.Equal("受信処理を開始しました。,0,|2通正常処理。,2,|受信処理を開始しました。,0,注文2|1通正常処理。,1,注文2", Rows(LogFile, "SELECT Result,rtnOK,subject FROM eventLog"))
            Ui.Run(Sub() Assert.Equal(3, main.ReceiveMailList.Items.Count))
        End Sub

        <Theory>
        <InlineData(1, "Name: 山田")>
        <InlineData(2, "Name; 山田")>
        <InlineData(3, "Name= 山田")>
        <InlineData(4, "Name- 山田")>
        <InlineData(5, "[Name]山田")>
        <InlineData(11, "Name：山田")>
        <InlineData(12, "Name；山田")>
        <InlineData(13, "Name＝山田")>
        <InlineData(14, "Name－山田")>
        <InlineData(15, "［Name］山田")>
        <InlineData(21, "【Name】 山田")>
        <InlineData(1, "  Name: 山田")>
        <InlineData(5, "  [Name]山田")>
        Public Sub EachSeparatorSplitsLabelAndValue(ByVal separator As Integer, ByVal line As String)
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50), Qty LONG)")
            ' The 'Qty 9' line has no separator of any kind, so Qty stays NULL and shows as the
            ' empty last field.
            Put(Nothing, Mail("s", "Qty 9" & vbLf & line))
            ' Each separator code is paired with the line that uses that separator; the last two
            ' cases show that leading spaces are passed over.
            Rule("Separator", separator)
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal("1,山田,", Rows(Target, "SELECT * FROM T"))
        End Sub

        <Theory>
        <InlineData("utf-8", "8bit", "B")>
        <InlineData("utf-8", "base64", "Q")>
        <InlineData("utf-8", "quoted-printable", "B")>
        <InlineData("iso-2022-jp", "7bit", "B")>
        <InlineData("iso-2022-jp", "base64", "Q")>
        <InlineData("shift_jis", "8bit", "B")>
        <InlineData("shift_jis", "base64", "B")>
        <InlineData("shift_jis", "quoted-printable", "Q")>
        Public Sub EachCharsetAndTransferEncodingIsDecoded(ByVal charset As String, ByVal cte As String, ByVal word As String)
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Subject VARCHAR(255), [From] VARCHAR(255), Name VARCHAR(50))")
            Dim enc = Encoding.GetEncoding(charset)
            ' Bytes from 33 to 126 are kept as characters, except '=', '?' and '_'; every other
            ' byte becomes =XX. For example, 'A b' becomes 'A=20b'.
            Dim qp = Function(b As Byte()) String.Concat(b.Select(Function(x) If(x > 32 AndAlso x < 127 AndAlso x <> 61 AndAlso x <> 63 AndAlso x <> 95, ChrW(x).ToString(), "=" & x.ToString("X2"))))
            Dim ew = Function(t As String) "=?" & charset & "?" & word & "?" & If(word = "B", Convert.ToBase64String(enc.GetBytes(t)), qp(enc.GetBytes(t))) & "?="
            Dim body = "Name: 山田太郎"
            If cte = "base64" Then body = Convert.ToBase64String(enc.GetBytes(body))
            ' In the body, =20 is turned back into a plain space, so only the other bytes stay
            ' encoded.
            If cte = "quoted-printable" Then body = qp(enc.GetBytes(body)).Replace("=20", " ")
            ' The 7bit mail names no charset: the rule's CharsetText gives it.
            Put(enc, Mail(ew("注文です"), body, "Content-Type: text/plain" & If(cte = "7bit", "", "; charset=" & charset) & vbLf & "Content-Transfer-Encoding: " & cte).Replace("Taro <", ew("山田") & " <"))
            Rule("ContentTypeCheck", 1, "CharsetText", charset)
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            ' The decoded name is stored directly before the bracketed address, with no space
            ' between them.
            Assert.Equal("1,注文です,山田<taro@example.com>,山田太郎", Rows(Target, "SELECT * FROM T"))
        End Sub

        <Fact>
        Public Sub DefinitionFileMapsLabelsToColumns()
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Subject VARCHAR(255), 氏名 VARCHAR(50), Qty LONG)")
            Dim def = Path.Combine(Work, "def.csv")
            ' Each definition line pairs a label in the mail with a target column. 'Subject:' maps
            ' the header to a column, and the full-width colon labels map body lines.
            File.WriteAllText(def, """Subject:"",""Subject""" & vbCrLf & """お名前："",""氏名""" & vbCrLf & """数量："",""Qty""" & vbCrLf)
            Put(Nothing, Mail("注文", "お名前：山田" & vbLf & "数量：4"))
            Rule("TableMode", 2, "ExcelFileName", def)
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal("1,注文,山田,4", Rows(Target, "SELECT * FROM T"))
        End Sub

        ' Folded: each header is empty after its colon and its encoded value is on the next line (a decoded
        ' name is joined to its address).
        <Theory>
        <InlineData(False, "Taro <taro@example.com>")>
        <InlineData(True, "Taro<taro@example.com>")>
        Public Sub HeaderColumnsAndTheWholeBodyGoToTheirFields(ByVal folded As Boolean, ByVal from As String)
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Subject VARCHAR(255), [From] VARCHAR(255), [To] VARCHAR(255), Body MEMO TEXT)")
            ' The leading LF and space fold each encoded value onto a continuation line.
            Dim word = Function(x As String) vbLf & " =?UTF-8?B?" & Convert.ToBase64String(Encoding.UTF8.GetBytes(x)) & "?="
            Dim m = Mail("問い合わせ", "一行目" & vbLf & "二行目")
            ' ' 問い合わせ' includes the space after 'Subject:', so the folded header is empty after
            ' its colon. The To header is folded in the same way.
            If folded Then m = m.Replace(" 問い合わせ", word("問い合わせ")).Replace(" Taro <", word("Taro") & " <").Replace("To: orders@example.com", "To:" & word("orders@example.com"))
            Put(Nothing, m)
            Rule("TableMode", 3, "MessageFld", "Body")
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            ' The body was written with CRLF, so its two lines are joined by CRLF. TrimEnd drops
            ' the final line end.
            Assert.Equal("1,問い合わせ," & from & ",orders@example.com,一行目" & vbCrLf & "二行目", Rows(Target, "SELECT * FROM T").TrimEnd())
        End Sub

        <Theory>
        <InlineData(0, "A001,1|A002,0|A003,1|taro@example.com,0")>
        <InlineData(2, "A001,0|A002,0|A003,0|taro@example.com,1")>
        Public Sub CollationMarksTheRowsTheMailNames(ByVal collateType As Integer, ByVal marked As String)
            ' TableMode 4 updates existing rows and inserts none. With CollateType 0, the rows
            ' whose Code appears in a mail body are marked: A001 and A003. With CollateType 2, the
            ' row holding the sender's address is marked.
            Dim main = Setup("CREATE TABLE T (Code VARCHAR(50), Mark LONG); INSERT INTO T VALUES ('A001',0),('A002',0),('A003',0),('taro@example.com',0)")
            Put(Nothing, Mail("照合1", "A001"), Mail("照合2", "A003"))
            Rule("TableMode", 4, "CollateType", collateType, "CollateFld", "Code", "MarkFld", "Mark")
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal(marked, Rows(Target, "SELECT * FROM T"))
        End Sub

        <Theory>
        <InlineData("+0000", "19:00:00")>
        <InlineData("+0530", "13:30:00")>
        Public Sub HeaderPickOutKeepsAddressesAndJapanTime(ByVal zone As String, ByVal time As String)
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, [From] VARCHAR(255), [Date] DATETIME, Name VARCHAR(50))")
            ' The Date is stored in Japan time: 10:00 at +0000 becomes 19:00, and 10:00 at +0530
            ' is 04:30 UTC, which becomes 13:30. The From column keeps only the address.
            Put(Nothing, Mail("s", "Name: 山田").Replace("+0900", zone))
            Rule("HeaderPickOut", 1)
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal("1,taro@example.com,2024/03/05 " & time & ",山田", Rows(Target, "SELECT * FROM T"))
        End Sub

        ' Lines are joined by "/". In the second mail a block without a field leaves it empty, and a
        ' block's last field ends at the next block.
        <Theory>
        <InlineData("品名：りんご/数量：2/備考：赤い/産地：青森", "りんご,2,1,1|みかん,5,1,2", "赤い,青森,1|甘い,愛媛,2")>
        <InlineData("品名：りんご/備考：赤い/備考：丸い/産地：青森", "りんご,,1,1|みかん,5,1,2", "赤い,,1|丸い,青森,1|甘い,愛媛,2")>
        Public Sub SubTableRowsAreLinkedToTheirParents(ByVal first As String, ByVal s1 As String, ByVal s2 As String)
            ' S1's ID comes last in its table, so each expected S1 row reads Item, Qty, OrderID,
            ' ID. S2 rows link to S1 through S1ID.
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50));" &
                "CREATE TABLE S1 (Item VARCHAR(50), Qty LONG, OrderID LONG, ID INTEGER PRIMARY KEY AUTOINCREMENT);" &
                "CREATE TABLE S2 (Note VARCHAR(50), Origin VARCHAR(50), S1ID LONG)")
            File.WriteAllText(Path.Combine(Work, "s1.csv"), """品名："",""Item""" & vbCrLf & """数量："",""Qty""" & vbCrLf)
            File.WriteAllText(Path.Combine(Work, "s2.csv"), """備考："",""Note""" & vbCrLf & """産地："",""Origin""" & vbCrLf)
            Put(Nothing, Mail("注文", ("Name: 山田/" & first & "/品名：みかん/数量：5/備考：甘い/産地：愛媛").Replace("/", vbLf)))
            ' Sub-table 1 links its OrderID to the main row's ID, and sub-table 2 links its S1ID
            ' to the S1 row's ID.
            Rule("subTableFlag", 1, "subExcelFileName", Path.Combine(Work, "s1.csv"), "subTableName", "S1", "subLinkName", "ID", "mainLinkName", "OrderID",
                 "subTableFlag2", 1, "subExcelFileName2", Path.Combine(Work, "s2.csv"), "subTableName2", "S2", "subTable2LinkName", "ID", "subTable1LinkName", "S1ID")
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal("1,山田", Rows(Target, "SELECT * FROM T"))
            Assert.Equal(s1, Rows(Target, "SELECT * FROM S1"))
            Assert.Equal(s2, Rows(Target, "SELECT * FROM S2"))
        End Sub

        <Fact>
        Public Sub ASubTableRowThatCannotBeWrittenFailsTheMail()
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50));" &
                "CREATE TABLE S1 (Item VARCHAR(50), Code VARCHAR(10) NOT NULL, OrderID LONG)")
            File.WriteAllText(Path.Combine(Work, "s1.csv"), """品名："",""Item""" & vbCrLf)
            Put(Nothing, Mail("注文", "Name: 山田" & vbLf & "品名：りんご"))
            Rule("subTableFlag", 1, "subExcelFileName", Path.Combine(Work, "s1.csv"), "subTableName", "S1", "subLinkName", "ID", "mainLinkName", "OrderID")
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            ' The failed sub-table insert is logged with error code -106, and the mail is counted
            ' as an error.
            Assert.Equal("-106", Rows(LogFile, "SELECT ErrorCode FROM errorLog"))
            Assert.Equal("1通エラー。", Rows(LogFile, "SELECT Result FROM eventLog WHERE rtnNG>0"))
        End Sub

        ' A definition file with an odd number of values stops the rule; once mended, the next run reads it.
        <Theory>
        <InlineData("main.csv")>
        <InlineData("s1.csv")>
        <InlineData("s2.csv")>
        Public Sub ADefinitionFileWithAValueMissingIsReadOnceMended(ByVal odd As String)
            Dim main = Setup("CREATE TABLE Orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50));" &
                "CREATE TABLE Items (ID INTEGER PRIMARY KEY AUTOINCREMENT, OrderID LONG, Item VARCHAR(50));" &
                "CREATE TABLE Notes (ID INTEGER PRIMARY KEY AUTOINCREMENT, ItemID LONG, Note VARCHAR(50))")
            Dim dir = Path.Combine(Work, "eml")
            Directory.CreateDirectory(dir)
            Dim defs As New Dictionary(Of String, String) From {{"main.csv", """氏名："",""Name"""}, {"s1.csv", """品名："",""Item"""}, {"s2.csv", """メモ："",""Note"""}}
            For Each d In defs
                ' The file named by odd gets an extra line holding a label with no column, which
                ' gives it an odd number of values.
                File.WriteAllText(Path.Combine(Work, d.Key), d.Value & If(d.Key = odd, vbCrLf & """数量：""", "") & vbCrLf)
            Next
            ' Separator 11 in the rule is the full-width colon these labels use.
            File.WriteAllText(Path.Combine(dir, "1.eml"), Mail("注文", "氏名：木村" & vbLf & "品名：ペン" & vbLf & "メモ：青").Replace(vbLf, vbCrLf))
            Rule("ReceiveMethod", 1, "ConvertFolder", dir, "TableName", "Orders", "TableMode", 2, "Separator", 11, "ExcelFileName", Path.Combine(Work, "main.csv"),
                 "subTableFlag", 1, "subExcelFileName", Path.Combine(Work, "s1.csv"), "subTableName", "Items", "subLinkName", "ID", "mainLinkName", "OrderID",
                 "subTableFlag2", 1, "subExcelFileName2", Path.Combine(Work, "s2.csv"), "subTableName2", "Notes", "subTable2LinkName", "ID", "subTable1LinkName", "ItemID")
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            ' The first event line is the run's start, so ID 2 is the rule's result: the message
            ' asking to check the definition file.
            Assert.Equal("定義ファイルを確認してください。", Rows(LogFile, "SELECT Result FROM eventLog WHERE ID=2"))
            File.WriteAllText(Path.Combine(Work, odd), defs(odd) & vbCrLf)
            ' The mail file is still in the folder, because nothing deletes it, so the second run
            ' reads the same mail with the mended file.
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Assert.Equal("1,1,青", Rows(Target, "SELECT * FROM Notes"))
        End Sub

        <Fact>
        Public Sub SubTable2RowOfTheLastItemOfAnEmlIsStored()
            Dim main = Setup("CREATE TABLE Orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50));" &
                "CREATE TABLE Items (ID INTEGER PRIMARY KEY AUTOINCREMENT, OrderID LONG, Item VARCHAR(50), Price LONG);" &
                "CREATE TABLE Notes (ID INTEGER PRIMARY KEY AUTOINCREMENT, ItemID LONG, Note VARCHAR(50))")
            Dim dir = Path.Combine(Work, "eml")
            Directory.CreateDirectory(dir)
            File.WriteAllText(Path.Combine(Work, "main.csv"), """氏名："",""Name""" & vbCrLf)
            File.WriteAllText(Path.Combine(Work, "s1.csv"), """品名："",""Item""" & vbCrLf & """単価："",""Price""" & vbCrLf)
            File.WriteAllText(Path.Combine(Work, "s2.csv"), """メモ："",""Note""" & vbCrLf)
            File.WriteAllText(Path.Combine(dir, "1.eml"), Mail("注文", "氏名：木村" & vbLf & "品名：ペン" & vbLf & "単価：100" & vbLf & "メモ：青" & vbLf &
                                                               "品名：インク" & vbLf & "単価：200" & vbLf & "メモ：黒").Replace(vbLf, vbCrLf))
            Rule("ReceiveMethod", 1, "ConvertFolder", dir, "TableName", "Orders", "TableMode", 2, "Separator", 11, "ExcelFileName", Path.Combine(Work, "main.csv"),
                 "subTableFlag", 1, "subExcelFileName", Path.Combine(Work, "s1.csv"), "subTableName", "Items", "subLinkName", "ID", "mainLinkName", "OrderID",
                 "subTableFlag2", 1, "subExcelFileName2", Path.Combine(Work, "s2.csv"), "subTableName2", "Notes", "subTable2LinkName", "ID", "subTable1LinkName", "ItemID")
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Assert.Equal("1,1,青|2,2,黒", Rows(Target, "SELECT * FROM Notes"))
            Assert.Equal("", Rows(LogFile, "SELECT ErrorCode FROM errorLog"))
            Assert.Equal("1通正常処理。,1,0", Rows(LogFile, "SELECT Result,rtnOK,rtnNG FROM eventLog WHERE rtnOK+rtnNG>0"))
        End Sub

        <Fact>
        Public Sub SubTable1ValueAtTheEndOfAnEmlIsStored()
            Dim main = Setup("CREATE TABLE Orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50));" &
                "CREATE TABLE Items (ID INTEGER PRIMARY KEY AUTOINCREMENT, OrderID LONG, Item VARCHAR(50), Price LONG)")
            Dim dir = Path.Combine(Work, "eml")
            Directory.CreateDirectory(dir)
            File.WriteAllText(Path.Combine(Work, "main.csv"), """氏名："",""Name""" & vbCrLf)
            File.WriteAllText(Path.Combine(Work, "s1.csv"), """品名："",""Item""" & vbCrLf & """単価："",""Price""" & vbCrLf)
            ' TrimEnd removes the final line end, so the file ends right after the last price, and
            ' that value must still be stored.
            File.WriteAllText(Path.Combine(dir, "1.eml"), Mail("注文", "氏名：木村" & vbLf & "品名：ペン" & vbLf & "単価：100" & vbLf & "品名：インク" & vbLf & "単価：200").TrimEnd().Replace(vbLf, vbCrLf))
            Rule("ReceiveMethod", 1, "ConvertFolder", dir, "TableName", "Orders", "TableMode", 2, "Separator", 11, "ExcelFileName", Path.Combine(Work, "main.csv"),
                 "subTableFlag", 1, "subExcelFileName", Path.Combine(Work, "s1.csv"), "subTableName", "Items", "subLinkName", "ID", "mainLinkName", "OrderID")
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Assert.Equal("1,1,ペン,100|2,1,インク,200", Rows(Target, "SELECT * FROM Items"))
        End Sub

        <Fact>
        Public Sub AttachmentsAreSavedAndTheirPathsStored()
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50), File1 VARCHAR(255), File2 VARCHAR(255))")
            Dim part = Function(type As String, name As String, b64 As String) "--b1" & vbLf & "Content-Type: " & type & "; name=""" & name & """" & vbLf &
                "Content-Disposition: attachment; filename=""" & name & """" & vbLf & "Content-Transfer-Encoding: base64" & vbLf & vbLf & b64 & vbLf
            Put(Nothing, Mail("添付", "--b1" & vbLf & "Content-Type: text/plain; charset=utf-8" & vbLf & "Content-Transfer-Encoding: 8bit" & vbLf & vbLf & "Name: 山田" & vbLf &
                part("application/octet-stream", "a.bin", "AAECAw==") & part("text/plain; charset=shift_jis", "memo.txt", Convert.ToBase64String(Encoding.GetEncoding(932).GetBytes("添付です"))) & "--b1--",
                "Content-Type: multipart/mixed; boundary=""b1"""))
            Rule("AttachFolder", Path.Combine(Work, "att"), "AttachField1", "File1", "AttachField2", "File2")
            Directory.CreateDirectory(Path.Combine(Work, "att"))
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            ' The File1 and File2 columns hold the paths of the saved files, in the order the
            ' attachments appear.
            Dim row = Rows(Target, "SELECT * FROM T").Split(","c)
            Assert.Equal("山田", row(1))
            Assert.Equal(New Byte() {0, 1, 2, 3}, File.ReadAllBytes(row(2)))
            Assert.EndsWith("a.bin", row(2))
            ' The text attachment is saved as its decoded bytes and is read back in code page 932.
            Assert.Equal("添付です", File.ReadAllText(row(3), Encoding.GetEncoding(932)))
        End Sub

        <Theory>
        <InlineData(1, 0, "method=APOP")>
        <InlineData(0, 1, "TLS")>
        Public Sub ApopAndSslLoginAsTheRuleSays(ByVal apop As Integer, ByVal ssl As Integer, ByVal logged As String)
            Dim main = Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田"))
            ' The SSL case uses port 995 and the host name 'localhost'; the plain case uses the
            ' test port and 127.0.0.1.
            Rule("Apop", apop, "POPSSL", ssl, "POP3Port", If(ssl = 1, "995", Port), "Pop3Server", If(ssl = 1, "localhost", "127.0.0.1"))
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal("注文1,山田", Rows(Target, "SELECT Subject, Name FROM T"))
            ' The server's own log, two folders above the mailbox, shows how the last login of the
            ' mail user was made.
            Assert.Contains(logged, File.ReadAllLines(Path.Combine(Box, "..", "..", "dovecot.log")).Last(Function(l) l.Contains("Login: user=<alice>")))
        End Sub

        <Fact>
        Public Sub NewMailOnlyReadsWhatTheLastRunDidNotRead()
            Dim main = Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田"), Mail("注文2", "Name: 佐藤"))
            Rule("NewMsgOnly", 1)
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Put(Nothing, Mail("注文3", "Name: 鈴木"))
            ' The second run finds only the third mail unread, and the third run finds none.
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal("注文1|注文2|注文3", Rows(Target, "SELECT Subject FROM T ORDER BY Subject"))
            ' The filter keeps the result lines of runs that stored mail, plus the line of the run
            ' that found nothing unread.
            Assert.Equal("2通正常処理。|1通正常処理。|メールボックスに未読メールがありません。", Rows(LogFile, "SELECT Result FROM eventLog WHERE rtnOK>0 OR Result LIKE 'メール%'"))
        End Sub

        <Fact>
        Public Sub StoredMailIsDeletedOnTheServer()
            Dim main = Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田"), Mail("注文2", "Name: 佐藤"))
            Rule("MailDelete", 1)
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            ' Both stored mails are deleted from the maildir, which Kept counts.
            Assert.Equal(0, Kept())
            Assert.Equal("2通正常処理。2通削除。,2,0", Rows(LogFile, "SELECT Result,delOK,delNG FROM eventLog WHERE rtnOK>0"))
        End Sub

        <Theory>
        <InlineData(0, "注文1|ご注文2")>
        <InlineData(1, "注文1")>
        <InlineData(2, "注文1|ご注文2|問合せ")>
        Public Sub SubjectFilterChoosesTheMails(ByVal mode As Integer, ByVal stored As String)
            Dim main = Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田"), Mail("ご注文2", "Name: 佐藤"), Mail("問合せ", "Name: 鈴木"))
            ' Mode 0 with '注文' takes subjects that contain it, mode 1 with '注文1' takes only the
            ' exact subject, and mode 2 ignores the text.
            Rule("SubjectMode", mode, "MailSubject", If(mode = 0, "注文", "注文1"))
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal(stored, Rows(Target, "SELECT Subject FROM T"))
        End Sub

        <Fact>
        Public Sub AFailedMailIsLoggedAndReportedBySmtp()
            Dim main = Setup(Orders)
            ' '三' cannot be read as a number. The first mail fails with -103, but both mails are
            ' still stored, the failed one with Qty empty.
            Put(Nothing, Mail("注文1", "Name: 山田" & vbLf & "Qty: 三"), Mail("注文2", "Name: 佐藤"))
            Using smtp = netDumbster.smtp.SimpleSmtpServer.Start()
                ' The SMTP password passed here is the value CryptPasswd holds when the argument
                ' list is built.
                Rule("SendErrorMail", 1, "FromAddress", "callavel@example.com", "ToAddress", "admin@example.com", "SMTPServer", "127.0.0.1",
                     "SMTPPort", smtp.Configuration.Port, "SMTPAuth", 1, "SMTPAccount", "callavel", "SMTPPasswd", CryptPasswd)
                Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
                Assert.Equal("注文1,山田,|注文2,佐藤,", Rows(Target, "SELECT Subject, Name, Qty FROM T"))
                Assert.Equal("-103,注文1", Rows(LogFile, "SELECT ErrorCode, subject FROM errorLog"))
                Assert.Equal("1,-103|2,0", Rows(LogFile, "SELECT MailNo, ErrorCode FROM receiveLog"))
                Assert.Equal("1通正常処理。1通エラー。", Rows(LogFile, "SELECT Result FROM eventLog WHERE rtnNG>0"))
                Dim sent = smtp.ReceivedEmail.Single()
                Assert.Equal("admin@example.com", sent.ToAddresses.Single().Address)
                Assert.Equal("[ERROR] PeltaVoの受信処理でエラーが発生しました。", sent.Subject)
                ' The report's body follows the first blank line and is base64 of UTF-8 text. It
                ' must end with the error code, date, sender, subject and recipient.
                Assert.EndsWith("-103, 2024/03/05 10:00:00, Taro <taro@example.com>, 注文1, orders@example.com", Encoding.UTF8.GetString(Convert.FromBase64String(sent.Data.Substring(sent.Data.IndexOf(vbCrLf & vbCrLf)).Replace(vbCrLf, ""))))
            End Using
        End Sub

        <Fact>
        Public Sub AmountsKeepTheirSignAndAnUnreadableAmountFailsTheMail()
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Subject VARCHAR(255), Price CURRENCY)")
            Put(Nothing, Mail("注文1", "Price: -1,500"), Mail("注文2", "Price: 未定"))
            Rule()
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal("注文1,-1500|注文2,", Rows(Target, "SELECT Subject, Price FROM T"))
            Assert.Equal("-103,注文2", Rows(LogFile, "SELECT ErrorCode, subject FROM errorLog"))
        End Sub

        ''' <summary>A POP3 server on a free port of this machine holding one mail, which closes the connection in the middle of sending it.</summary>
        Private Shared Function ServerClosingInARetr() As Integer
            ' Port 0 lets the system pick a free port; it is read back from LocalEndpoint once
            ' Start has bound it.
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            listener.Start()
            Task.Run(Sub()
                         ' Serves one client only: the server answers with CRLF line ends and
                         ' flushes each line as it is written.
                         Using client = listener.AcceptTcpClient(), s = client.GetStream(), r As New StreamReader(s, Encoding.ASCII), w As New StreamWriter(s, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                             w.WriteLine("+OK ready")
                             Do
                                 Dim command = r.ReadLine()
                                 If command Is Nothing Then Exit Do
                                 Select Case command.Split(" "c)(0)
                                     ' STAT and LIST both report one mail of 100 octets.
                                     Case "STAT", "LIST" : w.WriteLine("+OK 1 100")
                                     ' The mail built with an empty body ends with three LFs; they
                                     ' are cut to two, so the header is followed by one blank line
                                     ' and then the '.' terminator.
                                     Case "TOP" : w.Write("+OK" & vbCrLf & Mail("注文1", "").Replace(vbLf & vbLf & vbLf, vbLf & vbLf).Replace(vbLf, vbCrLf) & "." & vbCrLf)
                                     ' RETR sends its status and a single header line, then leaves
                                     ' the loop, and the connection closes with the mail
                                     ' unfinished.
                                     Case "RETR" : w.Write("+OK" & vbCrLf & "From: taro@example.com" & vbCrLf) : Exit Do
                                     Case Else : w.WriteLine("+OK")
                                 End Select
                             Loop
                         End Using
                         ' The listener stops after its one client, so the port is not served
                         ' again.
                         listener.Stop()
                     End Sub)
            Return CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        End Function

        <Fact>
        Public Sub AServerThatClosesInTheMiddleOfAMailEndsTheReceive()
            Dim main = Setup(Orders)
            Rule("POP3Port", ServerClosingInARetr())
            ' Wait bounds the receive at 60 seconds, so a receive that never returns fails the
            ' test instead of hanging it.
            Assert.True(Task.Run(Sub() Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))).Wait(60000))
            Assert.Equal("メールの取得に失敗しました。", Rows(LogFile, "SELECT Result FROM eventLog WHERE ID=2"))
            Assert.Equal("", Rows(Target, "SELECT * FROM T"))
        End Sub

        <Fact>
        Public Sub AMissingTargetFileStopsTheRuleWithAMessageAndTheTimerWaits()
            Dim main = Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田"))
            Rule("FileName", Path.Combine(Work, "none.accdb"))
            ' Mode 1, interval 5, and the time value are written with setConnectValue, then
            ' getConnectValue loads them before the tick.
            ClassRegistry.setConnectValue(1, 5, Now.ToString())
            ClassRegistry.getConnectValue()
            ' The next run time is set one second in the past, so the tick below starts a receive
            ' at once.
            nextExecTime = Now.AddSeconds(-1)
            Ui.Answer(DialogResult.OK)
            Ui.Run(Sub() Tick(main))
            Assert.Contains("none.accdb", Ui.Boxes(0))
            Assert.Equal("データベースファイルが存在しない可能性があります。", Rows(LogFile, "SELECT Result FROM eventLog WHERE ID=2"))
            ' The mail is left on the server, and the next run is more than four minutes ahead, so
            ' the timer waits its interval rather than retrying at once.
            Assert.Equal(1, Kept())
            Assert.True(nextExecTime > Now.AddMinutes(4))
            ' The timer is turned off so it does not fire after the test.
            Ui.Run(Sub() main.Timer1.Enabled = False)
        End Sub

        ' The columns of the rule before are not used for a table that cannot be read: the insert fails with a message.
        <Fact>
        Public Sub ARuleWhoseTableCannotBeReadFailsWithAMessage()
            Dim main = Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田"))
            Rule()
            ' The second rule names table X, which the target file does not have.
            Rule("SettingName", "受信2", "TableName", "X")
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Contains("データの追加処理でエラーが発生しました。", Ui.Boxes)
            ' Each rule logs a start line and a result line, so ID 4 is the second rule's result.
            Assert.Equal("1通エラー。", Rows(LogFile, "SELECT Result FROM eventLog WHERE ID=4"))
        End Sub

        ' A later start by a new user keeps the timer mode in memory, so none is left behind.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' autoConnectMode is cleared after each test, and Setup clears it again before the
            ' next start.
            autoConnectMode = 0
        End Sub

        ' The main form's timer handler, as the timer calls it.
        Private Shared Sub Tick(ByVal main As F_Calvibex)
            ' Timer1_Tick is not public, so it is found by reflection and called with the timer as
            ' sender, as the timer itself would call it.
            main.GetType().GetMethod("Timer1_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, {main.Timer1, EventArgs.Empty})
        End Sub

        <Theory>
        <InlineData(0)>
        <InlineData(1)>
        Public Sub CancelStopsTheRunningReceiveAndTheRulesAfterIt(ByVal ssl As Integer)
            Dim main = Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田"), Mail("注文2", "Name: 佐藤"), Mail("注文3", "Name: 鈴木"))
            ' Both rules share these server settings; the SSL case uses port 995 and the name
            ' 'localhost'.
            Dim server As Object() = {"POPSSL", ssl, "POP3Port", If(ssl = 1, "995", Port), "Pop3Server", If(ssl = 1, "localhost", "127.0.0.1")}
            ' The first rule reads only unread mail; the second rule reads all mail.
            Rule(server.Concat({"NewMsgOnly", 1}).ToArray())
            Rule(server.Concat({"SettingName", "受信2"}).ToArray())
            ' When the state label ends in '2/3', the stop button's click is queued with
            ' BeginInvoke rather than made inside the TextChanged event.
            Dim cancel As EventHandler = Sub(o, e) If main.lblState.Text.EndsWith("2/3") Then main.BeginInvoke(Sub() Ui.Click(main, "ToolStripButton2"))
            Ui.Answer(DialogResult.OK)
            Ui.Run(Sub()
                       AddHandler main.lblState.TextChanged, cancel
                       Ui.Click(main, "mnuMailGet")
                       RemoveHandler main.lblState.TextChanged, cancel
                   End Sub)
            ' The stop message is the only box shown, and the second rule never runs.
            Assert.Equal("受信処理を中止しました。", Ui.Boxes.Single())
            ' The first rule stored two mails before it stopped.
            Assert.Equal("注文1|注文2", Rows(Target, "SELECT Subject FROM T"))
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            ' The next run's first rule reads only '注文3', because the two mails stored before the
            ' stop count as read. The second rule then stores all three.
            Assert.Equal("注文1|注文2|注文3|注文1|注文2|注文3", Rows(Target, "SELECT Subject FROM T"))
        End Sub

        <Theory>
        <InlineData(0)>
        <InlineData(1)>
        <InlineData(2)>
        Public Sub TheTimerReceivesAndSetsTheNextTimeByMode(ByVal mode As Integer)
            Dim main = Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田"))
            Rule()
            ' This start time is two days and one minute ago. For mode 2, adding three days gives
            ' now plus one day minus one minute: the first daily time after now.
            Dim daily = Now.AddDays(-2).AddMinutes(-1)
            ClassRegistry.setConnectValue(mode, 5, daily.ToString())
            ClassRegistry.getConnectValue()
            nextExecTime = Now.AddSeconds(-1)
            Dim started = Now
            Ui.Run(Sub() Tick(main))
            Assert.Equal("注文1", Rows(Target, "SELECT Subject FROM T"))
            Ui.Run(Sub()
                       ' After a tick, the timer stays on for modes 1 and 2 and is off for mode 0.
                       Assert.Equal(mode <> 0, main.Timer1.Enabled)
                       main.Timer1.Enabled = False
                   End Sub)
            ' Mode 1 sets the next run five minutes after the tick, with one second of slack at
            ' the lower end.
            If mode = 1 Then Assert.InRange(nextExecTime, started.AddMinutes(5).AddSeconds(-1), Now.AddMinutes(5))
            If mode = 2 Then Assert.Equal(daily.AddDays(3).ToString(), nextExecTime.ToString())
            ' The next run time is also written to the registry as text under the Connect key's
            ' 'Time' value.
            If mode = 2 Then Assert.Equal(nextExecTime.ToString(), Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Pelvolor\CallaVel\Connect").GetValue("Time"))
        End Sub

        <Fact>
        Public Sub PeriodReceivesTheMailDatedInTheRangeOfOneRule()
            Dim main = Setup(Orders)
            ' The three mails are dated 1, 5 and 10 March; only the 5 March mail falls within the
            ' period of 3 to 7 March.
            Put(Nothing, Mail("注文1", "Name: 山田").Replace("05 Mar", "01 Mar"), Mail("注文2", "Name: 佐藤"), Mail("注文3", "Name: 鈴木").Replace("05 Mar", "10 Mar"))
            Rule()
            ' The second rule is switched off (Validity 0) and reads only unread mail; the period
            ' form runs it by name.
            Rule("SettingName", "受信2", "Validity", 0, "NewMsgOnly", 1)
            ' The loop makes three period runs, the last one with AllMsgReceive checked.
            For Each all In {False, False, True}
                Ui.Answer(DialogResult.OK)
                Ui.Run(Sub()
                           Ui.Click(main, "mnuPeriod")
                           Dim period = CallaVel.My.MyProject.Forms.FPeriod
                           period.TargetRule.Text = "受信2"
                           period.DT1.Value = #3/3/2024#
                           period.DT2.Value = #3/7/2024#
                           period.AllMsgReceive.Checked = all
                           Ui.Click(period, "Start_Button")
                           period.Close()
                       End Sub)
            Next
            ' Over the three runs, only the mail dated within the range is stored, twice in all.
            Assert.Equal("注文2|注文2", Rows(Target, "SELECT Subject FROM T"))
            ' The mail dated after the range stays unread for a normal receive.
            Rows(RuleFile, "UPDATE ConnectRule SET Validity=1-Validity")
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Assert.Equal("注文2|注文2|注文3", Rows(Target, "SELECT Subject FROM T"))
        End Sub

        <Fact>
        Public Sub ClickingAColumnHeaderSortsTheMainList()
            Dim main = Setup(Orders)
            Put(Nothing, Mail("b", "Name: 1"), Mail("c", "Name: 2"), Mail("a", "Name: 3"))
            Rule()
            Ui.Run(Sub()
                       Ui.Click(main, "mnuMailGet")
                       ' OnColumnClick is protected, so it is called by reflection to raise the
                       ' list's column-click handling.
                       Dim click = GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                       ' Joins sub-item 3 of each list row, where the subjects b, c and a appear.
                       Dim order = Function() String.Join("", main.ReceiveMailList.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(3).Text))
                       click.Invoke(main.ReceiveMailList, {New ColumnClickEventArgs(3)})
                       ' The first click on column 3 sorts descending, and a second click on the
                       ' same column reverses it.
                       Assert.Equal("cba", order())
                       click.Invoke(main.ReceiveMailList, {New ColumnClickEventArgs(3)})
                       Assert.Equal("abc", order())
                   End Sub)
        End Sub

        <Theory>
        <InlineData("--auto")>
        <InlineData("--auto x")>
        Public Sub AutoStartReceivesOnceWithoutAWindowAndEnds(ByVal args As String)
            Setup(Orders)
            Put(Nothing, Mail("注文1", "Name: 山田"), Mail("注文2", "Name: 佐藤"))
            Rule()
            ' The test's own app is closed before the program is started in a separate process.
            App.Close()
            ' The program runs under mono in the test output folder. It must finish within two
            ' minutes without a window, with or without an extra argument.
            Using p = Process.Start(New ProcessStartInfo("mono", "CallaVel.exe " & args) With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
                Assert.True(p.WaitForExit(120000))
            End Using
            Assert.Equal("注文1|注文2", Rows(Target, "SELECT Subject FROM T"))
            ' The event log holds only this run's two lines, because Setup made a new user.
            Assert.Equal("受信処理を開始しました。|2通正常処理。", Rows(LogFile, "SELECT Result FROM eventLog"))
        End Sub

        <Fact>
        Public Sub EmlFilesOfTheFolderAreReadOnceAndDeletedWhenStored()
            Dim main = Setup(Orders)
            Dim dir = Path.Combine(Work, "eml")
            Directory.CreateDirectory(dir)
            File.WriteAllText(Path.Combine(dir, "1.eml"), Mail("注文1", "Name: 山田").Replace(vbLf, vbCrLf))
            File.WriteAllBytes(Path.Combine(dir, "2.eml"), Encoding.GetEncoding(932).GetBytes(Mail("注文2", "Name: 佐藤", "Content-Type: text/plain; charset=shift_jis").Replace(vbLf, vbCrLf)))
            ' The new rule's ID is kept so that its MailDelete can be switched on later.
            Dim id = Rule("ReceiveMethod", 1, "ConvertFolder", dir, "NewMsgOnly", 1)
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            ' The second run finds no unread file, so each file is stored once; '2.eml' is written
            ' in code page 932 and says so in its header.
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Assert.Equal("注文1,山田|注文2,佐藤", Rows(Target, "SELECT Subject, Name FROM T ORDER BY Subject"))
            File.WriteAllText(Path.Combine(dir, "3.eml"), Mail("注文3", "Name: 鈴木").Replace(vbLf, vbCrLf))
            Rows(RuleFile, "UPDATE ConnectRule SET MailDelete=1 WHERE ID=?", id)
            ' With MailDelete on, '3.eml' is stored and then deleted; '1.eml' and '2.eml' are
            ' already read, so they are neither stored again nor deleted.
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Assert.Equal("注文1|注文2|注文3", Rows(Target, "SELECT Subject FROM T ORDER BY Subject"))
            Assert.Equal({"1.eml", "2.eml"}, Directory.GetFiles(dir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        End Sub

        <Fact>
        Public Sub AKeyOnTheFirstLineOfAnEmlKeepsItsLastCharacter()
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Return_Path VARCHAR(255), Name VARCHAR(50))")
            Dim dir = Path.Combine(Work, "eml")
            Directory.CreateDirectory(dir)
            ' The key 'Return-Path' is on the file's first line, and the value stored in
            ' Return_Path must keep its closing '>'.
            File.WriteAllText(Path.Combine(dir, "1.eml"), ("Return-Path: <taro@example.com>" & vbLf & Mail("s", "Name: 山田")).Replace(vbLf, vbCrLf))
            Rule("ReceiveMethod", 1, "ConvertFolder", dir)
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Assert.Equal("1,<taro@example.com>,山田", Rows(Target, "SELECT * FROM T"))
        End Sub

        ' A file with no blank line is all header and the others are still read; a file that cannot be read fails the rule.
        <Fact>
        Public Sub AnEmlWithoutABodyIsPassedOverAndAnUnreadableOneReported()
            Dim main = Setup(Orders)
            Dim dir = Path.Combine(Work, "eml")
            Directory.CreateDirectory(dir)
            File.WriteAllText(Path.Combine(dir, "1.eml"), "From: taro@example.com" & vbCrLf & "Subject: 注文1" & vbCrLf)
            File.WriteAllText(Path.Combine(dir, "2.eml"), Mail("注文2", "Name: 山田").Replace(vbLf, vbCrLf))
            Rule("ReceiveMethod", 1, "ConvertFolder", dir)
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Assert.Equal("注文2,山田", Rows(Target, "SELECT Subject, Name FROM T"))
            ' The file without a blank line is passed over and the rule's result counts one stored
            ' mail.
            Assert.Equal("1通正常処理。", Rows(LogFile, "SELECT Result FROM eventLog WHERE ID=2"))
            ' A symbolic link to a file that does not exist makes '3.eml' appear in the folder
            ' listing but fail to open.
            Process.Start("ln", "-s " & Path.Combine(Work, "gone.eml") & " " & Path.Combine(dir, "3.eml")).WaitForExit()
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            ' ID 4 is the second run's result line.
            Assert.Equal("何らかの理由でメールの取得に失敗しました。", Rows(LogFile, "SELECT Result FROM eventLog WHERE ID=4"))
        End Sub

        ' The plain text part follows an HTML part: in a nested alternative, a related part (also holding
        ' an alternative) and a forwarded message (whose header ends with the boundary).
        <Theory>
        <InlineData("multipart/mixed", "multipart/alternative")>
        <InlineData("multipart/mixed", "multipart/related")>
        <InlineData("multipart/mixed", "multipart/related", "multipart/alternative")>
        <InlineData("message/rfc822", "multipart/alternative")>
        Public Sub ThePlainTextAfterAnHtmlPartIsRead(ByVal ParamArray types As String())
            Dim main = Setup(Orders)
            Dim html = "Content-Type: text/html; charset=utf-8" & vbLf & vbLf & "<html><body><p>ご注文ありがとうございます。お届けは来週の予定です。</p></body></html>" & vbLf
            Dim text = "Content-Type: text/plain; charset=utf-8" & vbLf & "Content-Transfer-Encoding: 8bit" & vbLf & vbLf & "Name: 山田" & vbLf
            ' The innermost part holds the HTML first and the plain text second, under boundary
            ' b(n-1), where n is the number of types.
            Dim part = "--b" & (types.Length - 1) & vbLf & html & "--b" & (types.Length - 1) & vbLf & text & "--b" & (types.Length - 1) & "--" & vbLf
            For i = types.Length - 2 To 0 Step -1
                Dim head = "Content-Type: " & types(i + 1) & "; boundary=""b" & (i + 1) & """" & vbLf
                ' Each pass wraps the part in the next outer type. For the first theory case, the
                ' alternative part under boundary b1 is wrapped between '--b0' and '--b0--'. A
                ' forwarded message gets a Subject and Content-Type header instead of boundary
                ' lines.
                part = If(types(0) = "message/rfc822", "Subject: 転送" & vbLf & head & vbLf & part, "--b" & i & vbLf & head & vbLf & part & "--b" & i & "--" & vbLf)
            Next
            ' The top-level multipart types declare boundary b0; message/rfc822 declares none.
            Put(Nothing, Mail("注文", part, "Content-Type: " & types(0) & If(types(0) = "message/rfc822", "", "; boundary=""b0""")))
            Rule()
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal("山田", Rows(Target, "SELECT Name FROM T"))
        End Sub

        ' A text part after the plain text follows it in the body, which holds no header.
        <Fact>
        Public Sub ATextPartAfterThePlainTextFollowsItInTheBody()
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Body MEMO TEXT)")
            Dim part = Function(type As String, text As String) "--b1" & vbLf & "Content-Type: " & type & "; charset=utf-8" & vbLf & "Content-Transfer-Encoding: 8bit" & vbLf & vbLf & text & vbLf
            ' The second part is text but not text/plain, and its text must follow the plain text
            ' in Body.
            Put(Nothing, Mail("s", part("text/plain", "一行目") & part("text/x-note", "二行目") & "--b1--", "Content-Type: multipart/mixed; boundary=""b1"""))
            Rule("AttachFolder", Work, "TableMode", 3, "MessageFld", "Body")
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Dim body = Rows(Target, "SELECT Body FROM T")
            Assert.StartsWith("一行目", body)
            Assert.EndsWith("二行目", body.TrimEnd())
        End Sub

        <Fact>
        Public Sub ABase64HtmlPartIsReadInItsCharset()
            Dim main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50))")
            ' The HTML is base64 of code page 932 bytes and contains blank lines, and the 'Name:'
            ' line inside it must still be found.
            Dim html = Convert.ToBase64String(Encoding.GetEncoding(932).GetBytes("<html>" & vbCrLf & vbCrLf & "<body>" & vbCrLf & "Name: 山田" & vbCrLf & "</body></html>"))
            Put(Nothing, Mail("s", "--b1" & vbLf & "Content-Type: text/html; charset=shift_jis" & vbLf & "Content-Transfer-Encoding: base64" & vbLf & vbLf & html & vbLf & "--b1--", "Content-Type: multipart/mixed; boundary=""b1"""))
            Rule("AttachFolder", Work)
            Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
            Assert.Equal("1,山田", Rows(Target, "SELECT * FROM T"))
        End Sub

        <Fact>
        Public Sub AFoldedSubjectOnTheLastHeaderLineOfAnEmlIsRead()
            Dim main = Setup(Orders)
            Dim dir = Path.Combine(Work, "eml")
            Directory.CreateDirectory(dir)
            Dim word = Function(x As String) "=?UTF-8?B?" & Convert.ToBase64String(Encoding.UTF8.GetBytes(x)) & "?="
            ' The Subject is the last header line and is folded into two encoded words. They are
            ' joined with no space, giving '注文1'.
            File.WriteAllText(Path.Combine(dir, "1.eml"), ("Content-Type: text/plain; charset=utf-8" & vbLf & "Subject: " & word("注文") & vbLf & " " & word("1") & vbLf & vbLf & "Name: 山田" & vbLf).Replace(vbLf, vbCrLf))
            Rule("ReceiveMethod", 1, "ConvertFolder", dir)
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Assert.Equal("注文1,山田", Rows(Target, "SELECT Subject, Name FROM T"))
        End Sub

        <Fact>
        Public Sub EmlFilesThatAllFailAreCountedInTheLog()
            Dim main = Setup(Orders)
            Dim dir = Path.Combine(Work, "eml")
            Directory.CreateDirectory(dir)
            ' '三' cannot be read as a Qty number, so the only file fails.
            File.WriteAllText(Path.Combine(dir, "1.eml"), Mail("注文1", "Qty: 三").Replace(vbLf, vbCrLf))
            Rule("ReceiveMethod", 1, "ConvertFolder", dir)
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            ' The result line and its counts record no stored mail and one failure.
            Assert.Equal("0通正常処理。1通エラー。,0,1", Rows(LogFile, "SELECT Result,rtnOK,rtnNG FROM eventLog WHERE ID=2"))
        End Sub
    End Class

End Namespace
