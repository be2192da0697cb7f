' Dialog that shows the stored three-part serial key, takes a new one from the user, and registers
' it when it matches a code computed from the registered user or group name. Load calls
' ClassRegistry.getSerialValue(1) and then fills the boxes from the shared RegSerialKey1 to
' RegSerialKey3 values. The text-changed handlers move focus across the boxes. OK compares the
' joined entry with Serial_Formation's result, and on a match writes the registry, updates the
' shared key, mode and trial state, and enables menus on the main window.
Imports System.Net
Imports System.Net.Mail

Friend Class RegLicense
    Inherits System.Windows.Forms.Form
	
    Private Sub CancelButton_Renamed_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
		Me.Close()
	End Sub
	
	Private Sub RegLicense_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Called before the boxes are filled from the shared RegSerialKey fields.
        Call ClassRegistry.getSerialValue(1)
        KeyNum1.Text = RegSerialKey1
		KeyNum2.Text = RegSerialKey2
		KeyNum3.Text = RegSerialKey3
	End Sub
	
    Private Sub KeyNum1_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles KeyNum1.TextChanged
        ' Focus moves on after 5, 5 and 8 characters, so one 18-character key can be typed
        ' straight through the three boxes.
        If Len(KeyNum1.Text) >= 5 Then
            KeyNum2.Focus()
        End If
    End Sub
	
    Private Sub KeyNum2_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles KeyNum2.TextChanged
        If Len(KeyNum2.Text) >= 5 Then
            KeyNum3.Focus()
        End If
    End Sub

    Private Sub KeyNum3_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles KeyNum3.TextChanged
        If Len(KeyNum3.Text) >= 8 Then
            OkButton.Focus()
        End If
    End Sub

    Private Sub OkButton_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click
        Dim sCode1, sCode2, sCode3 As String
        Dim SerialCodeName As Object

        sCode1 = KeyNum1.Text
        sCode2 = KeyNum2.Text
        sCode3 = KeyNum3.Text

        ' Only the joined text is compared, so "ABCDE" + "FGHIJ" + "KLMNOPQR" matches the same 18
        ' characters however they are split across the boxes.
        SerialCodeName = sCode1 & sCode2 & sCode3

        ' The group name is used whenever it is set; the user name is used only when RegGroupName
        ' is empty.
        If Len(RegGroupName) = 0 Then
            SerialCode = Serial_Formation(RegUserName, RegCodeNumber, 1)
        Else
            SerialCode = Serial_Formation(RegGroupName, RegCodeNumber, 1)
        End If

        If SerialCode = SerialCodeName Then

            MessageBox.Show("シリアルコードを登録します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            Call ClassRegistry.setSerialValue(sCode1, sCode2, sCode3, 1)
            ' This call receives the RegSerialKey values as they were before the assignments
            ' below, not the newly entered parts.
            Call ClassRegistry.setSerialValueLM(RegSerialKey1, RegSerialKey2, RegSerialKey3)

            RegSerialKey1 = sCode1
            RegSerialKey2 = sCode2
            RegSerialKey3 = sCode3

            ' After a successful registration, the key menus are disabled, ModeFlag becomes 1,
            ' TrialLevel becomes 0, and the feature menus are enabled.
            F_Calvibex.mnuRegKey.Enabled = False
            F_Calvibex.mnuRegServerKey.Enabled = False
            ModeFlag = 1
            F_Calvibex.mnuEventLog.Enabled = True
            F_Calvibex.mnuLookdb.Enabled = True
            F_Calvibex.mnuErrLog.Enabled = True
            F_Calvibex.mnuConnect.Enabled = True
            F_Calvibex.mnuEstablish.Enabled = True
            F_Calvibex.mnuHosyu.Enabled = True
            TrialLevel = 0


        Else
            MessageBox.Show("シリアルコードを登録することができません。" & vbCrLf & "シリアルコードおよび登録したユーザー情報を確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Returning here skips Close, so the dialog stays open and the user can correct the
            ' entry.
            Exit Sub
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Sends one fixed test message through an SMTP server on port 587. Any exception is caught and
    ''' dropped, so the user sees no result either way.
    ''' </summary>
    Private Sub SendTest_Button_Click(sender As Object, e As EventArgs) Handles SendTest_Button.Click
        Try

            'メールアドレスの指定
            Dim msg As New System.Net.Mail.MailMessage(
            "testuser@mail1.example",  'From
            "testuser@mail2.example",   'To
            "ユーザー登録テスト",     '件名
            "山田太郎") '本文

            'サーバーを指定する
            Dim sc As New System.Net.Mail.SmtpClient
            sc.Host = "mail1.example"
            sc.Credentials = New NetworkCredential("testuser", "YOUR_SMTP_PASSWORD") 'ID，Password
            sc.Port = 587

            'メールを送信する
            sc.Send(msg)

            '後始末
            msg.Dispose()
        Catch ex As Exception

        End Try

    End Sub
End Class
