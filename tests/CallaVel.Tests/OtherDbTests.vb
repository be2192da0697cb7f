Imports System.Data.Common
Imports System.Data.Odbc
Imports System.IO
Imports Mono.Data.Sqlite
Imports CallaVel

' Rules whose database is an Excel workbook (10, 11), SQL Server (20, 21) or Oracle (30), kept by the Access stand-in
' as SQLite files (a sheet is the table name$; a server database is CALLAVEL_SERVER_DB_DIR/<server>_<database>.db),
' or MySQL (40) and PostgreSQL (50) through the data sources of tests/odbc/start.sh (folder ODBC_DIR, default
' /tmp/callavel-odbc): tables t (TableMode 1), m (TableMode 3) and c (TableMode 4), mails from .eml folders.
Public Class OtherDbTests
    ''' <summary>
    ''' Deleted and made again by each Setup; it holds the workbooks, the servers folder of SQLite
    ''' files and the .eml folders of the rules.
    ''' </summary>
    Private Shared ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "callavel-otherdb")
    ''' <summary>
    ''' Set by Setup to the dbFileType under test; N, Conn, Q and Rule all branch on it: below 20 is
    ''' a workbook, 20 to 30 a server file, 40 and up ODBC.
    ''' </summary>
    Private type As Integer
    Private main As F_Calvibex
    ''' <summary>
    ''' Holds the first exception thrown in a Guard handler; xUnit makes a new instance per test, so
    ''' it never carries a failure into another test.
    ''' </summary>
    Private failure As Exception

    ''' <summary>
    ''' Runs before any test: ODBCSYSINI and ODBCINI point unixODBC at the ini files in ODBC_DIR,
    ''' and CALLAVEL_SERVER_DB_DIR names the same servers folder Q opens for types 20 to 30.
    ''' </summary>
    Shared Sub New()
        Dim dir = If(Environment.GetEnvironmentVariable("ODBC_DIR"), "/tmp/callavel-odbc")
        Environment.SetEnvironmentVariable("ODBCSYSINI", dir)
        Environment.SetEnvironmentVariable("ODBCINI", Path.Combine(dir, "odbc.ini"))
        Environment.SetEnvironmentVariable("CALLAVEL_SERVER_DB_DIR", Path.Combine(Work, "servers"))
    End Sub

    ' A new user with the main form open and the tables t, m (not in a workbook) and c (rows A001, A002) made anew.
    Private Sub Setup(ByVal dbType As Integer)
        type = dbType
        App.NewUser()
        main = App.Start()
        ' Removing Work drops the previous test's workbooks and server files; servers is made
        ' again because Q opens files in it.
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(Path.Combine(Work, "servers"))
        ' Column types follow the target: DOUBLE in a workbook, INT over ODBC, LONG otherwise;
        ' PostgreSQL takes TIMESTAMP instead of DATETIME.
        Dim odbc = type >= 40, excel = type < 20
        Dim txt = "VARCHAR(255)", dt = If(type = 50, "TIMESTAMP", "DATETIME"), num = If(excel, "DOUBLE", If(odbc, "INT", "LONG"))
        ' ODBC databases outlive Work, so their tables are dropped before being made again.
        If odbc Then Q("DROP TABLE IF EXISTS t, m, c")
        Q("CREATE TABLE " & N("t") & " (Subject " & txt & ", name " & txt & ", qty " & num & ", Date " & dt & ")")
        ' Workbooks get no table m, which is why ReceiveWrites passes Nothing for m with types 10
        ' and 11.
        If Not excel Then Q("CREATE TABLE m (Subject " & txt & ", Date " & dt & ", body " & If(odbc, "TEXT", "MEMO TEXT") & ")")
        Q("CREATE TABLE " & N("c") & " (code " & txt & ", mark " & num & ")")
        Q("INSERT INTO " & N("c") & " VALUES ('A001', 0)")
        Q("INSERT INTO " & N("c") & " VALUES ('A002', 0)")
    End Sub

    ' The name of table t as stored: a sheet is t$.
    Private Function N(ByVal t As String) As String
        ' For example, N("c") gives "[c$]" for types 10 and 11 and "c" for every other type.
        Return If(type < 20, "[" & t & "$]", t)
    End Function

    ' A modal form's handler whose failure closes the form and is thrown after Ui.Run by Done.
    Private Function Guard(ByVal handler As Action(Of Form)) As Action(Of Form)
        ' Closing the form on failure ends its modal loop, so the exception is held for Done
        ' instead of being thrown inside the form's handler.
        Return Sub(f)
                   Try
                       handler(f)
                   Catch ex As Exception
                       ' If(failure, ex) keeps the first failure when several handlers fail.
                       failure = If(failure, ex)
                       f.Close()
                   End Try
               End Sub
    End Function

    Private Sub Done()
        ' Call after each Ui.Run whose modal handlers were wrapped by Guard.
        If failure IsNot Nothing Then Throw failure
    End Sub

    ' The connection of this type's rule as ConnectRule columns and values, in the order the editor's fields are.
    Private Function Conn() As Object()
        ' Items alternate column and value, and Q reads c(1) and c(3): types 20 and 21 use
        ' servers/srv_db.db, type 30 uses servers/orcl_scott.db, and for ODBC c(1) is the DSN.
        Select Case type
            Case 10, 11 : Return {"FileName", Path.Combine(Work, "book.xls" & If(type = 11, "x", ""))}
            Case 20, 21 : Return {"ServerName", "srv", "DatabaseName", "db", "dbUserID", "sa"}
            Case 30 : Return {"ServerName", "orcl", "dbUserID", "scott"}
            ' The Else branch covers 40 (MySQL) and 50 (PostgreSQL).
            Case Else : Return {"ServerName", If(type = 40, "CallaVelMySQL", "CallaVelPostgre"), "dbUserID", "callavel", "dbPassword", "callavel"}
        End Select
    End Function

    ' Runs SQL on the target database and returns the rows as "a,b|c,d".
    Private Function Q(ByVal text As String) As String
        Dim c = Conn()
        ' Types 40 and up connect by DSN with fixed credentials; the others open a SQLite file,
        ' which is the workbook path below 20 and servers/<c(1)>_<c(3)>.db otherwise.
        Using cn As DbConnection = If(type >= 40, New OdbcConnection("DSN=" & c(1) & ";UID=callavel;PWD=callavel;"),
                                      New SqliteConnection("Data Source=" & If(type < 20, CStr(c(1)), Path.Combine(Work, "servers", c(1) & "_" & c(3) & ".db")))),
              cmd = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = text
            Dim found As New List(Of String)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ' A non-null DATETIME column is read with GetString, so the text stored, such
                    ' as "2024/03/05 10:00:00", comes back unchanged; any other value goes through
                    ' Convert.ToString, which turns DBNull into "".
                    found.Add(String.Join(",", Enumerable.Range(0, r.FieldCount).Select(Function(i) If(r.GetDataTypeName(i) = "DATETIME" AndAlso Not r.IsDBNull(i), r.GetString(i), Convert.ToString(r.GetValue(i))))))
                End While
            End Using
            ' For example, table c after receiving gives "A001,1|A002,0".
            Return String.Join("|", found)
        End Using
    End Function

    ' Inserts an .eml folder rule (separator ":", every subject) writing into this type's database, with its mail.
    Private Sub Rule(ByVal name As String, ByVal body As String, ByVal ParamArray pairs As Object())
        ' One folder per rule, named after it under Work, holding a single 1.eml.
        Dim folder = Path.Combine(Work, name)
        Directory.CreateDirectory(folder)
        ' The whole mail, body included, gets CRLF line ends, so a body such as "name: 山田" LF
        ' "qty: 3" becomes two CRLF lines.
        File.WriteAllText(Path.Combine(folder, "1.eml"), ("From: Taro <taro@example.com>" & vbLf & "To: orders@example.com" & vbLf & "Subject: 注文" & vbLf &
            "Date: Tue, 05 Mar 2024 10:00:00 +0900" & vbLf & "Message-ID: <1@example.com>" & vbLf & "Content-Type: text/plain; charset=utf-8" & vbLf &
            "Content-Transfer-Encoding: 8bit" & vbLf & vbLf & body & vbLf).Replace(vbLf, vbCrLf))
        ' Defaults first; Conn's pairs and then the test's pairs are assigned through the indexer,
        ' so a later pair replaces an earlier value for the same column.
        Dim v As New Dictionary(Of String, Object) From {{"SettingName", name}, {"Validity", 1}, {"ReceiveMethod", 1}, {"ConvertFolder", folder},
            {"Separator", 1}, {"SubjectMode", 2}, {"dbFileType", type}}
        Dim all = Conn().Concat(pairs).ToArray()
        For i = 0 To all.Length - 1 Step 2
            v(CStr(all(i))) = all(i + 1)
        Next
        ' Only Conn for types 40 and 50 adds dbPassword. CryptFlag must be set before Encrypt, and
        ' the encrypted text is read from CryptPasswd afterwards.
        If v.ContainsKey("dbPassword") Then
            CryptFlag = "Pass"
            Cryptogram.Encrypt(CStr(v("dbPassword")))
            v("dbPassword") = CryptPasswd
        End If
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(App.UserData, "bppRule.nbs")), cmd = cn.CreateCommand()
            cn.Open()
            ' Keys and Values of one unchanged Dictionary enumerate in the same order, so each "?"
            ' gets the value of its column.
            cmd.CommandText = "INSERT INTO ConnectRule (" & String.Join(",", v.Keys) & ") VALUES (" & String.Join(",", v.Keys.Select(Function(k) "?")) & ")"
            For Each x In v.Values
                cmd.Parameters.Add(New SqliteParameter With {.Value = x})
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' TableMode 3 reads Date in this zone.
    <Theory>
    <InlineData(10, "注文,山田,3,2024/03/05 10:00:00", Nothing)>
    <InlineData(11, "注文,山田,3,2024/03/05 10:00:00", Nothing)>
    <InlineData(20, "注文,山田,3,2024/03/05 10:00:00", "注文,2024/03/05 01:00:00,本文")>
    <InlineData(21, "注文,山田,3,2024/03/05 10:00:00", "注文,2024/03/05 01:00:00,本文")>
    <InlineData(30, "注文,山田,3,2024/03/05 10:00:00", "注文,2024/03/05 01:00:00,本文")>
    <InlineData(40, "注文,山田,3,2024/03/05 10:00:00", "注文,2024/03/05 1:00:00,本文")>
    <InlineData(50, "注文,山田,3,2024/03/05 10:00:00", "注文,2024/03/05 1:00:00,本文")>
    Public Sub ReceiveWritesTheMailByEachTableModeAndTheCheckCountsTheRows(ByVal dbType As Integer, ByVal t As String, ByVal m As String)
        ' r1 uses the default TableMode and maps "key: value" body lines to t's columns; r3 writes
        ' the body into m's body column; r4 marks the row of c whose code is A001.
        Setup(dbType)
        Rule("r1", "name: 山田" & vbLf & "qty: 3", "TableName", "t")
        If m IsNot Nothing Then Rule("r3", "本文", "TableName", "m", "TableMode", 3, "MessageFld", "body")
        Rule("r4", "A001", "TableName", "c", "TableMode", 4, "CollateFld", "code", "MarkFld", "mark")
        ' The handler is called directly with Nothing arguments rather than through a menu click.
        Ui.Run(Sub() main.mnuMailGet_Click(Nothing, Nothing))
        Assert.Equal(t, Q("SELECT Subject, name, qty, Date FROM " & N("t")))
        If m IsNot Nothing Then Assert.Equal(m, Q("SELECT Subject, Date, body FROM m").TrimEnd())
        ' Only A001, the body of r4's mail, gets mark 1, and A002 keeps 0.
        Assert.Equal("A001,1|A002,0", Q("SELECT code, mark FROM " & N("c") & " ORDER BY code"))
        ' 有効性チェック counts each rule's rows: a rule whose count fails shows 不可.
        Ui.OnModal(Guard(Sub(list)
                       Ui.Answer(DialogResult.OK)
                       Ui.Click(list, "CheckValid")
                       Assert.Equal({"有効"}, Ui.Ctl(Of ListView)(list, "ListView1").Items.Cast(Of ListViewItem).Select(Function(x) x.SubItems(3).Text).Distinct())
                       Ui.Click(list, "CloseButton")
                   End Sub))
        ' mnuServer opens the rule list, where the Guard handler above runs.
        Ui.Run(Sub() Ui.Click(main, "mnuServer"))
        Done()
    End Sub

    ''' <summary>
    ''' item is the DatabaseType entry, and shown holds the visibility of defFileName,
    ''' defServerName, defDatabaseName, dbUserID and dbPasswd in that order; for example "01100"
    ''' shows only the server and database for NT authentication.
    ''' </summary>
    <Theory>
    <InlineData(10, "Excel2000-2003(*.xl*)", "10000")>
    <InlineData(11, "Excel2007-2016(*.xls*)", "10000")>
    <InlineData(20, "SQL Server(NT認証)", "01100")>
    <InlineData(21, "SQL Server(SQL Server認証)", "01111")>
    <InlineData(30, "Oracle", "01011")>
    <InlineData(40, "MySQL(ODBCデータソース)", "01011")>
    <InlineData(50, "PostgreSQL(ODBCデータソース)", "01011")>
    Public Sub RuleEditorShowsTheFieldsListsTablesAndColumnsAndSavesTheRule(ByVal dbType As Integer, ByVal item As String, ByVal shown As String)
        Setup(dbType)
        ' Dropping the box down and up again is what the test relies on to fill its Items; the
        ' choice is then selected and the items are returned sorted.
        Dim pick = Function(f As Form, box As String, choice As String) As String()
                       Dim b = Ui.Ctl(Of ComboBox)(f, box)
                       b.DroppedDown = True
                       b.DroppedDown = False
                       b.SelectedItem = choice
                       Return b.Items.Cast(Of String).OrderBy(Function(x) x).ToArray()
                   End Function
        ' The inner handler is registered before NewRuleButton is clicked, so it takes the editor
        ' that click opens inside the rule list.
        Ui.OnModal(Guard(Sub(list)
                       Ui.OnModal(Guard(Sub(f)
                                      Ui.Ctl(Of RadioButton)(f, "RcvMode4").PerformClick()
                                      Ui.Ctl(Of TabControl)(f, "SSTab1").SelectedIndex = 2
                                      Ui.Ctl(Of ComboBox)(f, "DatabaseType").SelectedItem = item
                                      Dim fields = {"defFileName", "defServerName", "defDatabaseName", "dbUserID", "dbPasswd"}
                                      Assert.Equal(shown, String.Concat(fields.Select(Function(x) If(Ui.Ctl(Of Control)(f, x).Visible, "1", "0"))))
                                      Dim c = Conn()
                                      For i = 0 To c.Length - 1 Step 2
                                          ' Conn's columns map to control names: dbPassword
                                          ' becomes dbPasswd, other db names stay as they are, and
                                          ' any other column gets "def" in front, so ServerName
                                          ' becomes defServerName.
                                          Ui.Ctl(Of Control)(f, If(CStr(c(i)).StartsWith("db"), CStr(c(i)).Replace("Password", "Passwd"), "def" & CStr(c(i)))).Text = CStr(c(i + 1))
                                      Next
                                      ' Workbooks have no table m, so only c and t are listed for
                                      ' them.
                                      Assert.Equal(If(type < 20, {"c", "t"}, {"c", "m", "t"}), pick(f, "defTableName", "c"))
                                      Ui.Ctl(Of ComboBox)(f, "CollateTypeList").SelectedIndex = 0
                                      Assert.Equal({"code", "mark"}, pick(f, "CollateFld", "code"))
                                      pick(f, "MarkFld", "mark")
                                      Ui.Ctl(Of Control)(f, "SettingName").Text = "r"
                                      Ui.Ctl(Of RadioButton)(f, "Method2").Checked = True
                                      Ui.Ctl(Of Control)(f, "FileFolder").Text = Work
                                      Ui.Ctl(Of RadioButton)(f, "Option5").Checked = True
                                      If type = 40 Then
                                          ' Cancel at MySQL's auto-increment warning keeps the editor open and saves nothing; OK saves.
                                          Ui.Answer(DialogResult.Cancel)
                                          Ui.Click(f, "Ok_Button")
                                          Assert.True(f.Visible)
                                          Assert.Equal("", Saved())
                                          Ui.Answer(DialogResult.OK)
                                      End If
                                      Ui.Click(f, "Ok_Button")
                                  End Sub))
                       Ui.Click(list, "NewRuleButton")
                       Ui.Click(list, "CloseButton")
                   End Sub))
        Ui.Run(Sub() Ui.Click(main, "mnuServer"))
        Done()
        ' MySQL's auto-increment check warns that table c has no such column.
        Assert.Equal(type = 40, Ui.Boxes.Any(Function(b) b.Contains("オートインクリメント")))
        ' For example, "40,c,code,mark" for MySQL after OK.
        Assert.Equal(type & ",c,code,mark", Saved())
    End Sub

    ' The rule named r as the editor saved it: type, table, collate and mark fields.
    Private Function Saved() As String
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(App.UserData, "bppRule.nbs")), cmd = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = "SELECT dbFileType || ',' || TableName || ',' || CollateFld || ',' || MarkFld FROM ConnectRule WHERE SettingName = 'r'"
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Only the workbook and server types run here; ODBC types are not listed.
    ''' </summary>
    <Theory>
    <InlineData(10)>
    <InlineData(11)>
    <InlineData(20)>
    <InlineData(21)>
    <InlineData(30)>
    Public Sub OutputDatabaseFormsShowTheTableAndItsDuplicateRows(ByVal dbType As Integer)
        Setup(dbType)
        ' A second A001 row makes three rows in c, two of which share code A001.
        Q("INSERT INTO " & N("c") & " VALUES ('A001', 1)")
        Rule("r", "", "TableName", "c")
        Dim shown As New List(Of Integer)
        ' Counts grid rows, leaving out the new-row placeholder, then exits; it serves both grid
        ' forms, so shown should read 3 for LookDb and then 2 for DupliRecord.
        Dim count = Guard(Sub(f)
                              shown.Add(Ui.Ctl(Of DataGridView)(f, "DataGridView1").Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
                              Ui.Click(f, "mnuExit")
                          End Sub)
        Ui.OnModal(Guard(Sub(m)
                             Ui.Ctl(Of ComboBox)(m, "TargetSetting").SelectedItem = "r"
                             Ui.Ctl(Of ComboBox)(m, "TargetTable").SelectedIndex = 0
                             Dim fields = Ui.Ctl(Of ComboBox)(m, "TargetField")
                             fields.DroppedDown = True
                             fields.DroppedDown = False
                             Assert.Equal({"code", "mark"}, fields.Items.Cast(Of String))
                             fields.SelectedItem = "code"
                             ' Registered again before each click, because each click opens its
                             ' own modal grid form.
                             Ui.OnModal(count)
                             Ui.Click(m, "LookDb")
                             Ui.OnModal(count)
                             Ui.Click(m, "DupliRecord")
                             Ui.Click(m, "Cancel")
                         End Sub))
        ' Mono's DataGridView fails when a closed grid form is shown again, so each test gets new ones.
        Dim fresh = Sub()
                        ' Setting a My.Forms default instance to Nothing makes the next access
                        ' create a new form, so both grids are new before and after this run.
                        CallaVel.My.MyProject.Forms.FLookDb = Nothing
                        CallaVel.My.MyProject.Forms.FDupliData = Nothing
                    End Sub
        Ui.Run(Sub()
                   fresh()
                   Ui.Click(main, "mnuLookdb")
                   fresh()
               End Sub)
        Done()
        Assert.Equal({3, 2}, shown)
    End Sub

    ' A workbook's table that is no sheet (a named range, its name without "$") is left out of the rule editor's table list.
    <Fact>
    Public Sub TheTableListOfAWorkbookLeavesOutANameThatIsNoSheet()
        Setup(11)
        ' A table named without "$", stored in the .xlsx SQLite file the same way a named range
        ' would be.
        Q("CREATE TABLE named (x VARCHAR(255))")
        Dim listed As String() = Nothing
        Ui.OnModal(Guard(Sub(list)
                             Ui.OnModal(Guard(Sub(f)
                                                  Ui.Ctl(Of TabControl)(f, "SSTab1").SelectedIndex = 2
                                                  Ui.Ctl(Of ComboBox)(f, "DatabaseType").SelectedItem = "Excel2007-2016(*.xls*)"
                                                  Ui.Ctl(Of Control)(f, "defFileName").Text = CStr(Conn()(1))
                                                  Dim b = Ui.Ctl(Of ComboBox)(f, "defTableName")
                                                  b.DroppedDown = True
                                                  b.DroppedDown = False
                                                  listed = b.Items.Cast(Of String).OrderBy(Function(x) x).ToArray()
                                                  Ui.Click(f, "CancelButton_Renamed")
                                              End Sub))
                             Ui.Click(list, "NewRuleButton")
                             Ui.Click(list, "CloseButton")
                         End Sub))
        Ui.Run(Sub() Ui.Click(main, "mnuServer"))
        Done()
        ' Only the sheets c and t may appear, not named.
        Assert.Equal({"c", "t"}, listed)
    End Sub
End Class
