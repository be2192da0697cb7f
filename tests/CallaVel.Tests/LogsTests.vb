Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Mono.Data.Sqlite

' The three log windows opened from the main form's ファイル menu, and the purge
' at every start. Logs are written by the program's own log writers; the purge's dates are then set in
' the stand-in's storage (SQLite, dates as 'yyyy/MM/dd HH:mm:ss' text).
Public Class LogsTests
    ''' <summary>Runs SQL on the log file the program uses; returns the rows as "a,b|c,d".</summary>
    Friend Shared Function Sql(ByVal text As String) As String
        Using cn As New SqliteConnection("Data Source=" & logFileName.Replace("\", "/")), cmd = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = text
            Dim found As New List(Of String)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    found.Add(String.Join(",", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r.GetValue(i)))))
                End While
            End Using
            Return String.Join("|", found)
        End Using
    End Function

    ''' <summary>Writes one row of each log through the program's writers; `key` marks the account, the subjects and MailNo.</summary>
    Friend Shared Sub Seed(ByVal key As Integer, Optional ByVal headerDate As String = "2024/03/05 10:00:00")
        ReDim rtnInfo(1)
        rtnInfo(1).Account = "user" & key
        rtnInfo(1).subject = "件名" & key
        Assert.Equal(0, addEventLogStart(1))
        strHeaderSubject = "件名" & key : strHeaderFrom = "taro@example.com" : strHeaderTo = "orders@example.com"
        tmpHeader = "Subject: 件名" & key & vbCrLf & "Date: Tue, 05 Mar 2024 10:00:00 +0900"
        TmpMessage = tmpHeader & vbCrLf & vbCrLf & "本文" & key
        Assert.Equal(0, addMailLog(CShort(-104 - key)))
        lngMailNo = key : strErrorCode = "" : strHeaderDate = headerDate : strHeaderType = "text/plain" : strHeaderMessageID = "<" & key & "@example.com>"
        Assert.Equal(0, addReceiveMailLog(100 * key))
    End Sub

    ''' <summary>
    ''' Clicks the main form's menu item and runs `body` on the form it opens (modal or not), then closes
    ''' that form; the modal boxes that follow are answered in order.
    ''' </summary>
    Friend Shared Sub Open(ByVal main As CallaVel.F_Calvibex, ByVal menu As String, ByVal modal As Boolean, ByVal body As Action(Of Form), ByVal ParamArray boxes As Action(Of Form)())
        Dim failure As Exception = Nothing
        Dim script = Sub(f As Form)
                         Try
                             body(f)
                         Catch ex As Exception
                             failure = ex
                         End Try
                         f.Close()
                     End Sub
        If modal Then Ui.OnModal(script)
        For Each b In boxes
            Ui.OnModal(b)
        Next
        Try
            Ui.Run(Sub()
                       Ui.Click(main, menu)
                       If Not modal Then script(Application.OpenForms.Cast(Of Form)().Last())
                   End Sub)
        Finally
            If failure IsNot Nothing Then Throw New Exception("in the form opened by " & menu & "; boxes: " & String.Join(" | ", Ui.Boxes), failure)
        End Try
    End Sub

    ''' <summary>Answers Mono's save dialog with the file name typed in and its save button.</summary>
    Friend Shared Function SaveAs(ByVal file As String) As Action(Of Form)
        Return Sub(f)
                   Dim name = f.Controls.Cast(Of Control)().OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType() Is GetType(ComboBox))
                   name.Text = file
                   CType(f.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    <Theory>
    <InlineData("mnuEventLog", "eventLog", "Account", True, True)>
    <InlineData("mnuErrLog", "errorLog", "subject", True, True)>
    <InlineData("mnuReceiveLog", "receiveLog", "HeaderSubject", False, False)>
    Public Sub ALogIsShownDeletedByMenuAndRowHeaderExportedAndEmptied(ByVal menu As String, ByVal table As String, ByVal key As String, ByVal modal As Boolean, ByVal warns As Boolean)
        App.NewUser()
        Dim main = App.Start()
        For i = 1 To 3
            Seed(i)
        Next
        Dim csv = Path.Combine(strAppDataPath.Replace("\", "/"), table & ".csv")
        Dim shown As List(Of String) = Nothing, states As New List(Of String), exported As String = Nothing
        Dim ok As Action(Of Form) = Sub(b) b.DialogResult = DialogResult.OK
        Dim boxes As New List(Of Action(Of Form)) From {Sub(b) b.DialogResult = DialogResult.Cancel, ok, ok}
        If warns Then boxes.Add(ok)
        boxes.AddRange({SaveAs(csv), ok, ok, ok})
        Dim grid As DataGridView = Nothing
        Dim listed = Function() grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(key).Value)).ToList()
        Dim state = Sub() states.Add(String.Join("|", listed().OrderBy(Function(x) x)) & " = " & Sql("SELECT " & key & " FROM " & table & " ORDER BY 1"))
        ' Opened twice: a window opened again shows the rows too.
        Open(main, menu, modal, Sub(f)
                                    grid = Ui.Ctl(Of DataGridView)(f, "DataGridView1")
                                    shown = listed()
                                End Sub)
        Open(main, menu, modal, Sub(f)
                                    grid = Ui.Ctl(Of DataGridView)(f, "DataGridView1")
                                    Assert.Equal(shown, listed())
                                    ' The first row: kept on Cancel, deleted on OK; then the next one by its row header and the Delete key.
                                    grid.CurrentCell = grid.Rows(0).Cells(key)
                                    Ui.Click(f, "mnuDelete")
                                    state()
                                    Ui.Click(f, "mnuDelete")
                                    state()
                                    grid.CurrentCell = grid.Rows(0).Cells(key)
                                    grid.Rows(0).Selected = True
                                    grid.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(Keys.Delete)})
                                    state()
                                    Ui.Click(f, "mnuCsvExport")
                                    exported = File.ReadAllText(csv, Encoding.GetEncoding("shift-jis"))
                                    Ui.Click(f, "mnuAllDel")
                                End Sub, boxes.ToArray())
        If table = "eventLog" Then Assert.Equal({"user3", "user2", "user1"}, shown)
        Assert.Equal(Enumerable.Range(0, 3).Select(Function(i) String.Join("|", shown.Skip(i).OrderBy(Function(x) x))).Select(Function(x) x & " = " & x), states)
        Assert.Contains(key, exported.Split(ControlChars.Cr)(0))
        Assert.Contains(shown(2), exported)
        Assert.DoesNotContain(shown(1), exported)
        Assert.Equal("", Sql("SELECT * FROM " & table))
        Assert.EndsWith("を全て削除しました。", Ui.Boxes.Last())
    End Sub

    ' A cell clicked a second time is being edited: the row deleted then leaves the grid as it left the file.
    ' The bottom row deleted next leaves a data row current, and all the rest go after it; the emptied window can be resized.
    <Theory>
    <InlineData("mnuEventLog", "eventLog", "Account", True)>
    <InlineData("mnuErrLog", "errorLog", "subject", True)>
    <InlineData("mnuReceiveLog", "receiveLog", "HeaderSubject", False)>
    Public Sub TheRowOfACellBeingEditedThenTheBottomRowThenAllAreDeleted(ByVal menu As String, ByVal table As String, ByVal key As String, ByVal modal As Boolean)
        App.NewUser()
        Dim main = App.Start()
        For i = 1 To 3
            Seed(i)
        Next
        Dim shown As String = Nothing, fileAfter As String = Nothing, top As String = Nothing, afterBottom As String = Nothing, left As Integer = -1
        Dim ok As Action(Of Form) = Sub(b) b.DialogResult = DialogResult.OK
        Open(main, menu, modal, Sub(f)
                                    Dim grid = Ui.Ctl(Of DataGridView)(f, "DataGridView1")
                                    Dim listed = Function() String.Join("|", grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(key).Value)).OrderBy(Function(x) x))
                                    grid.CurrentCell = grid.Rows(1).Cells(key)
                                    grid.BeginEdit(False)
                                    Ui.Click(f, "mnuDelete")
                                    shown = listed()
                                    fileAfter = Sql("SELECT " & key & " FROM " & table & " ORDER BY 1")
                                    top = CStr(grid.Rows(0).Cells(key).Value)
                                    grid.CurrentCell = grid.Rows(1).Cells(key)
                                    Ui.Click(f, "mnuDelete")
                                    Assert.Equal(top, CStr(grid.CurrentRow.Cells(key).Value))
                                    afterBottom = listed() & " = " & Sql("SELECT " & key & " FROM " & table & " ORDER BY 1")
                                    Ui.Click(f, "mnuAllDel")
                                    left = grid.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow)
                                    ' The user then resizes the emptied window.
                                    f.GetType().GetMethod("OnResizeEnd", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
                                End Sub, ok, ok, ok, ok)
        Assert.Equal(fileAfter, shown)
        Assert.Equal(top & " = " & top, afterBottom)
        Assert.EndsWith("を全て削除しました。", Ui.Boxes.Last())
        Assert.Equal(0, left)
        Assert.Equal("", Sql("SELECT * FROM " & table))
    End Sub

    <Fact>
    Public Sub AnErrorRowShowsItsHeaderBodyAndGuideAndHelpIsOffered()
        App.NewUser()
        Dim main = App.Start()
        Seed(2)
        Dim texts As String = Nothing
        Open(main, "mnuErrLog", True, Sub(f)
                                          Dim grid = Ui.Ctl(Of DataGridView)(f, "DataGridView1")
                                          grid.CurrentCell = grid.Rows(0).Cells("subject")
                                          grid.GetType().GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(3, 0)})
                                          texts = Ui.Ctl(Of RichTextBox)(f, "MailHeader").Text & "|" & Ui.Ctl(Of RichTextBox)(f, "MailBody").Text & "|" & Ui.Ctl(Of TextBox)(f, "ErrorGuide").Text
                                          Ui.Click(f, "mnuHelp")
                                      End Sub, Sub(b) b.DialogResult = DialogResult.OK)
        Assert.Equal("Subject: 件名2" & vbLf & "Date: Tue, 05 Mar 2024 10:00:00 +0900|本文2|受信メールの項目名がデータベースのサブテーブル(1)のフィールド名と一つも一致していません。サブテーブル(1)の設定に誤りがないかも確認してください。", texts.Replace(vbCr, ""))
        ' No help file ships beside the program.
        Assert.Equal("ヘルプファイルが見つからないため開くことができません。", Ui.Boxes.Last())
    End Sub

    ' Retention of 5 days for the event log, 10 for the receive log, 20 for the error log: at the next start
    ' the row dated at each limit goes into the dated CSV of the shared folder and out of its table, the
    ' row a second later stays.
    <Fact>
    Public Sub TheStartPurgesRowsAtTheLimitIntoDatedCsvFilesAndKeepsTheRest()
        App.NewUser()
        App.Start()
        ClassRegistry.setLogSave(5, 10, 20)
        Dim limit = Function(days As Integer, later As Integer) Date.Today.AddDays(-days).AddSeconds(later)
        Seed(1, CStr(limit(10, 0)))
        Seed(2, CStr(limit(10, 1)))
        Dim stamp = Function(days As Integer, later As Integer) limit(days, later).ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Sql("UPDATE eventLog SET Date = CASE Account WHEN 'user1' THEN '" & stamp(5, 0) & "' ELSE '" & stamp(5, 1) & "' END")
        Sql("UPDATE errorLog SET Date = CASE subject WHEN '件名1' THEN '" & stamp(20, 0) & "' ELSE '" & stamp(20, 1) & "' END")
        App.Close()
        App.Start()
        For Each t In {"eventLog,Account,user", "receiveLog,HeaderSubject,件名", "errorLog,subject,件名"}.Select(Function(x) x.Split(","c))
            Assert.Equal(t(2) & "2", Sql("SELECT " & t(1) & " FROM " & t(0)))
            Dim csv = File.ReadAllText(Path.Combine(strCommonAppDataPath.Replace("\", "/"), t(0) & Date.Today.ToString("yyyyMMdd") & ".csv"), Encoding.GetEncoding("shift-jis"))
            Assert.Contains(t(2) & "1", csv)
            Assert.DoesNotContain(t(2) & "2", csv)
        Next
    End Sub
End Class
