Imports System.IO
Imports System.Reflection
Imports Mono.Data.Sqlite

' Drives 設定 > 受信メール設定 (ConnectList, FRegist, FGrid) and the rule export and import as a user does.

Public Class RulesTests
    Implements IDisposable
    ''' <summary>
    ''' Set by Setup at the start of each test and read by the helpers and tests after it, so every
    ''' test calls Setup before any helper that uses these paths; being Shared, each Setup
    ''' overwrites the previous test's values.
    ''' </summary>
    Private Shared Dir, Target, Eml As String

    ''' <summary>
    ''' A new user with the main window open, an Access target (Orders, Items) and an empty .eml folder, in a new
    ''' folder (a target that the program still holds open is not reused).
    ''' </summary>
    Private Shared Function Setup() As CallaVel.F_Calvibex
        ' The user is reset before the folders and the target are made, and App.Start comes last,
        ' so the program opens with the target file, its two tables and the .eml folder already on
        ' disk.
        App.NewUser()
        ' A GUID in "N" format is 32 hex digits with no hyphens, so each call gets a folder name
        ' that no earlier test used.
        Dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "rules", Guid.NewGuid().ToString("N"))
        Target = Path.Combine(Dir, "target.accdb")
        Eml = Path.Combine(Dir, "eml")
        Directory.CreateDirectory(Eml)
        ' The target is created through SQLite and given its tables by Sql; the column lists
        ' matter later, because the editor's field lists echo them, e.g. {"ID", "Name", "Qty",
        ' "Comment"} for Orders and {"ID", "OrderID", "Item"} for Items.
        SqliteConnection.CreateFile(Target)
        Sql(Target, "CREATE TABLE Orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50), Qty LONG, Comment MEMO TEXT)")
        Sql(Target, "CREATE TABLE Items (ID INTEGER PRIMARY KEY AUTOINCREMENT, OrderID LONG, Item VARCHAR(50))")
        Return App.Start()
    End Function

    ''' <summary>Runs SQL on a SQLite file (the stand-in's storage) and returns the rows.</summary>
    Private Shared Function Sql(ByVal file As String, ByVal text As String) As List(Of Dictionary(Of String, Object))
        ' Each row becomes one dictionary, added in reader order; a statement that returns no rows
        ' (CREATE, UPDATE, DROP, DELETE) yields an empty list, which callers simply ignore.
        Dim rows As New List(Of Dictionary(Of String, Object))
        ' Both the connection and the command are owned by this Using, so they are disposed before
        ' the rows are returned and no handle on the file stays open for the program under test.
        Using cn As New SqliteConnection("Data Source=" & file), cmd = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = text
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    ' Keys ignore case, so tests can read r("Pop3Port") or r("SMTPPasswd")
                    ' whatever case the stored column names have; if two columns share a name, the
                    ' later one overwrites the earlier.
                    Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For i = 0 To rd.FieldCount - 1
                        row(rd.GetName(i)) = rd.GetValue(i)
                    Next
                    rows.Add(row)
                End While
            End Using
        End Using
        Return rows
    End Function

    Private Shared Function Saved() As List(Of Dictionary(Of String, Object))
        ' Ordering by ID returns rules in the order they were inserted, which the tests rely on
        ' when they compare whole lists, e.g. {"A", "Aのコピー"} or the SettingState values per rule.
        Return Sql(Path.Combine(App.UserData, "bppRule.nbs"), "SELECT * FROM ConnectRule ORDER BY ID")
    End Function

    ''' <summary>Opens 設定 > 受信メール設定 (or its toolbar button), before the boxes queued already, runs the handler on the list and closes it.</summary>
    Private Shared Sub InList(ByVal main As Form, ByVal handler As Action(Of Form), Optional ByVal opener As String = "mnuServer")
        ' The handler runs on the list form and then presses CloseButton, so the list always
        ' closes and Ui.Run below returns even if the handler opened and closed other dialogs.
        Ui.OnModalFirst(Sub(cl)
                              handler(cl)
                              Ui.Click(cl, "CloseButton")
                          End Sub)
        ' The default opener is the menu item; callers can pass a toolbar button name instead, as
        ' the delete test does with "ToolStripButton3".
        Ui.Run(Sub() Ui.Click(main, opener))
    End Sub

    ''' <summary>Selects the list rows with these setting names.</summary>
    Private Shared Sub Choose(ByVal cl As Form, ByVal ParamArray names As String())
        ' Selected is assigned on every item, so rows not named are deselected; a name that
        ' matches no row selects nothing.
        For Each it As ListViewItem In Ui.Ctl(Of ListView)(cl, "ListView1").Items
            it.Selected = names.Contains(it.Text)
        Next
    End Sub

    ''' <summary>Answers the next file or folder dialog (queue it in the order the dialogs appear) with this path, typed as the user types it.</summary>
    Private Shared Sub Pick(ByVal path As String)
        Ui.OnModal(Sub(f)
                       ' The modal form's private "owner" field holds the dialog object behind it,
                       ' which is how a folder dialog is told apart from a file dialog.
                       Dim d = f.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                       If TypeOf d Is FolderBrowserDialog Then
                           ' For a folder dialog, setting SelectedPath and closing with OK is
                           ' enough for the caller to read the chosen folder.
                           CType(d, FolderBrowserDialog).SelectedPath = path
                           f.DialogResult = DialogResult.OK
                       Else
                           Dim fd = GetType(FileDialog), flags = BindingFlags.NonPublic Or BindingFlags.Instance
                           ' For a file dialog, the path is typed into the private file name box
                           ' and the open/save button is clicked, so the dialog's own handling of
                           ' a typed path runs, as it does for a user.
                           CType(fd.GetField("fileNameComboBox", flags).GetValue(d), ComboBox).Text = path
                           CType(fd.GetField("openSaveButton", flags).GetValue(d), Button).PerformClick()
                       End If
                   End Sub)
    End Sub

    ''' <summary>Clicks a button as Ui.Click does, after opening the tab page it is on (a button on a hidden page ignores the click).</summary>
    Private Shared Sub Tap(ByVal f As Form, ByVal name As String)
        ' The walk starts at the button's parent and goes up through every ancestor, selecting
        ' each enclosing tab page, so a button inside nested tab controls also becomes visible.
        Dim c = Ui.Ctl(Of Control)(f, name).Parent
        Do Until c Is Nothing
            If TypeOf c Is TabPage Then CType(c.Parent, TabControl).SelectedTab = c
            c = c.Parent
        Loop
        Ui.Click(f, name)
    End Sub

    ''' <summary>Opens a combo box's list as the user does and picks an item (when given); returns the items.</summary>
    Private Shared Function Drop(ByVal f As Form, ByVal name As String, Optional ByVal item As String = Nothing) As String()
        Dim c = Ui.Ctl(Of ComboBox)(f, name)
        ' OnDropDown raises the DropDown event, so any handler that fills the list on opening
        ' (e.g. the table names read from the target) has run before the item is looked up.
        GetType(ComboBox).GetMethod("OnDropDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
        ' IndexOf returns -1 for an item that is not listed, and SelectedIndex = -1 leaves nothing
        ' selected rather than failing.
        If item IsNot Nothing Then c.SelectedIndex = c.Items.IndexOf(item)
        ' The returned items are those present after the drop-down, e.g. {"Items", "Orders"} for
        ' defTableName on the target, which the tests sort before comparing.
        Return c.Items.Cast(Of Object)().Select(Function(x) x.ToString()).ToArray()
    End Function

    ''' <summary>Presses the mouse on a control, as a click does.</summary>
    Private Shared Sub Press(ByVal f As Form, ByVal name As String)
        ' A left-button press with one click at (5, 5) raises MouseDown only, so handlers that
        ' react on the press run without a full click.
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ui.Ctl(Of Control)(f, name), {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
    End Sub

    ''' <summary>Types a rule that reads the .eml folder into Orders with "name: value" lines (the minimum that OK accepts).</summary>
    Private Shared Sub TypeRule(ByVal f As Form, ByVal name As String)
        Ui.Ctl(Of TextBox)(f, "SettingName").Text = name
        Ui.Ctl(Of TextBox)(f, "subject").Text = "Order"
        ' Method2 makes the rule read .eml files from FileFolder; the database type is chosen
        ' before the file name and table, matching the order a user fills the form in.
        Ui.Ctl(Of RadioButton)(f, "Method2").Checked = True
        Ui.Ctl(Of TextBox)(f, "FileFolder").Text = Eml
        Ui.Ctl(Of CheckBox)(f, "Validity").Checked = True
        Drop(f, "DatabaseType", "Access2007-2016(*.accd*)")
        Ui.Ctl(Of RichTextBox)(f, "defFileName").Text = Target
        Drop(f, "defTableName", "Orders")
        ' The colon separator matches the "Name: value" body lines that the receive test puts in
        ' its .eml file.
        Drop(f, "MarkList", ": (半角ｺﾛﾝ)")
    End Sub

    ''' <summary>Adds a rule through 新規設定: TypeRule, then what more is given (answering its file dialogs with picks), then OK.</summary>
    Private Shared Sub AddRule(ByVal main As Form, ByVal name As String, Optional ByVal more As Action(Of Form) = Nothing, Optional ByVal picks As String() = Nothing)
        ' The editor's handler is queued before the picks because the editor opens first and its
        ' file dialogs open from inside it; the picks are queued in the order those dialogs
        ' appear.
        Ui.OnModal(Sub(f)
                         TypeRule(f, name)
                         If more IsNot Nothing Then more(f)
                         Ui.Click(f, "Ok_Button")
                     End Sub)
        ' If(picks, {}) treats Nothing as an empty array, so a rule without browsing needs no
        ' picks.
        For Each p In If(picks, {})
            Pick(p)
        Next
        ' NewRuleButton opens the editor queued above; the list is closed only after that editor
        ' has returned.
        InList(main, Sub(cl) Ui.Click(cl, "NewRuleButton"))
    End Sub

    ''' <summary>
    ''' Disposes the rule forms on the UI thread: Mono finalizes an undisposed form that has an owner when the
    ''' tests end, and its layout then fails on the finalizer thread.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The forms are disposed through Ui.Run on the UI thread, FGrid first, then FRegist, then
        ' ConnectList.
        Ui.Run(Sub()
                   CallaVel.My.MyProject.Forms.FGrid.Dispose()
                   CallaVel.My.MyProject.Forms.FRegist.Dispose()
                   CallaVel.My.MyProject.Forms.ConnectList.Dispose()
               End Sub)
    End Sub

    Private Shared Function Plain(ByVal stored As Object) As String
        ' Decrypt is steered by the shared CryptFlag and leaves its result in the shared
        ' OrgPasswd, so the flag must be set before the call and the result read right after it.
        CryptFlag = "Pass"
        Cryptogram.Decrypt(CStr(stored))
        Return OrgPasswd
    End Function

    Private Shared Function Shown(ByVal cl As Form) As String()
        ' Each row becomes "name/sub item 2/sub item 3", e.g. "受注/emlファイル/有効": the setting name,
        ' the receive method and the state.
        Return Ui.Ctl(Of ListView)(cl, "ListView1").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "/" & i.SubItems(2).Text & "/" & i.SubItems(3).Text).ToArray()
    End Function

    <Fact>
    Public Sub NewRuleTypedOnEveryTabIsSavedWithEncryptedPasswordsAndListed()
        Dim main = Setup()
        Dim listed As String() = Nothing
        Ui.OnModal(Sub(f)
                       ' A new rule opens the editor in mode 0 with no target setting.
                       Assert.Equal(0, intFRegistOpenMode)
                       Assert.Equal("", TargetSetting)
                       Ui.Ctl(Of TextBox)(f, "SettingName").Text = "受注POP"
                       Ui.Ctl(Of TextBox)(f, "subject").Text = "Order"
                       Ui.Ctl(Of TextBox)(f, "POP3Server").Text = "127.0.0.1"
                       Ui.Ctl(Of TextBox)(f, "POP3Account").Text = "alice"
                       Ui.Ctl(Of TextBox)(f, "POP3PassWord").Text = "secret"
                       Ui.Ctl(Of CheckBox)(f, "Validity").Checked = True
                       Drop(f, "DatabaseType", "Access2007-2016(*.accd*)")
                       ' The browse button opens a file dialog answered by Pick(Target) below, so
                       ' the assertion on the next line sees the picked path.
                       Tap(f, "OpenFileDialog_DBOpenButtonButton")
                       Assert.Equal(Target, Ui.Ctl(Of RichTextBox)(f, "defFileName").Text)
                       Ui.Ctl(Of TextBox)(f, "dbPasswd").Text = "dbpw"
                       ' The table list is sorted before comparing because its order is not fixed;
                       ' it shows both tables of the target.
                       Assert.Equal({"Items", "Orders"}, Drop(f, "defTableName", "Orders").OrderBy(Function(x) x))
                       Ui.Ctl(Of RadioButton)(f, "RcvMode2").Checked = True
                       Ui.Ctl(Of RichTextBox)(f, "ExcelFileName").Text = Path.Combine(Dir, "main.csv")
                       Ui.Ctl(Of CheckBox)(f, "subTableFlag").Checked = True
                       Drop(f, "subTableName", "Items")
                       ' subLinkName lists the Orders columns and mainLinkName the Items columns,
                       ' as the assertions show.
                       Assert.Equal({"ID", "Name", "Qty", "Comment"}, Drop(f, "subLinkName", "ID"))
                       Assert.Equal({"ID", "OrderID", "Item"}, Drop(f, "mainLinkName", "OrderID"))
                       Ui.Ctl(Of RichTextBox)(f, "subExcelFileName").Text = Path.Combine(Dir, "sub.csv")
                       ' The folder dialog is answered by the second pick, Pick(Dir).
                       Tap(f, "OpenFolderDialog_DBOpenButtonButton")
                       ' Only Name and Comment are offered as attachment fields, not ID or Qty.
                       Assert.Equal({"Name", "Comment"}, Drop(f, "AttachSaveField1", "Comment"))
                       Ui.Ctl(Of CheckBox)(f, "SendErrorMail").Checked = True
                       Ui.Ctl(Of TextBox)(f, "FromAddress").Text = "calla@example.com"
                       Ui.Ctl(Of TextBox)(f, "ToAddress").Text = "admin@example.com"
                       Ui.Ctl(Of TextBox)(f, "SMTPServer").Text = "127.0.0.1"
                       Ui.Ctl(Of CheckBox)(f, "SMTPAuth").Checked = True
                       Ui.Ctl(Of TextBox)(f, "SMTPAccount").Text = "calla"
                       Ui.Ctl(Of TextBox)(f, "SMTPPasswd").Text = "smtppw"
                       Ui.Click(f, "Ok_Button")
                   End Sub)
        ' The picks are queued in the order the editor opens its dialogs: the file dialog, then
        ' the folder dialog.
        Pick(Target)
        Pick(Dir)
        InList(main, Sub(cl)
                         Ui.Click(cl, "NewRuleButton")
                         listed = Shown(cl)
                     End Sub)
        ' The list shows メールサーバー for this rule, which was given a POP3 server, and 有効 because
        ' Validity was checked.
        Assert.Equal({"受注POP/メールサーバー/有効"}, listed)
        Dim r = Saved().Single()
        ' Pop3Port "110" and SMTPPort "587" were never typed here, so they are the values the form
        ' saves when those boxes are left alone; TableMode "2" follows RcvMode2, and "True" values
        ' come from the checked boxes.
        Assert.Equal({"受注POP", "Order", "127.0.0.1", "alice", "110", "1", Target, "Orders", "2", "True", "Items", "ID", "OrderID", Dir, "Comment", "True", "calla@example.com", "admin@example.com", "calla", "587"},
                     {"SettingName", "MailSubject", "Pop3Server", "Pop3Account", "Pop3Port", "dbFileType", "FileName", "TableName", "TableMode", "subTableFlag", "subTableName", "subLinkName", "mainLinkName", "AttachFolder", "AttachField1", "SendErrorMail", "FromAddress", "ToAddress", "SMTPAccount", "SMTPPort"}.Select(Function(c) r(c).ToString()))
        ' Each stored password must differ from what was typed and still decrypt back to it.
        For Each c In {"Pop3Password=secret", "dbPassword=dbpw", "SMTPPasswd=smtppw"}
            Dim kv = c.Split("="c)
            Assert.NotEqual(kv(1), r(kv(0)))
            Assert.Equal(kv(1), Plain(r(kv(0))))
        Next
    End Sub

    <Fact>
    Public Sub ARuleAddedInTheEditorReceivesAnEmlMailIntoTheAccessTarget()
        Dim main = Setup()
        Dim folder = Path.Combine(Dir, "受信")
        Directory.CreateDirectory(folder)
        ' Headers, then an empty line, then a body whose Name and Qty lines use the colon
        ' separator picked in TypeRule.
        File.WriteAllText(Path.Combine(folder, "1.eml"), "From: a@example.com" & vbCrLf & "Subject: Order" & vbCrLf & "Message-ID: <1@example.com>" & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf & vbCrLf & "Name: 山田" & vbCrLf & "Qty: 3" & vbCrLf)
        ' Refer_Button opens a folder dialog, answered with this folder, which becomes the rule's
        ' ConvertFolder.
        AddRule(main, "受注", Sub(f) Tap(f, "Refer_Button"), {folder})
        Assert.Equal(folder, Saved().Single()("ConvertFolder"))
        ' The receive runs within the menu click, so Orders can be read straight after it; Qty
        ' comes back as the Long 3L.
        Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
        Dim o = Sql(Target, "SELECT * FROM Orders").Single()
        Assert.Equal("山田", o("Name"))
        Assert.Equal(3L, o("Qty"))
    End Sub

    <Fact>
    Public Sub EditShowsTheRuleAsSavedAndOkUpdatesIt()
        Dim main = Setup()
        AddRule(main, "受注", Sub(f)
                                Ui.Ctl(Of CheckBox)(f, "SendErrorMail").Checked = True
                                Ui.Ctl(Of CheckBox)(f, "SMTPAuth").Checked = True
                                Ui.Ctl(Of TextBox)(f, "SMTPPasswd").Text = "smtppw"
                            End Sub)
        ' The second queued handler answers the editor opened by ChangeRuleButton, in mode 1 with
        ' the rule's name as target.
        Ui.OnModal(Sub(f)
                       Assert.Equal({"1", "受注"}, {intFRegistOpenMode.ToString(), TargetSetting})
                       ' Every field shows the saved value, including the SMTP password, which is
                       ' shown decrypted as "smtppw".
                       Assert.Equal({"受注", "Order", Eml, Target, "Orders", ": (半角ｺﾛﾝ)", "smtppw"}, {"SettingName", "subject", "FileFolder", "defFileName", "defTableName", "MarkList", "SMTPPasswd"}.Select(Function(n) Ui.Ctl(Of Control)(f, n).Text))
                       Ui.Ctl(Of TextBox)(f, "SettingName").Text = "受注2"
                       Ui.Ctl(Of TextBox)(f, "subject").Text = "Order2"
                       Ui.Click(f, "Ok_Button")
                   End Sub)
        ' The third handler answers the editor opened by the double click on the renamed row,
        ' showing that the edit was saved before the list reloaded.
        Ui.OnModal(Sub(f)
                       Assert.Equal("Order2", Ui.Ctl(Of TextBox)(f, "subject").Text)
                       Ui.Click(f, "CancelButton_Renamed")
                   End Sub)
        InList(main, Sub(cl)
                         Choose(cl, "受注")
                         Ui.Click(cl, "ChangeRuleButton")
                         Choose(cl, "受注2")
                         ' OnDoubleClick is invoked on the list view, which opens the editor for
                         ' the selected row as ChangeRuleButton does.
                         GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ui.Ctl(Of ListView)(cl, "ListView1"), {EventArgs.Empty})
                     End Sub)
        Dim r = Saved().Single()
        ' A single row remains, so OK in edit mode updated the rule instead of adding one, and
        ' kept the password.
        Assert.Equal({"受注2", "Order2", "smtppw"}, {r("SettingName"), r("MailSubject"), Plain(r("SMTPPasswd"))})
    End Sub

    <Fact>
    Public Sub CopySavesASecondRuleNamedのコピー()
        Dim main = Setup()
        AddRule(main, "受注")
        Ui.OnModal(Sub(f)
                       ' A copy opens the editor in mode 2 with the source's name plus のコピー
                       ' already typed.
                       Assert.Equal(2, intFRegistOpenMode)
                       Assert.Equal("受注のコピー", Ui.Ctl(Of TextBox)(f, "SettingName").Text)
                       Ui.Click(f, "Ok_Button")
                   End Sub)
        Dim listed As String() = Nothing
        InList(main, Sub(cl)
                         Choose(cl, "受注")
                         Ui.Click(cl, "CopyRuleButton")
                         listed = Shown(cl)
                     End Sub)
        Assert.Equal({"受注/emlファイル/有効", "受注のコピー/emlファイル/有効"}, listed)
        Dim rows = Saved()
        Assert.Equal({"受注", "受注のコピー"}, rows.Select(Function(r) r("SettingName")))
        ' The copy keeps the source's folder and table.
        Assert.Equal(rows(0)("ConvertFolder"), rows(1)("ConvertFolder"))
        Assert.Equal(rows(0)("TableName"), rows(1)("TableName"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedRules()
        Dim main = Setup()
        For Each n In {"A", "B", "C"}
            AddRule(main, n)
        Next
        ' OK is queued for the confirmation box that DeleteRuleButton shows.
        Ui.Answer(DialogResult.OK)
        Dim listed As String() = Nothing
        InList(main, Sub(cl)
                         Choose(cl, "A", "C")
                         Ui.Click(cl, "DeleteRuleButton")
                         listed = Shown(cl)
                     End Sub, "ToolStripButton3")
        Assert.Equal("選択した受信メール設定を削除しますか?", Ui.Boxes(1))
        Assert.Equal({"B/emlファイル/有効"}, listed)
        Assert.Equal({"B"}, Saved().Select(Function(r) r("SettingName")))
    End Sub

    <Fact>
    Public Sub StateChangeSwitches有効And無効And不可Stays()
        Dim main = Setup()
        AddRule(main, "A")
        AddRule(main, "B", Sub(f) Ui.Ctl(Of CheckBox)(f, "Validity").Checked = False)
        AddRule(main, "C")
        ' Setting SettingState to -1 in the store is what the list shows as 不可, whatever Validity
        ' says.
        Sql(Path.Combine(App.UserData, "bppRule.nbs"), "UPDATE ConnectRule SET SettingState = -1 WHERE SettingName = 'C'")
        Dim before As String() = Nothing, after As String() = Nothing
        InList(main, Sub(cl)
                         before = Shown(cl)
                         Choose(cl, "A", "B", "C")
                         ' ChangeCondition flips Validity on every selected rule: A True to False,
                         ' B False to True, and C True to False, yet C still shows 不可 because its
                         ' SettingState stays -1.
                         Ui.Click(cl, "ChangeCondition")
                         after = Shown(cl)
                     End Sub)
        Assert.Equal({"A/emlファイル/有効", "B/emlファイル/無効", "C/emlファイル/不可"}, before)
        Assert.Equal({"A/emlファイル/無効", "B/emlファイル/有効", "C/emlファイル/不可"}, after)
        Assert.Equal({"False/0", "True/0", "False/-1"}, Saved().Select(Function(r) r("Validity").ToString() & "/" & r("SettingState").ToString()))
    End Sub

    <Fact>
    Public Sub ACheckPassingA不可RuleKeepsIt無効AfterAReload()
        Dim main = Setup()
        AddRule(main, "C")
        ' The rule is made 不可 in the store so the check has a failed state to clear.
        Sql(Path.Combine(App.UserData, "bppRule.nbs"), "UPDATE ConnectRule SET SettingState = -1 WHERE SettingName = 'C'")
        ' OK is queued for the box the check shows when it ends.
        Ui.Answer(DialogResult.OK)
        Dim checkedList As String() = Nothing, reloaded As String() = Nothing
        InList(main, Sub(cl)
                         Ui.Click(cl, "CheckValid")
                         checkedList = Shown(cl)
                     End Sub)
        ' Opening the list a second time reads the saved rules again, so the second result shows
        ' what was stored, not only what the first list displayed.
        InList(main, Sub(cl) reloaded = Shown(cl))
        Assert.Equal({"C/emlファイル/無効"}, checkedList)
        Assert.Equal({"C/emlファイル/無効"}, reloaded)
    End Sub

    Private Shared Sub TypePop3(ByVal f As Form, ByVal password As String)
        ' Method1 switches the rule to a mail server; the port comes from POP3_PORT when it is
        ' set, else 11110.
        Ui.Ctl(Of RadioButton)(f, "Method1").Checked = True
        Ui.Ctl(Of TextBox)(f, "POP3Server").Text = "127.0.0.1"
        Ui.Ctl(Of TextBox)(f, "POP3Account").Text = "alice"
        Ui.Ctl(Of TextBox)(f, "POP3PassWord").Text = password
        Ui.Ctl(Of TextBox)(f, "POP3Port").Text = If(Environment.GetEnvironmentVariable("POP3_PORT"), "11110")
    End Sub

    <Fact>
    Public Sub ValidityCheckLogsInAndCountsTheTableOfEveryRule()
        Dim main = Setup()
        AddRule(main, "ok", Sub(f) TypePop3(f, "secret"))
        AddRule(main, "badpass", Sub(f) TypePop3(f, "wrong"))
        AddRule(main, "notable", Sub(f) Drop(f, "defTableName", "Items"))
        ' Items is dropped after the rule "notable" was saved with it, so only that rule's table
        ' count fails.
        Sql(Target, "DROP TABLE Items")
        Ui.Answer(DialogResult.OK)
        Dim listed As String() = Nothing
        InList(main, Sub(cl)
                         Ui.Click(cl, "CheckValid")
                         listed = Shown(cl)
                     End Sub)
        ' Sorted for comparing; a wrong password and a missing table both end as 不可, and only "ok"
        ' stays 有効.
        Assert.Equal({"badpass/メールサーバー/不可", "notable/emlファイル/不可", "ok/メールサーバー/有効"}, listed.OrderBy(Function(x) x))
        ' In ID order: ok 0, badpass -1, notable -1, matching the 不可 states listed.
        Assert.Equal({"0", "-1", "-1"}, Saved().Select(Function(r) r("SettingState").ToString()))
    End Sub
    Public Shared Iterator Function Logins() As IEnumerable(Of Object())
        ' Each row gives the password, APOP, SSL and the expected box; a wrong password gives a
        ' different message with and without APOP.
        Yield {"secret", False, False, "接続成功"}
        Yield {"secret", True, False, "接続成功"}
        Yield {"wrong", False, False, "アカウント・パスワードを確認してください。"}
        Yield {"wrong", True, False, "ユーザー名・パスワードを確認してください。"}
        ' Implicit TLS is tried on port 995 only, where tests/run.sh starts it unless POP3_PORT995=0.
        If Environment.GetEnvironmentVariable("POP3_PORT995") <> "0" Then Yield {"secret", False, True, "接続成功"}
    End Function

    <Theory, MemberData(NameOf(Logins))>
    Public Sub TestButtonLogsInToThePop3Server(ByVal password As String, ByVal apop As Boolean, ByVal ssl As Boolean, ByVal box As String)
        Dim main = Setup()
        Ui.OnModal(Sub(f)
                       ' APOP and SSL each set the port, so the user types the port after APOP.
                       Ui.Ctl(Of CheckBox)(f, "ApopCheck").Checked = apop
                       TypePop3(f, password)
                       ' The server is set after TypePop3, replacing its address with "localhost".
                       Ui.Ctl(Of TextBox)(f, "POP3Server").Text = "localhost"
                       Ui.Ctl(Of CheckBox)(f, "SSLCheck").Checked = ssl
                       ' TestButton tries the login and shows its result box, which is queued to
                       ' be answered by the OK below.
                       Tap(f, "TestButton")
                       Tap(f, "CancelButton_Renamed")
                   End Sub)
        Ui.Answer(DialogResult.OK)
        InList(main, Sub(cl) Ui.Click(cl, "NewRuleButton"))
        ' The login result is the third box recorded.
        Assert.Equal(box, Ui.Boxes(2))
    End Sub

    <Fact>
    Public Sub TestMailButtonSendsTheErrorNotificationBySmtp()
        Dim main = Setup()
        ' The SMTP server is started before the editor opens so its port can be typed; Using stops
        ' it at the end of the test.
        Using smtp = netDumbster.smtp.SimpleSmtpServer.Start()
            Ui.OnModal(Sub(f)
                           Ui.Ctl(Of CheckBox)(f, "SendErrorMail").Checked = True
                           Ui.Ctl(Of TextBox)(f, "FromAddress").Text = "calla@example.com"
                           Ui.Ctl(Of TextBox)(f, "ToAddress").Text = "admin@example.com"
                           Ui.Ctl(Of TextBox)(f, "SMTPServer").Text = "127.0.0.1"
                           Ui.Ctl(Of TextBox)(f, "SMTPPort").Text = smtp.Configuration.Port.ToString()
                           Tap(f, "SendTest_Button")
                           Tap(f, "CancelButton_Renamed")
                       End Sub)
            Ui.Answer(DialogResult.OK)
            InList(main, Sub(cl) Ui.Click(cl, "NewRuleButton"))
            Assert.Equal("テストメールを送信しました。", Ui.Boxes(2))
            Assert.Equal(1, smtp.ReceivedEmailCount)
            ' The received data holds the test mail text and goes to the typed To address.
            Assert.Contains("Error notification Test Mail", smtp.ReceivedEmail(0).Data)
            Assert.Equal("admin@example.com", smtp.ReceivedEmail(0).ToAddresses(0).Address)
        End Using
    End Sub

    <Theory>
    <InlineData("SendTest_Button")>
    <InlineData("TestButton")>
    Public Sub TheTestButtonsRefuseAPortThatIsNoNumber(ByVal button As String)
        Dim main = Setup()
        Ui.OnModal(Sub(f)
                       TypePop3(f, "secret")
                       ' The POP3 port is emptied and the SMTP port is "587x", so whichever button
                       ' is tested meets a port that is not a number while every other field is
                       ' filled.
                       Ui.Ctl(Of TextBox)(f, "POP3Port").Text = ""
                       Ui.Ctl(Of CheckBox)(f, "SendErrorMail").Checked = True
                       Ui.Ctl(Of TextBox)(f, "FromAddress").Text = "calla@example.com"
                       Ui.Ctl(Of TextBox)(f, "ToAddress").Text = "admin@example.com"
                       Ui.Ctl(Of TextBox)(f, "SMTPServer").Text = "127.0.0.1"
                       Ui.Ctl(Of TextBox)(f, "SMTPPort").Text = "587x"
                       Tap(f, button)
                       Tap(f, "CancelButton_Renamed")
                   End Sub)
        Ui.Answer(DialogResult.OK)
        InList(main, Sub(cl) Ui.Click(cl, "NewRuleButton"))
        ' Both buttons refuse with the same box.
        Assert.Equal("ポート番号を正しく入力してください。", Ui.Boxes(2))
    End Sub

    <Fact>
    Public Sub AnEmptySmtpPortIsSavedAs25()
        Dim main = Setup()
        AddRule(main, "受注", Sub(f)
                                Ui.Ctl(Of CheckBox)(f, "SendErrorMail").Checked = True
                                Ui.Ctl(Of TextBox)(f, "SMTPPort").Text = ""
                            End Sub)
        ' With error mail on and the SMTP port left empty, "25" is stored.
        Assert.Equal("25", Saved().Single()("SMTPPort").ToString())
    End Sub

    <Fact>
    Public Sub TheFourConfirmationBoxesSetTheirCheckBoxes()
        Dim main = Setup()
        Dim states As String() = Nothing
        Ui.OnModal(Sub(f)
                       ' NewMsgOnly is pressed twice, first after MailDelete and again last, to
                       ' see what the second press does.
                       For Each n In {"MailDelete", "NewMsgOnly", "ContentTypeCheck", "HeaderPickOut", "NewMsgOnly"}
                           Press(f, n)
                       Next
                       states = {"MailDelete", "NewMsgOnly", "ContentTypeCheck", "HeaderPickOut"}.Select(Function(n) Ui.Ctl(Of CheckBox)(f, n).Checked.ToString()).ToArray()
                       ' Charset is still enabled after these presses.
                       Assert.True(Ui.Ctl(Of ComboBox)(f, "Charset").Enabled)
                       Tap(f, "CancelButton_Renamed")
                   End Sub)
        ' The four answers go to the boxes in the order they appear: MailDelete OK, NewMsgOnly OK,
        ' ContentTypeCheck OK, HeaderPickOut Cancel, which is why HeaderPickOut ends unchecked.
        Ui.Answer(DialogResult.OK, DialogResult.OK, DialogResult.OK, DialogResult.Cancel)
        InList(main, Sub(cl) Ui.Click(cl, "NewRuleButton"))
        Assert.StartsWith("削除設定にチェックすると", Ui.Boxes(2))
        Assert.Equal({"未読メールのみ処理しますがよろしいですか？", "ヘッダーにContent-Typeの項目が無いメールをtext/plainのメールとして処理しますがよろしいですか？"}, Ui.Boxes.Skip(3).Take(2))
        Assert.StartsWith("ヘッダーの項目（From、To、Return-Path）", Ui.Boxes(5))
        ' Six boxes in all, so the second NewMsgOnly press showed none.
        Assert.Equal(6, Ui.Boxes.Count)
        ' NewMsgOnly cleared MailDelete; the second press unchecked NewMsgOnly without a box.
        Assert.Equal({"False", "False", "True", "False"}, states)
    End Sub

    <Fact>
    Public Sub DefinitionFileEditorSavesPairsThatTheReceiveReads()
        Dim main = Setup()
        Dim def = Path.Combine(Dir, "定義.csv"), sample = Path.Combine(Dir, "sample.txt")
        File.WriteAllText(sample, "氏名：山田" & vbCrLf)
        Dim columns As String() = Nothing, shown = ""
        Ui.OnModal(Sub(f)
                       TypeRule(f, "受注")
                       Ui.Ctl(Of RadioButton)(f, "RcvMode2").Checked = True
                       ' The CSV browse button is answered by Pick(def); subCsvEdit is pressed
                       ' twice and opens the grid editor twice, answered by the two handlers below
                       ' in turn.
                       Tap(f, "OpenFileDialog_CsvOpenButtonButton")
                       Tap(f, "subCsvEdit")
                       Tap(f, "subCsvEdit")
                       Ui.Click(f, "Ok_Button")
                   End Sub)
        Pick(def)
        Ui.OnModal(Sub(g)
                       columns = Ui.Ctl(Of ListView)(g, "ListView1").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
                       ' Read_Button opens a file dialog answered by Pick(sample), and the
                       ' sample's text shows in the box.
                       Ui.Click(g, "Read_Button")
                       shown = Ui.Ctl(Of RichTextBox)(g, "RichTextBox1").Text
                       Dim grid = Ui.Ctl(Of DataGridView)(g, "DataGridView1")
                       ' A pair of a label and a field name is typed as a new grid row; closing
                       ' the editor saves the file and shows a box, answered by the first Answer.
                       grid.Rows.Add("氏名：", "Name")
                       Ui.Click(g, "CLOSE_Button")
                   End Sub)
        Pick(sample)
        Ui.Answer(DialogResult.OK)
        Ui.OnModal(Sub(g)
                       ' The second editor adds one more pair and leaves through mnuExit, which
                       ' also saves, so the file ends with two pairs.
                       Ui.Ctl(Of DataGridView)(g, "DataGridView1").Rows.Add("数量：", "Qty")
                       Ui.Click(g, "mnuExit")
                   End Sub)
        Ui.Answer(DialogResult.OK)
        InList(main, Sub(cl) Ui.Click(cl, "NewRuleButton"))
        Assert.Equal({"ID", "Name", "Qty", "Comment"}, columns)
        Assert.StartsWith("氏名：山田", shown)
        Assert.Equal({"定義ファイルを保存しました。", "定義ファイルを保存しました。"}, {Ui.Boxes(5), Ui.Boxes(7)})
        Assert.Equal(def, Saved().Single()("ExcelFileName"))
        ' getExcelFieldName returns 0 for the saved file and fills the shared ExcelFieldNum and
        ' ExcelField, counted from 1, which is what the receive reads.
        Assert.Equal(0, getExcelFieldName(def))
        Assert.Equal(2, ExcelFieldNum)
        Assert.Equal({"氏名：/Name", "数量：/Qty"}, {ExcelField(1).ExcelName & "/" & ExcelField(1).DBName, ExcelField(2).ExcelName & "/" & ExcelField(2).DBName})
    End Sub

    ' A file whose blank line ends the loading is still saved; a row without a field is saved with an
    ' empty one; a row cleared by クリア is left out.
    <Fact>
    Public Sub TheDefinitionEditorSavesARowWithoutAFieldAndLeavesOutAClearedRow()
        Dim main = Setup()
        Dim def = Path.Combine(Dir, "定義.csv")
        ' The file holds one quoted pair followed by an empty line.
        File.WriteAllText(def, """氏名："",""Name""" & vbCrLf & vbCrLf)
        Ui.OnModal(Sub(f)
                       TypeRule(f, "受注")
                       Ui.Ctl(Of RadioButton)(f, "RcvMode2").Checked = True
                       Tap(f, "OpenFileDialog_CsvOpenButtonButton")
                       Tap(f, "subCsvEdit")
                       ' The rule is cancelled, so only the definition file is checked here, not
                       ' the saved rules.
                       Ui.Click(f, "CancelButton_Renamed")
                   End Sub)
        Pick(def)
        Ui.OnModal(Sub(g)
                       Dim grid = Ui.Ctl(Of DataGridView)(g, "DataGridView1")
                       grid.Rows.Add("住所：")
                       grid.Rows.Add("数量：", "Qty")
                       ' Row 3 is the 数量 row, which Clear_Button clears, so it is not written; the
                       ' 住所 row without a field is saved with "".
                       grid.CurrentCell = grid.Rows(3).Cells(0)
                       Ui.Click(g, "Clear_Button")
                       Ui.Click(g, "CLOSE_Button")
                   End Sub)
        Ui.Answer(DialogResult.OK)
        InList(main, Sub(cl) Ui.Click(cl, "NewRuleButton"))
        Assert.Contains("定義ファイルを保存しました。", Ui.Boxes)
        Assert.Equal("""氏名："",""Name""" & vbCrLf & """住所："",""""" & vbCrLf, File.ReadAllText(def))
    End Sub

    <Fact>
    Public Sub ExportedRulesImportBackAndAnExistingNameIsSkipped()
        Dim main = Setup()
        AddRule(main, "受注", Sub(f)
                                Ui.Ctl(Of CheckBox)(f, "SendErrorMail").Checked = True
                                Ui.Ctl(Of CheckBox)(f, "SMTPAuth").Checked = True
                                Ui.Ctl(Of TextBox)(f, "SMTPPasswd").Text = "smtppw"
                            End Sub)
        Dim csv = Path.Combine(Dir, "bpp_rule.csv"), before = Saved().Single()
        ' The export's save dialog is answered with this path, and OK is queued for the box at the
        ' end.
        Pick(csv)
        Ui.Answer(DialogResult.OK)
        Ui.Run(Sub() Ui.Click(main, "mnuRuleExport"))
        Assert.Equal("受信メール設定のエクスポートが終了しました。", Ui.Boxes(1))
        ' The file is read as code page 932; its first line is the quoted column names, starting
        ' with ID and SettingName.
        Assert.StartsWith("""ID"",""SettingName""", File.ReadLines(csv, Text.Encoding.GetEncoding(932)).First())
        ' All rules are removed so the first import restores the rule; the second import meets the
        ' same name and skips it, leaving a single row.
        Sql(Path.Combine(App.UserData, "bppRule.nbs"), "DELETE FROM ConnectRule")
        For i = 1 To 2
            Pick(csv)
            Ui.Answer(DialogResult.OK)
            Ui.Run(Sub() Ui.Click(main, "mnuRuleImport"))
            Assert.Equal("受信メール設定のインポートが終了しました。", Ui.Boxes(1))
        Next
        Dim after = Saved().Single()
        ' Every column comes back (HeaderFld, never written, may come back "" for Null).
        Assert.Equal(before.Where(Function(kv) kv.Key <> "ID").Select(Function(kv) kv.Key & "=" & kv.Value.ToString()), after.Where(Function(kv) kv.Key <> "ID").Select(Function(kv) kv.Key & "=" & kv.Value.ToString()))
        ' The password survives the round trip and still decrypts to "smtppw".
        Assert.Equal("smtppw", Plain(after("SMTPPasswd")))
    End Sub

    <Fact>
    Public Sub BrowsingForTheFileBeforeChoosingTheTypeKeepsTheEditorOpen()
        Dim main = Setup()
        Dim open = False
        Ui.OnModal(Sub(f)
                       Tap(f, "OpenFileDialog_DBOpenButtonButton")
                       open = f.Visible
                       Tap(f, "CancelButton_Renamed")
                   End Sub)
        ' Browsing before a type is chosen shows a box instead of a file dialog; Cancel answers it
        ' and the editor stays open.
        Ui.Answer(DialogResult.Cancel)
        InList(main, Sub(cl) Ui.Click(cl, "NewRuleButton"))
        Assert.EndsWith("データファイル選択", Ui.Boxes(2))
        Assert.True(open)
    End Sub

    <Theory>
    <InlineData(0, "noname", "「設定名」を入力してください。")>
    <InlineData(0, "taken", "同じ設定名がすでに使用されていますので変更してください。")>
    <InlineData(1, "taken", "同じ設定名がすでに使用されていますので変更してください。")>
    <InlineData(2, "", "同じ設定名がすでに使用されていますので変更してください。")>
    <InlineData(0, "notable", "「テーブル名」を選択してください。")>
    <InlineData(0, "nofield", "「本文出力フィールド名」を選択してください。")>
    <InlineData(0, "nodef", "「データベースタグ:定義ファイル名」を選択してください。")>
    Public Sub OkRefusesAMistakeAndSavesNothing(ByVal mode As Integer, ByVal mistake As String, ByVal box As String)
        Dim main = Setup()
        ' Two rules exist so that a new name, a renamed rule or a copy can collide with one of
        ' them.
        AddRule(main, "A")
        AddRule(main, "Aのコピー")
        Ui.OnModal(Sub(f)
                       ' Only mode 0 types a whole rule; mode 1 edits Aのコピー and mode 2 copies A,
                       ' whose copy name Aのコピー is already taken.
                       If mode = 0 Then TypeRule(f, "B")
                       Select Case mistake
                           Case "noname" : Ui.Ctl(Of TextBox)(f, "SettingName").Text = ""
                           Case "taken" : Ui.Ctl(Of TextBox)(f, "SettingName").Text = "A"
                           Case "notable" : Ui.Ctl(Of ComboBox)(f, "defTableName").SelectedIndex = -1
                           Case "nofield" : Ui.Ctl(Of RadioButton)(f, "RcvMode3").Checked = True
                           Case "nodef" : Ui.Ctl(Of RadioButton)(f, "RcvMode2").Checked = True
                       End Select
                       Ui.Click(f, "Ok_Button")
                       ' After the refused OK the editor is still open, so Cancel closes it.
                       Tap(f, "CancelButton_Renamed")
                   End Sub)
        Ui.Answer(DialogResult.OK)
        InList(main, Sub(cl)
                         Choose(cl, If(mode = 1, "Aのコピー", "A"))
                         ' The mode picks the button from this array: 0 new, 1 change, 2 copy.
                         Ui.Click(cl, {"NewRuleButton", "ChangeRuleButton", "CopyRuleButton"}(mode))
                     End Sub)
        Assert.Equal(box, Ui.Boxes(2))
        ' Only the two rules made above remain, so nothing was saved.
        Assert.Equal({"A", "Aのコピー"}, Saved().Select(Function(r) r("SettingName")))
    End Sub
End Class
