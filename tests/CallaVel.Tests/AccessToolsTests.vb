Imports System.Data.Common
Imports System.IO

' ツール > ACCESSファイル新規作成 / ACCESSファイル設定 / ACCESSフィールド自動作成 on a new user's machine.
Public Class AccessToolsTests
    ''' <summary>
    ''' One file in the temp folder is shared by every test of this class. xUnit builds a new
    ''' instance for each test, so the constructor rebuilds the file before each one.
    ''' </summary>
    Private Shared ReadOnly Target As String = Path.Combine(Path.GetTempPath(), "outdb-tools.accdb")
    ''' <summary>
    ''' The main form every menu click goes to. It is started in the constructor for the wiped user.
    ''' </summary>
    Private main As CallaVel.F_Calvibex

    ' A new user and an Access file holding table A with one text field x.
    Public Sub New()
        ' NewUser first closes any main form a previous test left open and clears its default
        ' instance, so Start builds a new main form instead of reusing the old one.
        App.NewUser()
        main = App.Start()
        ' Deleting first means the file holds table A and nothing else, whatever an earlier test
        ' added or dropped.
        File.Delete(Target)
        OutDb.Sql(Target, "CREATE TABLE A (x VARCHAR(10))")
    End Sub

    ' The table's columns as the receive reads them: GetSchemaTable of SELECT * through the program's Access stand-in;
    ' with table Nothing, the user tables as GetOleDbSchemaTable lists them.
    Private Function Schema(ByVal table As String) As DataTable
        ' The connection type is looked up by name in the program's own assembly. The test
        ' therefore opens the file with the same OLE DB class and ACE provider string the program
        ' uses.
        Using cn = CType(Activator.CreateInstance(GetType(CallaVel.F_Calvibex).Assembly.GetType("System.Data.OleDb.OleDbConnection"), "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Target), DbConnection)
            cn.Open()
            ' CObj makes the call late bound, since DbConnection has no GetOleDbSchemaTable. The
            ' restrictions leave catalog, schema and name open and ask for type TABLE only, so
            ' system tables and views are left out.
            If table Is Nothing Then Return CObj(cn).GetOleDbSchemaTable(New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d"), New Object() {Nothing, Nothing, Nothing, "TABLE"})
            Dim cm = cn.CreateCommand()
            ' The reader is opened only for its schema; no row is read.
            cm.CommandText = "SELECT * FROM [" & table & "]"
            Using rd = cm.ExecuteReader()
                Return rd.GetSchemaTable()
            End Using
        End Using
    End Function

    Private Function Names(ByVal table As String) As String()
        ' Column 2 of the tables list holds the table name, and column 0 of a reader's schema
        ' table holds the column name. So Names(Nothing) gives the table names, and Names("B")
        ' gives B's columns in file order.
        Return Schema(table).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(If(table Is Nothing, 2, 0)))).ToArray()
    End Function

    ' ACCESSファイル設定 from the main menu with Target chosen through 参照, then steps; the handlers queued before answer
    ' the boxes that steps open.
    Private Sub Edit(ByVal steps As Action(Of Form))
        ' Both handlers go to the front of the queue, the later one ahead. The settings form's
        ' script is met first, then Choose answers the file dialog that its 参照 click opens. Boxes
        ' a test answered before calling Edit come after both.
        Ui.OnModalFirst(OutDb.Choose(Target))
        Ui.OnModalFirst(Sub(f)
                         Ui.Click(f, "OpenFileDialog_OpenButton")
                         steps(f)
                         Ui.Click(f, "Command_Ok")
                     End Sub)
        Ui.Run(Sub() Ui.Click(main, "mnuAccdbSet"))
    End Sub

    <Fact>
    Public Sub NewFileIsMadeWithItsFirstTableAndOpenedForSettings()
        ' Filled inside the settings form's handler while the menu click is still running, and
        ' read after Run returns.
        Dim opened = ""
        ' The constructor already made Target, and making a file that exists is refused (see the
        ' last test but one), so it is removed here.
        File.Delete(Target)
        ' Handlers are met in queue order: this creation form first, then the save dialog its
        ' first button opens, then the settings form that making the file opens.
        Ui.OnModal(Sub(f)
                    Ui.Click(f, "SaveFileDialog_OpenButton")
                    Ui.Ctl(Of TextBox)(f, "AccessTableName").Text = "Orders"
                    Ui.Click(f, "MakeAccessFile")
                End Sub)
        Ui.OnModal(OutDb.Choose(Target))
        Ui.OnModal(Sub(f)
                       opened = Ui.Ctl(Of TextBox)(f, "AccessFile").Text & "|" & Ui.Ctl(Of ComboBox)(f, "AccessTable").Text
                       Ui.Click(f, "Command_Ok")
                   End Sub)
        Ui.Run(Sub() Ui.Click(main, "mnuAccdbFile"))
        ' The settings form comes up already pointing at the new file and its first table.
        Assert.Equal(Target & "|Orders", opened)
        ' Orders is the only table, because the file holding A was deleted above.
        Assert.Equal({"Orders"}, Names(Nothing))
    End Sub

    <Fact>
    Public Sub TablesAndFieldsAreAddedAndDropped()
        Dim tables = "", fields = ""
        ' The two OKs answer the notices for the table added and the table dropped, in that order.
        Ui.Answer(DialogResult.OK, DialogResult.OK)
        Edit(Sub(f)
                 Dim table = Ui.Ctl(Of ComboBox)(f, "AccessTable"), list = Ui.Ctl(Of ListBox)(f, "FldList")
                 Assert.Equal({"A"}, table.Items.Cast(Of String))
                 ' Typing a name the file lacks and pressing AddTable creates B. Its field list
                 ' then starts with default fields, CustomerName among them.
                 table.Text = "B"
                 Ui.Click(f, "AddTable")
                 Ui.Click(f, "AddFld")
                 Ui.Ctl(Of TextBox)(f, "FldName").Text = "Note"
                 Ui.Ctl(Of ComboBox)(f, "FldType").SelectedItem = "メモ型"
                 Ui.Click(f, "addField")
                 list.SelectedItem = "CustomerName"
                 Ui.Click(f, "delField")
                 fields = String.Join(",", list.Items.Cast(Of String))
                 ' Dropping A while B exists leaves B as the only entry in the combo and the only
                 ' table in the file.
                 table.Text = "A"
                 Ui.Click(f, "DelTable")
                 tables = String.Join(",", table.Items.Cast(Of String))
             End Sub)
        ' Boxes records every modal met, forms included. The first two records are the settings
        ' form and its file dialog, so only the two notices follow.
        Assert.Equal({"テーブルを作成しました。", "テーブルを削除しました。"}, Ui.Boxes.Skip(2))
        Assert.Equal("B", tables)
        ' ID, SendCheck and MailAddress are kept from the defaults, and Note is appended after
        ' them.
        Assert.Equal("ID,SendCheck,MailAddress,Note", fields)
        Assert.Equal({"B"}, Names(Nothing))
        Assert.Equal({"ID", "SendCheck", "MailAddress", "Note"}, Names("B"))
    End Sub

    <Theory>
    <InlineData("テキスト型", "40", 202, 40)>
    <InlineData("メモ型", "", 203, 536870910)>
    <InlineData("数値型", "", 3, 4)>
    <InlineData("日付/時刻型", "", 7, 8)>
    <InlineData("通貨型", "", 6, 8)>
    <InlineData("Yes/No型", "", 11, 2)>
    <InlineData("オートナンバー", "", 3, 4)>
    Public Sub EachFieldTypeIsReadBackAsTheReceiveReadsIt(ByVal type As String, ByVal size As String, ByVal code As Integer, ByVal columnSize As Integer)
        Edit(Sub(f)
                 ' Each case adds field F to A, after its text field x. FldSize is empty for every
                 ' type but text.
                 Ui.Ctl(Of ComboBox)(f, "AccessTable").SelectedItem = "A"
                 Ui.Ctl(Of TextBox)(f, "FldName").Text = "F"
                 Ui.Ctl(Of ComboBox)(f, "FldType").SelectedItem = type
                 Ui.Ctl(Of TextBox)(f, "FldSize").Text = size
                 Ui.Click(f, "addField")
             End Sub)
        ' Row 0 is x from the constructor, so row 1 is the added field.
        Dim column = Schema("A").Rows(1)
        ' オートナンバー reads back with the same provider type and size as 数値型, 3 and 4. Only
        ' IsAutoIncrement tells the two apart.
        Assert.Equal({"F", code, columnSize, type = "オートナンバー"}, {column("ColumnName"), column("ProviderType"), column("ColumnSize"), column("IsAutoIncrement")})
    End Sub

    <Fact>
    Public Sub AddingAFieldRefusesNoFileNoTableAndNoName()
        ' No chooser is queued, so AccessFile starts empty. Each click comes after one more
        ' missing piece is supplied (file, then table), and each refusal opens one box.
        Ui.OnModal(Sub(f)
                    Ui.Click(f, "addField")
                    Ui.Ctl(Of TextBox)(f, "AccessFile").Text = Target
                    Ui.Click(f, "addField")
                    Ui.Ctl(Of ComboBox)(f, "AccessTable").Text = "A"
                    Ui.Click(f, "addField")
                    Ui.Click(f, "Command_Ok")
                End Sub)
        Ui.Answer(DialogResult.OK, DialogResult.OK, DialogResult.OK)
        Ui.Run(Sub() Ui.Click(main, "mnuAccdbSet"))
        ' Skip(1) passes the settings form's own record. The refusals come in the order the pieces
        ' went missing.
        Assert.Equal({"ファイル名を指定してください。", "テーブル名が指定されていません", "追加するフィールド名が指定されていません"}, Ui.Boxes.Skip(1))
    End Sub

    <Theory>
    <InlineData(vbCrLf)>
    <InlineData(vbLf)>
    Public Sub FieldsAreMadeFromTheLabelsOfASampleMail(ByVal lineEnd As String)
        ' The mail has headers, a blank line and then body lines: two carry a label and a colon,
        ' one has none. The Theory writes it once with CRLF and once with bare LF endings.
        Dim eml = Path.Combine(Path.GetTempPath(), "outdb-sample.eml")
        File.WriteAllText(eml, String.Join(lineEnd, "From: a@example.com", "Subject: order", "Content-Type: text/plain; charset=us-ascii", "",
                                           "Name: Taro", "E-Mail: taro@example.com", "no label here", ""))
        Ui.OnModal(Sub(f)
                    Ui.Click(f, "OpenFileDialog_OpenButton")
                    Ui.Ctl(Of ComboBox)(f, "TargetTable").SelectedItem = "A"
                    Ui.Click(f, "OpenFileDialog2_OpenButton")
                    Ui.Ctl(Of ComboBox)(f, "SplitMark").SelectedIndex = 0
                    Ui.Click(f, "addField")
                    Ui.Click(f, "Command_Ok")
                End Sub)
        ' Queue order: the tool form, then the Access file chooser for OpenFileDialog_OpenButton,
        ' then the mail chooser for OpenFileDialog2_OpenButton.
        Ui.OnModal(OutDb.Choose(Target))
        Ui.OnModal(OutDb.Choose(eml))
        Ui.Answer(DialogResult.OK)
        Ui.Run(Sub() Ui.Click(main, "mnuAddField"))
        Assert.Equal("データベースにフィールドを追加しました。", Ui.Boxes.Last())
        ' Only body labels become fields. From, Subject and Content-Type above the blank line do
        ' not, and the line without a label adds nothing. The hyphen in E-Mail becomes an
        ' underscore, and each new field is text 255 after the existing x, text 10.
        Assert.Equal({"x|202|10", "Name|202|255", "E_Mail|202|255"}, Schema("A").Rows.Cast(Of DataRow).Select(Function(r) r("ColumnName") & "|" & r("ProviderType") & "|" & r("ColumnSize")))
    End Sub

    <Fact>
    Public Sub AFileThatExistsIsNotMadeAgainNorOpenedForSettings()
        Ui.OnModal(Sub(f)
                    ' Typing the existing Target's path in directly means no save dialog is
                    ' opened.
                    Ui.Ctl(Of Control)(f, "AccessFileName").Text = Target
                    Ui.Ctl(Of TextBox)(f, "AccessTableName").Text = "Orders"
                    Ui.Click(f, "MakeAccessFile")
                    Ui.Click(f, "AccessMakeCancel")
                End Sub)
        Ui.Answer(DialogResult.OK)
        Ui.Run(Sub() Ui.Click(main, "mnuAccdbFile"))
        ' There is exactly one record after the creation form's: the error, with no settings form
        ' after it.
        Assert.Equal({"Accessファイル作成時にエラーが発生しました"}, Ui.Boxes.Skip(1))
        ' The file still holds only A, so nothing was written to it.
        Assert.Equal({"A"}, Names(Nothing))
    End Sub

    <Fact>
    Public Sub AddingATableWithoutAFileIsReported()
        Ui.OnModal(Sub(f)
                    ' No file is chosen, so AccessFile is empty when AddTable is pressed. The
                    ' failure comes back as one error box.
                    Ui.Ctl(Of ComboBox)(f, "AccessTable").Text = "B"
                    Ui.Click(f, "AddTable")
                    Ui.Click(f, "Command_Ok")
                End Sub)
        Ui.Answer(DialogResult.OK)
        Ui.Run(Sub() Ui.Click(main, "mnuAccdbSet"))
        Assert.Equal({"テーブル作成でエラーが発生しました"}, Ui.Boxes.Skip(1))
    End Sub
End Class
