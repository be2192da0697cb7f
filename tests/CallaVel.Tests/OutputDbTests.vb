Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite

' ファイル > データベース出力閲覧 (FLookDbMnu and the forms it opens) on a rule that writes into an Access table.
Public Class OutputDbTests
    ''' <summary>
    ''' Each test gets a new instance, so the constructor deletes this file and rebuilds it, and
    ''' every test starts from the same five rows.
    ''' </summary>
    Private Shared ReadOnly Target As String = Path.Combine(Path.GetTempPath(), "outdb-target.accdb")
    ''' <summary>
    ''' The main form that App.Start returns; Open clicks its menu item to reach the forms under
    ''' test.
    ''' </summary>
    Private main As CallaVel.F_Calvibex

    ' A new user whose rule "out" writes into Orders of an Access file holding five rows.
    Public Sub New()
        App.NewUser()
        main = App.Start()
        ' The file is deleted before the CREATE TABLE below, because an Orders table left by an
        ' earlier test would make that statement fail.
        File.Delete(Target)
        ' The rows are chosen for the tests: ID 1 has the padded name ' a ' for the trim and CSV
        ' tests, IDs 2 to 4 share 'b' for the duplicate view, and Sent is 1 on IDs 1, 3 and 5 for
        ' the Yes/No view.
        OutDb.Sql(Target, "CREATE TABLE Orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name VARCHAR(50), Sent BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0)",
               "INSERT INTO Orders (Name, Sent) VALUES (' a ', 1), ('b', 0), ('b', 1), ('b', 0), ('c', 1)")
        ' Registers a rule named 'out' in the user's rule file, pointing at Orders in Target, so
        ' that the menu's TargetSetting list has an entry to choose.
        OutDb.Sql(CallaVel.Module_Main.defNbitFile.Replace("\", "/"), "INSERT INTO ConnectRule (SettingName, dbFileType, FileName, TableName) VALUES ('out', 1, '" & Target & "', 'Orders')")
    End Sub

    ' Opens the menu from the main form, chooses the rule, its table and the field as a user does, runs act on it and
    ' closes it; the handlers queued before answer what act opens.
    Private Sub Open(ByVal field As String, ByVal act As Action(Of Form))
        ' The handler receives the menu form m. The menu is still open while act runs, so act can
        ' read its lists or click its buttons.
        Ui.OnModalFirst(Sub(m)
                          Ui.Ctl(Of ComboBox)(m, "TargetSetting").SelectedItem = "out"
                          Ui.Ctl(Of ComboBox)(m, "TargetTable").SelectedIndex = 0
                          Dim fields = Ui.Ctl(Of ComboBox)(m, "TargetField")
                          ' The field list is dropped down and closed before the field is chosen,
                          ' in the order a user's clicks take.
                          fields.DroppedDown = True
                          fields.DroppedDown = False
                          fields.SelectedItem = field
                          act(m)
                          ' Cancel closes the menu after act, which is why the first test can
                          ' assert that no FLookDbMnu form is left open.
                          Ui.Click(m, "Cancel")
                      End Sub)
        Ui.Run(Sub() Ui.Click(main, "mnuLookdb"))
    End Sub

    ''' <summary>
    ''' Returns the IDs left in Orders as an ascending list such as '1,3,4,5'. group_concat over no
    ''' rows gives NULL, which Query returns as '', so an emptied table compares equal to ''.
    ''' </summary>
    Private Function Ids() As String
        Return OutDb.Query(Target, "SELECT group_concat(ID) FROM (SELECT ID FROM Orders ORDER BY ID)")
    End Function

    ' Deletes the grid's current row, its cell being edited (clicked a second time), then the bottom row, then all the form
    ' shows, each confirmed; the grid then shows the IDs left, a data row current after the bottom one went.
    Private Sub DeleteOneThenAll(ByVal f As Form, ByVal one As String, ByVal gridRows As Integer, ByVal idsAfterOne As String, ByVal shownAfterOne As String)
        ' one is the name of the form's single-row delete item. gridRows is the number of data
        ' rows expected at the start. idsAfterOne and shownAfterOne are the table and the grid
        ' after the current row goes.
        Dim grid = Ui.Ctl(Of DataGridView)(f, "DataGridView1")
        ' Lists the grid's IDs in display order and skips the placeholder new row, so the value
        ' can be compared with Ids() text.
        Dim shown = Function() String.Join(",", grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells("ID").Value))
        Assert.Equal(gridRows, grid.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        ' The current cell is put into edit mode so that the first delete runs while a cell is
        ' being edited.
        grid.BeginEdit(False)
        Ui.Click(f, one)
        Assert.Equal(idsAfterOne, Ids())
        Assert.Equal(shownAfterOne, shown())
        ' bottom is the last ID the grid shows; for '1,3,4,5' it is '5'.
        Dim bottom = shownAfterOne.Split(","c).Last()
        ' Moves to the last data row: its index is the count of data rows minus one, which keeps
        ' the placeholder new row out of it.
        grid.CurrentCell = grid.Rows(grid.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow) - 1).Cells("ID")
        Ui.Click(f, one)
        ' The table must lose only the bottom ID; with idsAfterOne '1,3,4,5' and bottom '5' the
        ' result is '1,3,4'.
        Assert.Equal(String.Join(",", idsAfterOne.Split(","c).Where(Function(i) i <> bottom)), Ids())
        ' Drops the bottom ID and its comma from the end: '1,3,4,5' has length 7, and 7 - 1 - 1 =
        ' 5 characters gives '1,3,4'.
        Assert.Equal(shownAfterOne.Substring(0, shownAfterOne.Length - bottom.Length - 1), shown())
        ' After the bottom row is removed, the current row must be the new last data row, not the
        ' placeholder row.
        Assert.Equal(shown().Split(","c).Last(), CStr(grid.CurrentRow.Cells("ID").Value))
        Ui.Click(f, "mnuAllDel")
        Assert.Equal("全てのデータを削除しました。", Ui.Boxes.Last())
        ' Delete-all leaves the grid with no data rows.
        Assert.Equal("", shown())
        ' Closes the grid form so that the menu's Cancel can run next.
        Ui.Click(f, "mnuExit")
    End Sub

    <Fact>
    Public Sub MenuListsRulesAndShowsTheTableAndFieldsOfTheChosenOne()
        Open("Sent", Sub(m)
                         ' The chosen rule's file holds a single table, and info1 shows that
                         ' file's path.
                         Assert.Equal({"Orders"}, Ui.Ctl(Of ComboBox)(m, "TargetTable").Items.Cast(Of String))
                         Assert.Equal(Target, Ui.Ctl(Of Label)(m, "info1").Text)
                         Assert.Equal({"ID", "Name", "Sent"}, Ui.Ctl(Of ComboBox)(m, "TargetField").Items.Cast(Of String))
                     End Sub)
        ' The menu has closed after Cancel.
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) f.Name = "FLookDbMnu")
    End Sub

    <Fact>
    Public Sub AllRowsAreShownAndTheSelectedRowThenAllRowsAreDeleted()
        Ui.OnModal(Sub(f)
                    Dim grid = Ui.Ctl(Of DataGridView)(f, "DataGridView1")
                    ' Row index 1 holds ID 2, so the single delete leaves '1,3,4,5'.
                    grid.CurrentCell = grid.Rows(1).Cells(0)
                    DeleteOneThenAll(f, "mnuDelete", 5, "1,3,4,5", "1,3,4,5")
                End Sub)
        ' One OK is queued, in order, for each box that the deletes in DeleteOneThenAll raise.
        Ui.Answer(DialogResult.OK, DialogResult.OK, DialogResult.OK, DialogResult.OK)
        ' An empty field name chooses no field; LookDb shows the whole table.
        Open("", Sub(m) Ui.Click(m, "LookDb"))
        Assert.Equal("", Ids())
    End Sub

    <Fact>
    Public Sub AllRowsAreShownAgainWhenOpenedASecondTime()
        ' One grid handler is queued for each LookDb click. The second opening must again count
        ' all five rows.
        For i = 1 To 2
            Ui.OnModal(Sub(f)
                        Assert.Equal(5, Ui.Ctl(Of DataGridView)(f, "DataGridView1").Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
                        Ui.Click(f, "mnuExit")
                    End Sub)
        Next
        Open("", Sub(m)
                     Ui.Click(m, "LookDb")
                     Ui.Click(m, "LookDb")
                 End Sub)
    End Sub

    <Fact>
    Public Sub DuplicateRowsOfTheFieldAreShownAndDeleted()
        ' Three 'b' rows are shown: the current row ID 2 goes first, leaving '3,4' shown, and then
        ' the bottom row 4 goes.
        Ui.OnModal(Sub(f) DeleteOneThenAll(f, "mnuDel", 3, "1,3,4,5", "3,4"))
        Ui.Answer(DialogResult.OK, DialogResult.OK, DialogResult.OK, DialogResult.OK)
        Open("Name", Sub(m) Ui.Click(m, "DupliRecord"))
        ' Delete-all takes the rows whose value is still duplicated in the table: 3 is the only "b" left.
        Assert.Equal("1,3,5", Ids())
    End Sub

    <Fact>
    Public Sub TrueRowsOfAYesNoFieldAreShownAndDeleted()
        ' The Sent view shows IDs 1, 3 and 5. The current row ID 1 goes first, leaving '3,5', then
        ' the bottom 5 goes, and delete-all removes 3, so 2 and 4 remain.
        Ui.OnModal(Sub(f) DeleteOneThenAll(f, "mnuDel", 3, "2,3,4,5", "3,5"))
        Ui.Answer(DialogResult.OK, DialogResult.OK, DialogResult.OK, DialogResult.OK)
        Open("Sent", Sub(m) Ui.Click(m, "TrueRecord"))
        Assert.Equal("2,4", Ids())
    End Sub

    <Fact>
    Public Sub TrueRowsRefuseAFieldThatIsNotYesNo()
        Ui.Answer(DialogResult.OK)
        Open("Name", Sub(m) Ui.Click(m, "TrueRecord"))
        ' Only the boxes after the first are compared; the refusal must be the only one among
        ' them.
        Assert.Equal({"Yes/No型フィールドを選択してください。"}, Ui.Boxes.Skip(1))
    End Sub

    <Fact>
    Public Sub TheTableIsExportedToCsv()
        Dim csv = Path.Combine(Path.GetTempPath(), "outdb.csv")
        File.Delete(csv)
        ' The save dialog is answered with the CSV path, and the queued OK answers the box shown
        ' after the export.
        Ui.OnModal(OutDb.Choose(csv))
        Ui.Answer(DialogResult.OK)
        Open("", Sub(m) Ui.Click(m, "CsvExport"))
        ' The export has a header row, writes Yes/No values as True and False, keeps the spaces of
        ' ' a ', and is read back in code page 932.
        Assert.Equal("ID,Name,Sent|1, a ,True|2,b,False", String.Join("|", File.ReadAllLines(csv, Encoding.GetEncoding(932)).Take(3)))
    End Sub

    <Fact>
    Public Sub ValuesWithCommasOrQuotesAreQuotedInTheCsv()
        Dim csv = Path.Combine(Path.GetTempPath(), "outdb.csv")
        File.Delete(csv)
        ' The SQL doubles the quote, so ID 3 stores say "hi" with plain quotes.
        OutDb.Sql(Target, "UPDATE Orders SET Name = 'Yamada, Taro' WHERE ID = 2", "UPDATE Orders SET Name = 'say ""hi""' WHERE ID = 3")
        Ui.OnModal(OutDb.Choose(csv))
        Ui.Answer(DialogResult.OK)
        Open("", Sub(m) Ui.Click(m, "CsvExport"))
        ' Rows 2 and 3 after the header: a value holding a comma is wrapped in quotes, and a quote
        ' inside a value is doubled and wrapped.
        Assert.Equal("2,""Yamada, Taro"",False|3,""say """"hi"""""",True", String.Join("|", File.ReadAllLines(csv, Encoding.GetEncoding(932)).Skip(2).Take(2)))
    End Sub

    <Fact>
    Public Sub SpacesAreTrimmedFromTheField()
        Ui.Answer(DialogResult.OK)
        Open("Name", Sub(m) Ui.Click(m, "DataTrim"))
        ' DataTrim on Name turns row 1's ' a ' into 'a'.
        Assert.Equal("a", OutDb.Query(Target, "SELECT Name FROM Orders WHERE ID = 1"))
    End Sub
End Class

' The target files as SQLite sees them (the Access stand-in's storage), and the file dialogs answered as a user does.
Friend Module OutDb
    ''' <summary>
    ''' Runs each statement in the given order on one connection. SQLite creates the file if it does
    ''' not exist, which is how the constructor makes Target.
    ''' </summary>
    Public Sub Sql(ByVal file As String, ByVal ParamArray texts As String())
        Using cn As New SqliteConnection("Data Source=" & file)
            cn.Open()
            For Each t In texts
                Using c As New SqliteCommand(t, cn)
                    c.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row as text. No row (Nothing) and a NULL (DBNull) both
    ''' come back as ''.
    ''' </summary>
    Public Function Query(ByVal file As String, ByVal text As String) As String
        Using cn As New SqliteConnection("Data Source=" & file)
            cn.Open()
            Using c As New SqliteCommand(text, cn)
                Return If(c.ExecuteScalar(), "").ToString()
            End Using
        End Using
    End Function

    ' Types the path into Mono's file dialog and presses its Open/Save button.
    Public Function Choose(ByVal file As String) As Action(Of Form)
        Return Sub(f)
                   ' The path box is taken to be the first control whose exact type is ComboBox
                   ' and whose text can be edited. The dialog's AcceptButton then confirms the
                   ' path.
                   f.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   CType(f.AcceptButton, Button).PerformClick()
               End Sub
    End Function
End Module
