''' <summary>
''' Lets the user pick a POP3 receive setting stored in a database, connect, list message headers,
''' read a chosen body, export it as text and delete selected messages from the server. Choosing a
''' setting in SelectRule loads its fields into on-form controls and global flags. getHeaderList
''' then reads those controls back through setMailHeaderList to connect and fill MailHeaderList. The
''' body, delete and export actions work from the selected rows, and SendQuit runs before each new
''' listing and when the form closes. Timer1 counts 30-second ticks in TimeCnt and raises StopFlag
''' through ConnectCancel once TimeCnt reaches ConnectKeepTime; user actions reset the count.
''' </summary>
Friend Class FMailDel
	Inherits System.Windows.Forms.Form
	
	Dim strSQL As String
	''' <summary>
	''' Incremented on every Timer1 tick and reset to 0 by the body, delete and stop actions, so it
	''' measures idle ticks since the last user action.
	''' </summary>
	Dim TimeCnt As Short '30秒のカウンター
    ''' <summary>
    ''' Zero until a setting is chosen, then set to 2 in SelectRule_SelectedIndexChanged;
    ''' Timer1_Tick compares TimeCnt against it for equality.
    ''' </summary>
    Dim ConnectKeepTime As Short '待機時間秒数

    ''' <summary>
    ''' Only raises the shared StopFlag; nothing here disconnects or changes the timer.
    ''' </summary>
    Private Sub ConnectCancel()
        StopFlag = 1
    End Sub

    ''' <summary>
    ''' Gathers the IDs of selected rows first, then deletes each one and removes its row, so later
    ''' removals cannot shift the indexes the collection pass relies on.
    ''' </summary>
    Private Sub DeleteMail()
        Dim i As Integer
        Dim J As Integer
        Dim IDli() As Integer
        Dim mailNum As Integer
        Dim itemSelectedFlag As Integer
        Dim ColNum As Integer

        ColNum = MailHeaderList.Items.Count

        itemSelectedFlag = 0

        ' ReDim gives an upper bound of ColNum, which leaves room even when every row is selected.
        ReDim IDli(ColNum)

        For i = 0 To ColNum - 1
            If MailHeaderList.Items(i).Selected Then
                IDli(itemSelectedFlag) = CInt(MailHeaderList.Items.Item(i).Text)
                itemSelectedFlag = itemSelectedFlag + 1
            End If
            ' With ModeFlag 0 only rows 0 to 9 are examined; for example, with 15 rows and rows 3
            ' and 12 selected, only row 3's ID is collected.
            If ModeFlag = 0 And i = 9 Then 'Liteバージョンの時すべてのアイテムは最大１０まで
                Exit For
            End If
        Next
        '項目が選択されていない
        If itemSelectedFlag = 0 Then
            If ModeFlag = 1 Then
                MessageBox.Show("削除するメールを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf ModeFlag = 0 Then
                MessageBox.Show("削除するメールが選択されていないか、11件目以降のメールが選択されています。" & ControlChars.CrLf & "試用モードの制限で11件名以降のメールは削除できません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            ' Each collected ID is sent to SendDelete and then its row is looked up by ID text
            ' rather than by position, because earlier removals have shifted the rows.
            For i = 0 To itemSelectedFlag - 1
                SendDelete((IDli(i)))
                '表示されているアイテムの個数を取得
                mailNum = MailHeaderList.Items.Count
                'カラムのをスクロール
                For j = 0 To mailNum - 1
                    ' The loop bound was fixed before any removal, so j can run past the shortened
                    ' list; the exception that follows ends the scan for this ID.
                    Try
                        If CDbl(MailHeaderList.Items(j).Text) = IDli(i) Then
                            MailHeaderList.Items.RemoveAt(j)
                            mailNum = mailNum - 1
                        End If
                    Catch ex As Exception
                        Exit For
                    End Try
                Next
            Next i
            TimeCnt = 0 '待機時間リセット
        End If
    End Sub
    ''' <summary>
    ''' Takes the first selected row in list order and publishes its ID and Character Code column
    ''' (sub-item 6) in the globals lngMailNo and strHeaderChar.
    ''' </summary>
    Private Sub GetMailBodyText()
        Dim strTempHonbun As String
        Dim i As Integer
        Dim lineNum As Integer

        If (MailHeaderList.SelectedItems.Count) = 0 Then
            MessageBox.Show("本文を表示するメールを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else
            lineNum = MailHeaderList.Items.Count - 1
            'カラムのをスクロール
            For i = 0 To lineNum
                '選択されているアイテムを戻す
                If MailHeaderList.Items(i).Selected Then
                    lngMailNo = CInt(MailHeaderList.Items(i).Text)
                    strHeaderChar = MailHeaderList.Items(i).SubItems(6).Text
                    Exit For
                End If
            Next
        End If
        ' A row whose ID text converts to 0 is refused, so no retrieval is attempted.
        If lngMailNo = 0 Then
            MessageBox.Show("表示するメールのIDをリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        '本文をテキスト形式で読み込み
        txtHonbun.Text = SendRetrieve()

        TimeCnt = 0 '待機時間リセット
    End Sub
    ''' <summary>
    ''' The order matters: SendQuit runs before the list is cleared, and StopFlag is reset before
    ''' setMailHeaderList so a cancel left over from an earlier session cannot stop the new one.
    ''' </summary>
    Private Sub getHeaderList()
        SendQuit()
        ' The setting selector stays disabled while the listing runs so the controls that
        ' setMailHeaderList reads cannot change underneath it.
        SelectRule.Enabled = False
        mnuStop.Enabled = True
        Timer1.Enabled = False '自動終了タイマーは停止
        TimeCnt = 0 '待機時間リセット
        Me.Cursor = Cursors.WaitCursor '読込中にマウスポインタをデレデレにする
        MailHeaderList.Items.Clear()
        txtHonbun.Text = ""
        StopFlag = 0 '接続中止時に１になるフラグを常に0にしておく
        setMailHeaderList() 'ヘッダー情報及び本文をフォームにセット
        ToolStripButton4.Enabled = True '行削除
        ToolStripButton2.Enabled = True '本文表示
        mnuExportText.Enabled = True '本文エクスポート

        '自動で終わるタイマーと待機メッセージ
        With Timer1
            .Enabled = True
            .Interval = 30000
        End With
        TimeCnt = TimeCnt + 1
        ToolStripButton3.Enabled = True '接続中止
        SelectRule.Enabled = True 'パラメータセレクタ使用可
        cancelFlag = 0 '処理中断はOFF
        Me.Cursor = Cursors.Default 'マウスポインタを元に戻す
    End Sub
    ''' <summary>
    ''' Copies the connection fields from the form's controls into the shared POP3 globals,
    ''' validates them, and only then calls getMailHeader with the setting's ID.
    ''' </summary>
    Private Sub setMailHeaderList()

        If SelectRule.Text = "" Then
            MessageBox.Show("受信メール設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim strOrgPasswd As String
        Dim strAlertMsg As String
        strAlertMsg = ""
        strPOP3ServerName = c.Text
        strPop3Account = SelectAccount.Text
        blnSslReceive = CBool(SelectPOPSSL.Text)

        ' Decrypt returns its plain result through the global OrgPasswd rather than a return
        ' value, so it must run before OrgPasswd is read.
        CryptFlag = "Pass"
        strOrgPasswd = SelectPassword.Text
        Call Decrypt(strOrgPasswd)
        strPop3Password = OrgPasswd

        ' A blank or whitespace-only port falls back to 110; any other text goes through CShort.
        If Len(Trim(SelectPOP3Port.Text)) = 0 Then
            POP3PortNum = 110
        Else
            POP3PortNum = CShort(SelectPOP3Port.Text)
        End If

        ' APOP is on only when the stored text is exactly "True"; any other value, including
        ' blank, gives 0.
        If (SelectAPOP.Text = "True") Then
            Apop = 1
        Else
            Apop = 0
        End If

        ' Checks run in the order server, account, password, so only the first empty field is
        ' named in the message.
        If Trim(strPOP3ServerName) = "" Then
            strAlertMsg = "受信メールサーバー（POP3）"
        ElseIf Trim(strPop3Account) = "" Then
            strAlertMsg = "アカウント"
        ElseIf Trim(strPop3Password) = "" Then
            strAlertMsg = "パスワード"
        End If

        'POPでのサーバー接続
        '中断を使用可に
        If strAlertMsg = "" Then
            ToolStripButton3.Enabled = True
            getMailHeader(SelectID.Text)
        Else
            MsgBox(strAlertMsg & "が正しく登録されていません。" & Chr(13) & "受信メール設定を確認して下さい。", vbInformation)
        End If
        ' This status text is set whether or not the connection was attempted.
        lblInfo.Text = "メールヘッダー情報取得済（待機中）"
    End Sub
    ''' <summary>
    ''' Clears every detail control, fills SelectRule with setting names where ReceiveMethod is 0 in
    ''' ascending order, and disables every action until a setting is chosen.
    ''' </summary>
    Private Sub FMailDel_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim strSQL As String
        Dim Database As String
        Dim dsnString As String
        Dim ssString As String
        Dim selectRuleName As String

        SelectRule.Text = ""
        SelectRule.SelectedIndex = -1

        txtHonbun.Text = ""
        c.Text = ""
        SelectAccount.Text = ""
        SelectPassword.Text = ""
        SelectPOP3Port.Text = ""
        SelectAPOP.Text = ""
        SelectPOPSSL.Text = ""
        SelectID.Text = ""

        Dim conn As New OleDb.OleDbConnection
        Dim sql As OleDb.OleDbCommand
        Dim rs As OleDb.OleDbDataReader

        Try
            conn.ConnectionString = setDefNbitConnectionString()
            conn.Open()

            sql = New OleDb.OleDbCommand
            sql.Connection = conn
            sql.CommandText = "SELECT SettingName FROM ConnectRule WHERE ReceiveMethod=0 ORDER BY SettingName ASC;"

            rs = sql.ExecuteReader()

            SelectRule.Items.Clear()
            While rs.Read
                selectRuleName = rs.Item("SettingName").ToString()
                SelectRule.Items.Add(selectRuleName)
            End While

            rs.Close()

            ToolStripButton3.Enabled = False
            ToolStripButton4.Enabled = False '行削除
            ToolStripButton2.Enabled = False '本文表示
            mnuExportText.Enabled = False
            mnuConnect.Enabled = False
            mnuConnectStart.Enabled = False
            mnuStop.Enabled = False

            setMailHeaderListCol()

        Catch ex As Exception
            MessageBox.Show("受信メール設定リスト取得時にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The connection is closed on both the success and error paths.
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Expects MailHeaderList to already hold ten columns; it only names and sizes them.
    ''' </summary>
    Private Sub setMailHeaderListCol()
        Dim cols As System.Windows.Forms.ListView.ColumnHeaderCollection
        Dim clientSiz As Size
        Dim reSizRate As Integer
        clientSiz = Me.ClientSize
        reSizRate = clientSiz.Width
        MailHeaderList.Width = reSizRate
        cols = MailHeaderList.Columns
        cols(0).Text = "ID"
        cols(0).Width = 40
        cols(1).Text = "From"
        ' From and Subject share what is left after 580 pixels; for a width of 1000 each gets
        ' (1000 - 580) / 2 = 210.
        cols(1).Width = (reSizRate - 580) / 2
        cols(2).Text = "Subject"
        cols(2).Width = (reSizRate - 580) / 2
        cols(3).Text = "Date"
        cols(3).Width = 145
        cols(4).Text = "Type"
        cols(4).Width = 120
        cols(5).Text = "Size"
        cols(5).Width = 50
        cols(6).Text = "Character Code"
        cols(6).Width = 110
        cols(7).Text = "SortID"
        ' Columns 7 and 8 have zero width so they stay hidden; they hold the sort keys that
        ' MailHeaderList_ColumnClick uses for the ID and Size columns.
        cols(7).Width = 0
        cols(8).Text = "SortSize"
        cols(8).Width = 0
        cols(9).Text = "Encoding"
        cols(9).Width = 75
    End Sub

    ''' <summary>
    ''' SendQuit runs on every close, and the Cancel value is written back unchanged, so closing
    ''' always proceeds.
    ''' </summary>
    Private Sub FMailDel_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        SendQuit()
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub FMailDel_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
        setFDelMailSize()
    End Sub
    Public Sub mnuConnectStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConnectStart.Click
        getHeaderList()
    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Reserves the top 56 pixels, gives the header list the upper half of the remainder, and
    ''' splits the lower half into the body box and a 300-pixel detail panel on the right.
    ''' </summary>
    Private Sub setFDelMailSize()
        Dim cols As System.Windows.Forms.ListView.ColumnHeaderCollection
        Dim clientSiz As Size
        Dim w, h As Integer
        clientSiz = Me.ClientSize
        Try

            w = clientSiz.Width
            h = clientSiz.Height

            MailHeaderList.Width = w
            ' For a 1000 by 656 client area the list is 300 high, the body starts at y 356 with
            ' width 700, labels sit at x 715 and fields at x 815.
            MailHeaderList.Height = (h - 56) / 2
            MailHeaderList.Location = New Point(0, 56)

            txtHonbun.Width = w - 300
            txtHonbun.Height = (h - 56) / 2
            Dim txtHonbunPosY As Integer = 56 + (h - 56) / 2
            txtHonbun.Location = New Point(0, txtHonbunPosY)

            Dim cliPosL As Integer = w - 300 + 115
            Dim labelPosL As Integer = w - 300 + 15
            lblInfo.Location = New Point(labelPosL, txtHonbunPosY + 20)

            ' Each label and field pair sits 30 pixels below the previous one, starting 50 pixels
            ' below the top of the body box.
            c.Location = New Point(cliPosL, txtHonbunPosY + 50)
            POP3Server_Label.Location = New Point(labelPosL, txtHonbunPosY + 50)

            SelectAccount.Location = New Point(cliPosL, txtHonbunPosY + 80)
            AccountLabel.Location = New Point(labelPosL, txtHonbunPosY + 80)

            SelectPassword.Location = New Point(cliPosL, txtHonbunPosY + 110)
            Password_Label.Location = New Point(labelPosL, txtHonbunPosY + 110)

            SelectPOP3Port.Location = New Point(cliPosL, txtHonbunPosY + 140)
            POP3Port_Label.Location = New Point(labelPosL, txtHonbunPosY + 140)

            SelectAPOP.Location = New Point(cliPosL, txtHonbunPosY + 170)
            APOP_Label.Location = New Point(labelPosL, txtHonbunPosY + 170)

            SelectPOPSSL.Location = New Point(cliPosL, txtHonbunPosY + 200)
            POPSSL_Label.Location = New Point(labelPosL, txtHonbunPosY + 200)


            SelectID.Location = New Point(cliPosL, txtHonbunPosY + 230)
            ID_Label.Location = New Point(labelPosL, txtHonbunPosY + 230)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each click flips the sort direction whatever column was clicked, and the global ListViewSort
    ''' records the direction as 1 or -1.
    ''' </summary>
    Private Sub MailHeaderList_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles MailHeaderList.ColumnClick
        Dim col As ColumnHeader
        With MailHeaderList
            col = .Columns.Item(eventArgs.Column)
            '降順・昇順の指定
            If .Sorting = System.Windows.Forms.SortOrder.Descending Then
                .Sorting = System.Windows.Forms.SortOrder.Ascending
                ListViewSort = 1 '昇順ソート
            Else
                .Sorting = System.Windows.Forms.SortOrder.Descending
                ListViewSort = -1 '降順ソート
            End If
            'ソート対象の列を指定
            If eventArgs.Column = 0 Then
                'IDカラムのとき数字ソート
                .ListViewItemSorter = New ListViewItemComparer(7)
            ElseIf eventArgs.Column = 5 Then
                'サイズカラムのとき数字ソート
                .ListViewItemSorter = New ListViewItemComparer(8)
            Else
                'それ以外
                .ListViewItemSorter = New ListViewItemComparer(eventArgs.Column)
            End If
        End With
    End Sub

    Private Sub MailHeaderList_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MailHeaderList.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Select Case KeyCode 'キーの安全のため、KeyCodeのみを取り出し
            ' 46 is the Delete key, so pressing Delete in the list does the same as the delete
            ' toolbar button.
            Case 46 'デリートキー
                DeleteMail()
        End Select
    End Sub

    ''' <summary>
    ''' The default file name is the Subject of the first selected row, and the body is fetched
    ''' again through GetMailBodyText before saving.
    ''' </summary>
    Public Sub mnuExportText_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExportText.Click
        Dim strHonbun As String
        Dim strTitle As String = ""
        Dim lCommon1Dialog1Save As New SaveFileDialog
        'フォーカスチェック
        If (MailHeaderList.SelectedItems.Count) = 0 Then
            MessageBox.Show("本文を出力するメールを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else
            strTitle = MailHeaderList.SelectedItems(0).SubItems(2).Text
        End If
        GetMailBodyText()

        ' An empty text box after the fetch means no body was retrieved, so no file is written.
        If txtHonbun.Text = "" Then
            MessageBox.Show("本文が取得できないため処理を中止します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        With lCommon1Dialog1Save
            .Title = "テキスト形式出力"
            .FileName = strTitle
            .Filter = "テキスト ファイル|*.txt|すべてのファイル|*.*" 'フィルタ
            .FilterIndex = 1
            .AddExtension = True 'ファイル名に元から付いている拡張子以外の拡張子を付けない
            .RestoreDirectory = True '前回ダイアログを閉じたときのフォルダを記憶
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                If Len(.FileName) > 0 Then
                    '戻り値が空文字列でないとき対象のファイル名を表示
                    strHonbun = RTrim(txtHonbun.Text)
                    ' OpenMode.Output replaces any existing file with the same name.
                    FileOpen(1, .FileName, OpenMode.Output)
                    PrintLine(1, Trim(strHonbun)) ' Print file.
                    FileClose(1) ' Close file.
                End If
            End If
        End With
        lCommon1Dialog1Save.Dispose()
        lCommon1Dialog1Save = Nothing
    End Sub

    ''' <summary>
    ''' Unlike ConnectCancel, this also stops Timer1 and clears the tick count.
    ''' </summary>
    Public Sub mnuStop_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuStop.Click
        StopFlag = 1
        Timer1.Enabled = False '自動終了タイマーは停止
        TimeCnt = 0
    End Sub
    ''' <summary>
    ''' The check uses equality, so after TimeCnt passes ConnectKeepTime no further cancels occur
    ''' until something resets the count.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        If TimeCnt = ConnectKeepTime Then
            ConnectCancel()
        End If
        TimeCnt = TimeCnt + 1
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        getHeaderList()
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        ConnectCancel()
    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        DeleteMail()
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        Me.Cursor = Cursors.WaitCursor '読込中にマウスポインタをデレデレにする
        GetMailBodyText()
        Me.Cursor = Cursors.Default 'マウスポインタを元に戻す
    End Sub

    ''' <summary>
    ''' Looks up the chosen setting by name with a parameterized query and copies its fields into
    ''' the detail controls and global flags; if several rows match, the last one read wins.
    ''' </summary>
    Private Sub SelectRule_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectRule.SelectedIndexChanged
        Dim conn As New OleDb.OleDbConnection
        Dim sql As OleDb.OleDbCommand
        Dim rs As OleDb.OleDbDataReader

        Try
            conn.ConnectionString = setDefNbitConnectionString()
            conn.Open()

            sql = New OleDb.OleDbCommand
            sql.Connection = conn
            sql.CommandText = "SELECT * FROM ConnectRule WHERE SettingName=?"
            sql.Parameters.AddWithValue("@SettingName", SelectRule.Text)

            rs = sql.ExecuteReader()

            While rs.Read
                SelectID.Text = rs.Item("ID").ToString()
                c.Text = rs.Item("Pop3Server").ToString()
                SelectAccount.Text = rs.Item("Pop3Account").ToString()
                SelectPassword.Text = rs.Item("Pop3Password").ToString()
                SelectAPOP.Text = rs.Item("Apop").ToString()
                SelectPOPSSL.Text = rs.Item("POPSSL").ToString()

                ' A blank stored port shows as 110, the same default setMailHeaderList applies.
                If rs.Item("POP3Port").ToString() = "" Then
                    SelectPOP3Port.Text = 110
                Else
                    SelectPOP3Port.Text = rs.Item("POP3Port").ToString()
                End If
                If rs.Item("NewMsgOnly") = True Then
                    MsgReceiveFlag = 1
                Else
                    MsgReceiveFlag = 0
                End If
                ' A charset is kept only when content type checking is on; otherwise strCharset is
                ' cleared.
                If (rs.Item("ContentTypeCheck") = True) Then
                    TypeCheckFlag = 1
                    If IsDBNull((rs.Item("CharsetText").ToString())) Then
                        strCharset = "iso-2022-jp"
                    Else
                        strCharset = rs.Item("CharsetText").ToString()
                    End If
                Else
                    TypeCheckFlag = 0
                    strCharset = ""
                End If
                If (rs.Item("HeaderPickOut") = True) Then
                    PickOutFlag = 1 'Header自動ピックアップ
                Else
                    PickOutFlag = 0
                End If
                TargetMailSubject = rs.Item("MailSubject").ToString.Trim()

                ' Only SubjectMode values 0, 1 and 2 are mapped; any other value leaves PerSubject
                ' as it was.
                If rs.Item("SubjectMode").ToString() = 1 Then
                    PerSubject = 1
                ElseIf rs.Item("SubjectMode").ToString() = 0 Then
                    PerSubject = 0
                ElseIf rs.Item("SubjectMode").ToString() = 2 Then
                    PerSubject = 2
                End If

            End While
            rs.Close()
            '接続待機時間を2秒に（適宜変更の必要あり）
            ConnectKeepTime = 2

            ' Any list and body from a previous setting are cleared, and row-based actions stay
            ' disabled until a new listing is loaded.
            MailHeaderList.Items.Clear()
            txtHonbun.Text = ""
            ToolStripButton1.Enabled = True '接続
            ToolStripButton4.Enabled = False '行削除
            ToolStripButton2.Enabled = False '本文表示
            mnuConnect.Enabled = True
            mnuConnectStart.Enabled = True
            mnuExportText.Enabled = False

        Catch ex As Exception
            MessageBox.Show("受信メール設定リスト取得の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub
End Class
