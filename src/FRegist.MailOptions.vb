' These are the event handlers for the mail-options part of the registration form. They keep its
' controls consistent with each other and run two test actions. The receive method goes through
' the text of RcvMethod: the two radio buttons write "0" or "1" into it, and its TextChanged
' handler then enables either the POP3 server fields or the folder fields. Pairs of check boxes
' depend on each other: MailDelete and NewMsgOnly exclude each other, ContentTypeCheck gates
' Charset, and SendErrorMail together with SMTPAuth gates the SMTP fields. The two test buttons
' check the text boxes and copy the values into class-level fields before calling
' ErrorNotification or POP3ConnectTest. The drop-down combo boxes wipe any typed text.
Imports System.IO

Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' APOPチェックをチェックすればPOPポートは110に
    ''' </summary>
    Private Sub ApopCheck_CheckedChanged(sender As Object, e As System.EventArgs) Handles ApopCheck.CheckedChanged
        ' Only checking the box does anything here. Unchecking APOP leaves the SSL box and the
        ' port as they are, so the user must set them again by hand.
        If ApopCheck.Checked = True Then
            'SSLチェックの解除
            SSLCheck.Checked = False

            ' 110 is the standard port for plain POP3. It replaces any port typed earlier, for
            ' example 995, once SSL has been turned off above.
            POP3Port.Text = "110"
        End If
    End Sub

    ''' <summary>
    ''' 添付の保存があるフィールドを選択するコンボボックスは最初に未ダウンするとき
    ''' </summary>
    Private Sub AttachSaveField1_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachSaveField1.DropDown
        ' The field list can only be built once a table has been chosen. With an empty table name
        ' the stop message is shown, the handler returns, and the drop-down opens with its current
        ' items.
        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        ' Passes this box's number, 1. The five DropDown handlers are identical apart from the
        ' combo box they handle and the number they pass here.
        Call getAttachSaveFld(1)
    End Sub
    ''' <summary>
    ''' 添付の保存があるフィールドを選択するコンボボックスは最初に未ダウンするとき
    ''' </summary>
    Private Sub AttachSaveField2_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachSaveField2.DropDown
        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        ' Same table-name guard as for the first box, with the number 2 for this combo box.
        Call getAttachSaveFld(2)
    End Sub
    ''' <summary>
    ''' 添付の保存があるフィールドを選択するコンボボックスは最初に未ダウンするとき
    ''' </summary>
    Private Sub AttachSaveField3_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachSaveField3.DropDown
        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        Call getAttachSaveFld(3)
    End Sub
    ''' <summary>
    ''' 添付の保存があるフィールドを選択するコンボボックスは最初に未ダウンするとき
    ''' </summary>
    Private Sub AttachSaveField4_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachSaveField4.DropDown
        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        Call getAttachSaveFld(4)
    End Sub
    ''' <summary>
    ''' 添付の保存があるフィールドを選択するコンボボックスは最初に未ダウンするとき
    ''' </summary>
    Private Sub AttachSaveField5_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachSaveField5.DropDown
        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        Call getAttachSaveFld(5)
    End Sub
    ''' <summary>
    ''' 
    ''' 「開く」ボタンを押すとフォルダ選択ダイアログの表示を行い、
    ''' 添付ファイルの保存フォルダを設定する。
    ''' 
    ''' </summary>
    Private Sub OpenFolderDialog_DBOpenButtonButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFolderDialog_DBOpenButtonButton.Click
        'フォルダ選択ダイアログを作成する
        Dim id As New FolderBrowserDialog()
        '上部に表示する説明テキストを指定する
        id.Description = "フォルダを指定してください。"
        'デフォルトの選択フォルダを指定する
        id.RootFolder = Environment.SpecialFolder.Desktop
        'デフォルトのフォルダへのパスを指定する
        id.SelectedPath = "C:\Windows"
        '［新しいフォルダー］ボタンを表示する
        id.ShowNewFolderButton = True
        'ダイアログを表示する
        '戻り値がDialogResult.OKなら実行する
        If (id.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
            '選択されたフォルダへのパスを取得する
            AttachSaveFolder.Text = id.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' ヘッダーにContent-Typeの項目が無いメールをtext/plainのメールとして処理します
    ''' </summary>
    Private Sub ContentTypeCheck_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ContentTypeCheck.MouseDown

        ' Confirmation is asked only when the box goes from unchecked to checked. Cancel keeps it
        ' unchecked with Charset locked. Turning it off (the box does not toggle itself, AutoCheck
        ' is off) clears the chosen charset as well as locking it.
        If ContentTypeCheck.CheckState = CheckState.Unchecked Then
            ' The MouseDown handler decides the new state itself. OK checks the box and unlocks
            ' Charset. Cancel puts the unchecked state back and keeps Charset locked.
            If MessageBox.Show("ヘッダーにContent-Typeの項目が無いメールをtext/plainのメールとして処理しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.OK Then
                ' Moving CheckState from Unchecked to Checked changes Checked, so
                ' ContentTypeCheck_CheckedChanged also runs and applies the same Charset state.
                ContentTypeCheck.CheckState = CheckState.Checked
                Charset.Enabled = True
                Charset.BackColor = System.Drawing.SystemColors.Window
            Else
                ContentTypeCheck.CheckState = CheckState.Unchecked
                Charset.Enabled = False
                Charset.BackColor = System.Drawing.SystemColors.Control
            End If
        Else
            ContentTypeCheck.CheckState = CheckState.Unchecked
            ' Clearing the charset text means a later re-check starts with an empty Charset.
            ' Typing cannot fill it again, because Charset_TextUpdate wipes typed text, so a value
            ' must be picked from its list.
            Charset.Text = ""
            Charset.Enabled = False
            Charset.BackColor = System.Drawing.SystemColors.Control
        End If

    End Sub
    ''' <summary>
    ''' ヘッダーの項目についてメールアドレスだけを抽出するような特別な処理をする場合チェックを入れます
    ''' </summary>
    Private Sub HeaderPickOut_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HeaderPickOut.MouseDown
        ' Only turning extraction on needs confirmation. Turning it off has no prompt; the box does
        ' not toggle itself (AutoCheck is off), so it is unchecked here.
        If HeaderPickOut.CheckState = CheckState.Unchecked Then
            ' OK checks the box. Cancel leaves it unchecked, so nothing changes unless the user
            ' confirms.
            If MessageBox.Show("ヘッダーの項目（From、To、Return-Path）についてメールアドレスだけを抽出するように特別な処理をしてよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.OK Then
                HeaderPickOut.CheckState = CheckState.Checked
            Else
                HeaderPickOut.CheckState = CheckState.Unchecked
            End If
        Else
            ' No prompt is shown when turning extraction off. One click on a checked box always
            ' leaves it unchecked.
            HeaderPickOut.CheckState = CheckState.Unchecked
        End If
    End Sub
    ''' <summary>
    ''' メールを受信後、メールサーバーからメールを削除する設定をするならメッセージのみ取り込むのチェックを外す
    ''' </summary>
    Private Sub MailDelete_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MailDelete.CheckedChanged
        ' MailDelete and NewMsgOnly are kept mutually exclusive. Unchecking NewMsgOnly raises its
        ' own CheckedChanged, but that handler acts only on Checked, so the two handlers never
        ' loop.
        If MailDelete.CheckState = CheckState.Checked Then
            NewMsgOnly.CheckState = CheckState.Unchecked
        End If
    End Sub
    ''' <summary>
    ''' メッセージのみ取り込むのチェックをするならメールを受信後、メールサーバーからメールを削除する設定のチェックは外す
    ''' </summary>
    Private Sub NewMsgOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewMsgOnly.CheckedChanged
        ' Mirror of MailDelete_CheckedChanged. Checking NewMsgOnly clears MailDelete. Unchecking
        ' either box does not touch the other, so both may end up unchecked.
        If NewMsgOnly.CheckState = CheckState.Checked Then
            MailDelete.CheckState = CheckState.Unchecked
        End If
    End Sub
    ''' <summary>
    ''' 添付ファイルの保存パスがあれば保存するフィールドを設定するコンボボックスを有効にする
    ''' </summary>
    Private Sub AttachSaveFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachSaveFolder.TextChanged
        ' With no save folder, every field selection is cleared (SelectedIndex -1) before the five
        ' boxes are disabled. No stale field choice stays behind a disabled box.
        If String.IsNullOrEmpty(AttachSaveFolder.Text) = True Then
            AttachSaveField1.SelectedIndex = -1
            AttachSaveField2.SelectedIndex = -1
            AttachSaveField3.SelectedIndex = -1
            AttachSaveField4.SelectedIndex = -1
            AttachSaveField5.SelectedIndex = -1
            AttachSaveField1.Enabled = False
            AttachSaveField2.Enabled = False
            AttachSaveField3.Enabled = False
            AttachSaveField4.Enabled = False
            AttachSaveField5.Enabled = False
        Else
            ' A non-empty path only enables the boxes. Any selections made before are kept as they
            ' are.
            AttachSaveField1.Enabled = True
            AttachSaveField2.Enabled = True
            AttachSaveField3.Enabled = True
            AttachSaveField4.Enabled = True
            AttachSaveField5.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' 選択されていれば受信方法のテキストボックスに「1」をセットする
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Method2.CheckedChanged
        ' This handler runs for unchecking too, so the If keeps the button that is being unchecked
        ' from writing its value. The text change then drives RcvMethod_TextChanged.
        If Method2.Checked = True Then
            RcvMethod.Text = "1"
        End If
    End Sub
    ''' <summary>
    ''' 選択されていれば受信方法のテキストボックスに「0」をセットする
    ''' </summary>
    Private Sub Method1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Method1.CheckedChanged
        ' Same as Method2, with "0" for the POP3 method. Writing a text equal to the current one
        ' raises no TextChanged, so nothing is done twice.
        If Method1.Checked = True Then
            RcvMethod.Text = "0"
        End If
    End Sub
    ''' <summary>
    ''' POP3接続、テストボタン関係とフォルダ入力関係の項目に対して活性化、非活性化の制御を行う
    ''' </summary>
    Private Sub RcvMethod_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RcvMethod.TextChanged
        ' RcvMethod_TextChanged sets the radio buttons back to match the text. When they already
        ' match, no CheckedChanged fires, which ends the loop between the three handlers.
        Try
            ' "0" is POP3 receive: the server, account, password, port, SSL and APOP controls are
            ' enabled, the folder picker is locked, and the connection test is allowed. Any text
            ' other than "0" or "1" changes nothing.
            If RcvMethod.Text = "0" Then
                Method1.Checked = True
                Method2.Checked = False

                'POP3関係
                Label_POP3Server.Enabled = True
                POP3Server.Enabled = True
                POP3Server.BackColor = SystemColors.Window
                Label_POP3Account.Enabled = True
                POP3Account.Enabled = True
                POP3Account.BackColor = SystemColors.Window
                Label_POP3PassWord.Enabled = True
                POP3PassWord.Enabled = True
                POP3PassWord.BackColor = SystemColors.Window
                Label_POP3Port.Enabled = True
                POP3Port.Enabled = True
                POP3Port.BackColor = SystemColors.Window
                Label_Port.Enabled = True
                SSLCheck.Enabled = True
                ApopCheck.Enabled = True

                'フォルダ関係
                Label_FileFolder.Enabled = False
                FileFolder.Enabled = False
                FileFolder.BackColor = System.Drawing.SystemColors.Control
                Refer_Button.Enabled = False

                TestButton.Enabled = True

                ' The wording of the delete option follows the method. Here the mail is deleted
                ' from the server after it is received.
                MailDelete.Text = "受信後にメールをサーバーから削除する"

            ElseIf RcvMethod.Text = "1" Then
                ' "1" is folder receive: the reverse of "0". The POP3 controls and the test button
                ' are disabled, and the folder text box and its browse button are enabled.
                Method1.Checked = False
                Method2.Checked = True

                'POP3関係
                Label_POP3Server.Enabled = False
                POP3Server.Enabled = False
                POP3Server.BackColor = System.Drawing.SystemColors.Control
                Label_POP3Account.Enabled = False
                POP3Account.Enabled = False
                POP3Account.BackColor = System.Drawing.SystemColors.Control
                Label_POP3PassWord.Enabled = False
                POP3PassWord.Enabled = False
                POP3PassWord.BackColor = System.Drawing.SystemColors.Control
                Label_POP3Port.Enabled = False
                POP3Port.Enabled = False
                POP3Port.BackColor = System.Drawing.SystemColors.Control
                Label_Port.Enabled = False
                SSLCheck.Enabled = False
                ApopCheck.Enabled = False

                'フォルダ関係
                Label_FileFolder.Enabled = True
                FileFolder.Enabled = True
                FileFolder.BackColor = System.Drawing.SystemColors.Window
                Refer_Button.Enabled = True

                TestButton.Enabled = False

                ' In folder mode the same MailDelete option deletes the mail from the folder
                ' instead.
                MailDelete.Text = "受信後にメールをフォルダから削除する"

            End If
        Catch exc As Exception

        End Try
    End Sub

    ''' <summary>
    ''' フォルダ選択テキストボックスのそばの「参照」ボタンを押すとフォルダ選択ダイアログの表示を行う。
    ''' </summary>
    Private Sub Refer_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refer_Button.Click

        ' Any exception inside, from the dialog or from reading the folder, ends up in one error
        ' message that carries the exception text.
        Try

            'フォルダ選択ダイアログを作成する
            Dim folderBrowseDlg As New FolderBrowserDialog()
            '上部に表示する説明テキストを指定する
            folderBrowseDlg.Description = "フォルダを指定してください。"

            ' The dialog opens at the folder typed already, or at the desktop when the box is
            ' empty.
            If String.IsNullOrEmpty(FileFolder.Text) = True Then
                'デフォルトの選択フォルダを指定する
                folderBrowseDlg.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Else
                'デフォルトの選択フォルダを指定する
                folderBrowseDlg.SelectedPath = FileFolder.Text
            End If

            '［新しいフォルダー］ボタンを表示する
            folderBrowseDlg.ShowNewFolderButton = True
            'ダイアログを表示する
            '戻り値がDialogResult.OKなら実行する
            If (folderBrowseDlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
                '選択されたフォルダへのパスを取得する
                FileFolder.Text = folderBrowseDlg.SelectedPath
            End If

            ' The check runs even when the dialog was cancelled, as long as the box already holds
            ' a path. Cancelling therefore still checks the folder that was there before.
            If FileFolder.Text <> "" Then
                Dim files As String()
                Dim cntFile As Integer

                '調査対象フォルダ内のファイル数を取得
                files = Directory.GetFiles(FileFolder.Text)
                ' If the path does not exist, GetFiles throws, and the Catch ends the handler
                ' after showing the error.
                cntFile = files.Length

                ' An empty folder only draws a warning. The path stays in FileFolder. Only files
                ' directly in the folder are counted, so a folder that holds just subfolders also
                ' gives 0.
                If cntFile = 0 Then
                    Windows.Forms.MessageBox.Show("フォルダーにファイルが見当たりません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If

        Catch exc As Exception
            ' The message joins a fixed line and the exception message with a line break.
            ' FileFolder keeps whatever text it had.
            Windows.Forms.MessageBox.Show("フォルダーを参照できません。" & vbCrLf & exc.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' content-tpyeの項目が無いメールをtext/plainのメールとして処理する場合チェック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ContentTypeCheck_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ContentTypeCheck.CheckedChanged

        ' Runs on every change of Checked, whether made by the user through MouseDown or set from
        ' code, so Charset's lock and colour always follow the box.
        If ContentTypeCheck.Checked = True Then
            Charset.Enabled = True
            Charset.BackColor = System.Drawing.SystemColors.Window
        Else
            Charset.Enabled = False
            Charset.BackColor = System.Drawing.SystemColors.Control
        End If
    End Sub

    ''' <summary>
    ''' エラー通知メールを送信する場合チェック: 送信条件などは送信イベント(ErrorNotification関数)を参照してください。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub SendErrorMail_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles SendErrorMail.CheckedChanged

        ' When checked, the sender, recipient, server, port, auth box and send-test button are all
        ' enabled. The account and password fields are enabled only if SMTPAuth is also checked.
        If SendErrorMail.Checked = True Then

            'メール送信関係のテキストボックスを活性化
            FromAddress.Enabled = True
            FromAddress.BackColor = System.Drawing.SystemColors.Window

            ToAddress.Enabled = True
            ToAddress.BackColor = System.Drawing.SystemColors.Window

            SMTPServer.Enabled = True
            SMTPServer.BackColor = System.Drawing.SystemColors.Window

            SMTPAuth.Enabled = True

            SMTPPort.Enabled = True
            SMTPPort.BackColor = System.Drawing.SystemColors.Window

            SendTest_Button.Enabled = True

            ' This repeats the rule from SMTPAuth_CheckedChanged, so turning error mail on picks
            ' up an SMTPAuth state that was set while the section was disabled.
            If SMTPAuth.Checked = True Then
                SMTPAccount.Enabled = True
                SMTPAccount.BackColor = System.Drawing.SystemColors.Window

                SMTPPasswd.Enabled = True
                SMTPPasswd.BackColor = System.Drawing.SystemColors.Window

                Label_SMTPAccount.Enabled = True
                Label_SMTPPassWord.Enabled = True
            Else
                SMTPAccount.Enabled = False
                SMTPAccount.BackColor = System.Drawing.SystemColors.Control

                SMTPPasswd.Enabled = False
                SMTPPasswd.BackColor = System.Drawing.SystemColors.Control

                Label_SMTPAccount.Enabled = False
                Label_SMTPPassWord.Enabled = False
            End If

            Label_From.Enabled = True
            Label_SMTPServer.Enabled = True
            Label_To.Enabled = True
            Label_SMTPPort.Enabled = True

        Else

            'メール送信関係のテキストボックスを非活性化
            FromAddress.Enabled = False
            ' Turning error mail off disables every SMTP control, including account and password,
            ' whatever the state of SMTPAuth.
            FromAddress.BackColor = System.Drawing.SystemColors.Control

            ToAddress.Enabled = False
            ToAddress.BackColor = System.Drawing.SystemColors.Control

            SMTPServer.Enabled = False
            SMTPServer.BackColor = System.Drawing.SystemColors.Control

            SMTPAuth.Enabled = False

            SMTPPort.Enabled = False
            SMTPPort.BackColor = System.Drawing.SystemColors.Control

            SendTest_Button.Enabled = False

            SMTPAccount.Enabled = False
            SMTPAccount.BackColor = System.Drawing.SystemColors.Control

            SMTPPasswd.Enabled = False
            SMTPPasswd.BackColor = System.Drawing.SystemColors.Control

            Label_From.Enabled = False
            Label_SMTPServer.Enabled = False
            Label_SMTPAccount.Enabled = False
            Label_SMTPPassWord.Enabled = False
            Label_To.Enabled = False
            Label_SMTPPort.Enabled = False

        End If
    End Sub
    ''' <summary>
    ''' SMTPのPOPbeforeSMTPを採用する場合チェック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub SMTPAuth_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles SMTPAuth.CheckedChanged

        ' Account and password are enabled only when SendErrorMail and SMTPAuth are both checked.
        ' For example, checking SMTPAuth while SendErrorMail is off keeps them locked.
        If SendErrorMail.Checked = True Then

            If SMTPAuth.Checked = True Then

                SMTPAccount.Enabled = True
                SMTPAccount.BackColor = System.Drawing.SystemColors.Window

                SMTPPasswd.Enabled = True
                SMTPPasswd.BackColor = System.Drawing.SystemColors.Window

                Label_SMTPAccount.Enabled = True
                Label_SMTPPassWord.Enabled = True

            Else

                SMTPAccount.Enabled = False
                SMTPAccount.BackColor = System.Drawing.SystemColors.Control

                SMTPPasswd.Enabled = False
                SMTPPasswd.BackColor = System.Drawing.SystemColors.Control

                Label_SMTPAccount.Enabled = False
                Label_SMTPPassWord.Enabled = False

            End If

        Else

            ' The outer section is off, so the auth fields stay locked no matter how SMTPAuth was
            ' changed.
            SMTPAccount.Enabled = False
            SMTPAccount.BackColor = System.Drawing.SystemColors.Control

            SMTPPasswd.Enabled = False
            SMTPPasswd.BackColor = System.Drawing.SystemColors.Control

            Label_SMTPAccount.Enabled = False
            Label_SMTPPassWord.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' エラー通知メールのテストメール送信を処理します
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub SendTest_Button_Click(sender As System.Object, e As System.EventArgs) Handles SendTest_Button.Click

        ' Each empty field stops the send at the first one found, in this order: from, server, to,
        ' port. The port text must also be a whole number before it goes through CInt.
        If String.IsNullOrEmpty(FromAddress.Text) = True Then
            MessageBox.Show("送信元アドレスを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        If String.IsNullOrEmpty(SMTPServer.Text) = True Then
            MessageBox.Show("SMTPサーバーを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        If String.IsNullOrEmpty(ToAddress.Text) = True Then
            MessageBox.Show("送信先アドレスを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        If String.IsNullOrEmpty(SMTPPort.Text) = True Then
            MessageBox.Show("ボート番号を入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        ' TryParse accepts a whole number such as "587" and rejects text like "25a" or "5.5". This
        ' ensures the CInt further down gets a value it can convert.
        Dim smtpPortCheck As Integer
        If Integer.TryParse(SMTPPort.Text, smtpPortCheck) = False Then
            MessageBox.Show("ポート番号を正しく入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If

        ' Account and password are needed only when SMTPAuth is checked. Otherwise they may stay
        ' empty and are still copied below.
        If SMTPAuth.Checked = True Then

            If String.IsNullOrEmpty(SMTPAccount.Text) = True Then
                MessageBox.Show("アカウントを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If

            If String.IsNullOrEmpty(SMTPPasswd.Text) = True Then
                MessageBox.Show("パスワードを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If
        End If

        ' The validated values go into class-level fields, and ErrorNotification is called without
        ' arguments. The fields must be set in this order, before the call.
        strFromAdd = FromAddress.Text
        strToAdd = ToAddress.Text
        strSMTPServer = SMTPServer.Text
        SMTPPortNo = CInt(SMTPPort.Text)

        SMTPAuthFlag = SMTPAuth.Checked
        strSMTPAccount = SMTPAccount.Text
        strSMTPPasswd = SMTPPasswd.Text
        strLineData = "Error notification Test Mail"

        ' ErrorNotification returns a Short, and the result is judged only after the fields below
        ' have been reset.
        Dim rtn As Short = ErrorNotification()

        ' The test values are reset right after the call, so they do not stay in these shared
        ' fields once the test is over.
        strFromAdd = Nothing
        strToAdd = Nothing
        strSMTPServer = Nothing
        SMTPPortNo = Nothing
        strSMTPAccount = Nothing
        strSMTPPasswd = Nothing
        strLineData = Nothing

        ' 0 means the test mail was sent. Any other return value shows the failure message.
        If rtn = 0 Then

            MessageBox.Show("テストメールを送信しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            MessageBox.Show("テストメールを送信に失敗しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub
    ''' <summary>
    ''' TEストボタンの処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub TestButton_Click(sender As System.Object, e As System.EventArgs) Handles TestButton.Click

        ' The wait cursor stays until the test finishes. It is set back on every path that leaves
        ' after this point.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim rtn As Short

        '入力内容を代入
        strPOP3ServerName = POP3Server.Text
        strPop3Account = POP3Account.Text
        strPop3Password = POP3PassWord.Text

        ' The two check boxes become a Boolean for SSL and a 0/1 value for APOP, the form the
        ' connection test is given them in.
        If SSLCheck.CheckState = CheckState.Checked Then
            blnSslReceive = True
        Else
            blnSslReceive = False
        End If

        If ApopCheck.CheckState = CheckState.Checked Then
            Apop = 1    'APOP使用
        Else
            Apop = 0    'APOP無効
        End If
        ' The port text is converted only when the test runs. Text that is not a whole number
        ' stops the test with a message.
        Dim pop3PortCheck As Integer
        If Integer.TryParse(POP3Port.Text, pop3PortCheck) = False Then
            ' The cursor is set back before the message box, so the stop message does not appear
            ' under a wait cursor.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MessageBox.Show("ポート番号を正しく入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Exit Sub
        End If
        ' This conversion only runs after TryParse has passed, so for example "110" becomes 110.
        POP3PortNum = CInt(POP3Port.Text) 'ポート番号

        ' Server, account, password, SSL, APOP and port have all been copied to class-level fields
        ' above before this call.
        rtn = POP3ConnectTest(0)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' Only success is reported here. A non-zero return shows nothing from this handler.
        If rtn = 0 Then
            MessageBox.Show("接続成功", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MarkList_TextUpdate(sender As Object, e As System.EventArgs) Handles MarkList.TextUpdate
        ' Typing in the combo box raises TextUpdate and is wiped at once. The same one-line
        ' handler is used for each drop-down below, so text there can only be set by picking from
        ' the list or from code.
        MarkList.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub CollateTypeList_TextUpdate(sender As Object, e As System.EventArgs) Handles CollateTypeList.TextUpdate
        CollateTypeList.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DatabaseType_TextUpdate(sender As Object, e As System.EventArgs) Handles DatabaseType.TextUpdate
        DatabaseType.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub defTableName_TextUpdate(sender As Object, e As System.EventArgs) Handles defTableName.TextUpdate
        ' Wiping typed text here also means the AttachSaveField DropDown guards see an empty table
        ' name until a table is picked from the list.
        defTableName.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MessageFld_TextUpdate(sender As Object, e As System.EventArgs) Handles MessageFld.TextUpdate
        MessageFld.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub CollateFld_TextUpdate(sender As Object, e As System.EventArgs) Handles CollateFld.TextUpdate
        CollateFld.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MarkFld_TextUpdate(sender As Object, e As System.EventArgs) Handles MarkFld.TextUpdate
        MarkFld.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub subTableName_TextUpdate(sender As Object, e As System.EventArgs) Handles subTableName.TextUpdate
        subTableName.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub subLinkName_TextUpdate(sender As Object, e As System.EventArgs) Handles subLinkName.TextUpdate
        subLinkName.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub mainLinkName_TextUpdate(sender As Object, e As System.EventArgs) Handles mainLinkName.TextUpdate
        mainLinkName.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub subTableName2_TextUpdate(sender As Object, e As System.EventArgs) Handles subTableName2.TextUpdate
        subTableName2.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub subTable2LinkName_TextUpdate(sender As Object, e As System.EventArgs) Handles subTable2LinkName.TextUpdate
        subTable2LinkName.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub subTable1LinkName_TextUpdate(sender As Object, e As System.EventArgs) Handles subTable1LinkName.TextUpdate
        subTable1LinkName.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub AttachSaveField1_TextUpdate(sender As Object, e As System.EventArgs) Handles AttachSaveField1.TextUpdate
        ' Only a field chosen from the list built by getAttachSaveFld can stay in this box. The
        ' same holds for the other four attachment field boxes.
        AttachSaveField1.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub AttachSaveField2_TextUpdate(sender As Object, e As System.EventArgs) Handles AttachSaveField2.TextUpdate
        AttachSaveField2.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub AttachSaveField3_TextUpdate(sender As Object, e As System.EventArgs) Handles AttachSaveField3.TextUpdate
        AttachSaveField3.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub AttachSaveField4_TextUpdate(sender As Object, e As System.EventArgs) Handles AttachSaveField4.TextUpdate
        AttachSaveField4.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub AttachSaveField5_TextUpdate(sender As Object, e As System.EventArgs) Handles AttachSaveField5.TextUpdate
        AttachSaveField5.Text = ""
    End Sub
    ''' <summary>
    ''' 入力不可なのでいかなる入力もない状態にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Charset_TextUpdate(sender As Object, e As System.EventArgs) Handles Charset.TextUpdate
        ' Charset also loses its text when ContentTypeCheck is turned off. In both cases a charset
        ' can only come back by choosing it from the list.
        Charset.Text = ""
    End Sub

End Class
