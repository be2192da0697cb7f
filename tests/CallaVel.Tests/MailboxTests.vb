Imports System.IO
Imports System.Text
Imports CallaVel

Namespace Receive

    ' 保守 > メールボックス保守 (FMailDel) on the test dovecot's mailbox, with the shared setup of ReceiveTests.
    Public Class MailboxTests
        Private main As F_Calvibex

        ' Puts n mails (subjects m1..mn, body "Name: 名前n") and a POP3 rule "保守" made of the pairs given.
        Private Sub Prepare(ByVal n As Integer, ByVal ParamArray pairs As Object())
            main = Setup("CREATE TABLE T (ID INTEGER PRIMARY KEY AUTOINCREMENT)")
            ' Mails are numbered from 1, so n = 2 puts m1 and m2 with bodies "Name: 名前1" and
            ' "Name: 名前2"; the Nothing passed here contrasts with the code page 932 passed for the
            ' extra mail in TheBodyIsShownAndWrittenToATextFile.
            Put(Nothing, Enumerable.Range(1, n).Select(Function(i) Mail("m" & i, "Name: 名前" & i)).ToArray())
            ' The test's own column-value pairs come after SettingName, so Prepare(12) with no
            ' pairs makes a rule holding only its name.
            Rule(New Object() {"SettingName", "保守"}.Concat(pairs).ToArray())
            ' A second rule with ReceiveMethod 1; HeaderListShowsEveryMailOfThePop3Rule expects
            ' SelectRule to hold only "保守", so this rule must be left out of the maintenance
            ' form's list.
            Rule("SettingName", "ファイル", "ReceiveMethod", 1)
        End Sub

        ' Opens the form from the main menu, chooses the rule, lists the mails, runs act and closes the form (QUIT);
        ' returns the boxes met.
        ' act runs within the modal handler, so the form is not taken for a new box while a listing pumps messages;
        ' the boxes it opens are answered as queued; it records what it sees for the test to check afterwards.
        Private Function Maintain(ByVal act As Action(Of FMailDel)) As List(Of String)
            ' Kept outside the handler so the form can still be disposed after Ui.Run returns.
            Dim d As FMailDel = Nothing
            Ui.OnModalFirst(Sub(f)
                                d = CType(f, FMailDel)
                                d.SelectRule.SelectedItem = "保守"
                                Ui.Click(d, "ToolStripButton1")
                                Try
                                    act(d)
                                Finally
                                    d.Close()
                                End Try
                            End Sub)
            Ui.Run(Sub() Ui.Click(main, "mnuMailDel"))
            ' The boxes are copied to a list before the form is disposed, so the result holds only
            ' the boxes met while the form was open.
            Dim boxes = Ui.Boxes.ToList()
            ' A closed dialog is only hidden; disposed here so that Mono does not finalize it after GDI+ has shut down.
            Ui.Run(Sub() d.Dispose())
            Return boxes
        End Function

        Private Shared Function Listed(ByVal d As FMailDel) As String
            Return String.Join("|", d.MailHeaderList.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join(",", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Take(6).Select(Function(s) s.Text))))
        End Function

        ''' <summary>
        ''' apop and ssl choose how the rule logs in, and logged is the text expected in the last
        ''' login line for alice in dovecot.log: PLAIN, APOP when Apop is 1, and TLS on port 995.
        ''' </summary>
        <Theory>
        <InlineData(0, 0, "method=PLAIN")>
        <InlineData(1, 0, "method=APOP")>
        <InlineData(0, 1, "TLS")>
        Public Sub HeaderListShowsEveryMailOfThePop3Rule(ByVal apop As Integer, ByVal ssl As Integer, ByVal logged As String)
            Prepare(2, "Apop", apop, "POPSSL", ssl, "POP3Port", If(ssl = 1, "995", Port), "Pop3Server", If(ssl = 1, "localhost", "127.0.0.1"))
            Dim rules = "", list = ""
            Maintain(Sub(d)
                         rules = String.Join("|", d.SelectRule.Items.Cast(Of String)())
                         list = Listed(d)
                     End Sub)
            Assert.Equal("保守", rules)
            ' The expected size column is the UTF-8 byte count of each mail after its LF line ends
            ' become CRLF.
            Assert.Equal(String.Join("|", {1, 2}.Select(Function(i) i & ",Taro <taro@example.com>,m" & i & ",2024/03/05 10:00:00,text/plain," & Encoding.UTF8.GetByteCount(Mail("m" & i, "Name: 名前" & i).Replace(vbLf, vbCrLf)))), list)
            ' The log sits two folders above Box, and Last picks the most recent alice login, the
            ' one made by this listing.
            Assert.Contains(logged, File.ReadAllLines(Path.Combine(Box, "..", "..", "dovecot.log")).Last(Function(l) l.Contains("Login: user=<alice>")))
        End Sub

        ' A rule that reads new mail only lists the mails that no receive has read yet.
        <Theory>
        <InlineData(0)>
        <InlineData(1)>
        Public Sub TheListOfANewMailOnlyRuleLeavesOutTheMailsRead(ByVal ssl As Integer)
            ' mnuMailGet receives m1 and m2 first, and only then is m3 put, so the listing should
            ' hold m3 alone.
            Prepare(2, "NewMsgOnly", 1, "POPSSL", ssl, "POP3Port", If(ssl = 1, "995", Port), "Pop3Server", If(ssl = 1, "localhost", "127.0.0.1"))
            Ui.Run(Sub() Ui.Click(main, "mnuMailGet"))
            Put(Nothing, Mail("m3", "Name: 名前3"))
            Dim list = ""
            Maintain(Sub(d) list = Listed(d))
            ' Only number, sender and subject are compared, and the missing "|" proves there is a
            ' single row.
            Assert.Equal("3,Taro <taro@example.com>,m3", String.Join(",", list.Split(","c).Take(3)))
            Assert.DoesNotContain("|", list)
        End Sub

        <Theory>
        <InlineData(0)>
        <InlineData(1)>
        Public Sub TheBodyIsShownAndWrittenToATextFile(ByVal ssl As Integer)
            Prepare(1, "POPSSL", ssl, "POP3Port", If(ssl = 1, "995", Port), "Pop3Server", If(ssl = 1, "localhost", "127.0.0.1"))
            ' The second mail is stored in code page 932 with charset shift_jis and 8bit, so the
            ' shown bodies test a Shift_JIS mail beside the UTF-8 one.
            Put(Encoding.GetEncoding(932), Mail("m2", "Name: 名前2", "Content-Type: text/plain; charset=shift_jis" & vbLf & "Content-Transfer-Encoding: 8bit"))
            Dim file = Path.Combine(Work, "body.txt")
            Dim shown As New List(Of String)
            ' The next modal form, reached through mnuExportText, gets the file path typed into
            ' its editable ComboBox and is accepted.
            Ui.OnModal(Sub(s)
                           s.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                           CType(s.AcceptButton, Button).PerformClick()
                       End Sub)
            Maintain(Sub(d)
                         ' Each row in turn becomes the only selection before ToolStripButton2,
                         ' and the last line of the trimmed body is recorded.
                         For Each item As ListViewItem In d.MailHeaderList.Items
                             d.MailHeaderList.SelectedItems.Clear()
                             item.Selected = True
                             Ui.Click(d, "ToolStripButton2")
                             shown.Add(d.txtHonbun.Text.TrimEnd().Split(CChar(vbLf)).Last())
                         Next
                         d.mnuExportText.PerformClick()
                     End Sub)
            Assert.Equal({"Name: 名前1", "Name: 名前2"}, shown)
            ' The export holds the body of the mail shown last, m2.
            Assert.EndsWith("Name: 名前2", IO.File.ReadAllText(file).TrimEnd())
        End Sub

        <Fact>
        Public Sub SelectedMailsAreDeletedAndTheTrialOnlyDeletesTheFirstTen()
            ' Twelve mails leave rows beyond the tenth.
            Prepare(12)
            Dim left = ""
            Ui.Answer(DialogResult.OK)
            Dim boxes = Maintain(Sub(d)
                                     ' Row 10 is the eleventh mail; OnKeyUp is protected, so it is
                                     ' invoked by reflection to send Delete, which yields the
                                     ' refusal checked as the second box.
                                     d.MailHeaderList.Items(10).Selected = True
                                     GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d.MailHeaderList, {New KeyEventArgs(Keys.Delete)})
                                     ' Rows 0, 2 and 11 (mails 1, 3 and 12) join the still
                                     ' selected row 10; only 1 and 3 lie within the first ten, so
                                     ' "2,4,...,12" is left.
                                     For Each i In {0, 2, 11}
                                         d.MailHeaderList.Items(i).Selected = True
                                     Next
                                     Ui.Click(d, "ToolStripButton4")
                                     left = String.Join(",", d.MailHeaderList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
                                 End Sub)
            Assert.StartsWith("削除するメールが選択されていないか、11件目以降", boxes(1))
            Assert.Equal("2,4,5,6,7,8,9,10,11,12", left)
            ' 12 mails put, less the 2 deleted, leaves 10.
            Assert.Equal(10, Kept())
        End Sub

        <Fact>
        Public Sub StopEndsARunningListingAndTheIdleTimerCancels()
            ' Four mails, so the progress label passes "2/4" partway through.
            Prepare(4)
            Dim counts As New List(Of Integer)
            Maintain(Sub(d)
                         counts.Add(d.MailHeaderList.Items.Count)
                         ' BeginInvoke queues the ToolStripButton3 click so it runs from the
                         ' message loop while the listing pumps messages, not inside the
                         ' TextChanged event.
                         Dim stopper As EventHandler = Sub(o, e) If d.lblInfo.Text.EndsWith("2/4") Then d.BeginInvoke(Sub() Ui.Click(d, "ToolStripButton3"))
                         AddHandler d.lblInfo.TextChanged, stopper
                         Ui.Click(d, "ToolStripButton1")
                         RemoveHandler d.lblInfo.TextChanged, stopper
                         counts.Add(d.MailHeaderList.Items.Count)
                         ' StopFlag is reset before Timer1_Tick, a non-public handler, is invoked
                         ' twice: the expected 0 then 1 means the first tick leaves it at 0 and
                         ' the second sets it.
                         StopFlag = 0
                         Dim tick = GetType(FMailDel).GetMethod("Timer1_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                         tick.Invoke(d, {d.Timer1, EventArgs.Empty})
                         counts.Add(StopFlag)
                         tick.Invoke(d, {d.Timer1, EventArgs.Empty})
                         counts.Add(StopFlag)
                         ' Disabled so Timer1 does not tick again after act ends.
                         d.Timer1.Enabled = False
                     End Sub)
            Assert.Equal({4, 2, 0, 1}, counts)
        End Sub
    End Class

End Namespace
