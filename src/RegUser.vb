' Dialog that shows the stored user name, group and code held in shared globals, checks the user's
' edits, and writes them to the registry through ClassRegistry. Load fills the three text boxes,
' and OK checks the input and then saves by one of three paths, chosen by ModeFlag and by whether
' the name and code match the stored ones. Each path that saves also sets RegUserName,
' RegGroupName and RegCodeNumber to the values written.
Option Strict Off
Option Explicit On

Friend Class RegUser
    Inherits System.Windows.Forms.Form

    Private Sub CancelButton_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
        Me.Close()
    End Sub

    Private Sub RegUser_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '登録名表示
        RegistrationName.Text = RegUserName
        '所属表示
        RegistrationGroup.Text = RegGroupName
        '暗証番号表示
        RegistrationCode.Text = RegCodeNumber
    End Sub

    Private Sub OkButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click
        Dim UserName_4A As String, GroupName_4B As String, RegCode_4C As String

        UserName_4A = RegistrationName.Text
        ' The group is never checked, so it may be blank.
        GroupName_4B = RegistrationGroup.Text
        RegCode_4C = RegistrationCode.Text

        If String.IsNullOrEmpty(Trim(UserName_4A)) Then
            System.Windows.Forms.MessageBox.Show("ユーザー名が入力されていません", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If String.IsNullOrEmpty(Trim(RegCode_4C)) Then
            System.Windows.Forms.MessageBox.Show("暗証番号が入力されていません", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The length is checked on the trimmed code, but the untrimmed text is what gets saved, so
        ' " 1234 " passes and is stored with its spaces.
        If Len(Trim(RegCode_4C)) <> 4 Then
            System.Windows.Forms.MessageBox.Show("入力された暗証番号が正しくありません", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        '初回起動の場合
        If ModeFlag = 0 Then
            Call ClassRegistry.setMasterValue(UserName_4A, GroupName_4B, RegCode_4C)
            RegUserName = UserName_4A : RegGroupName = GroupName_4B : RegCodeNumber = RegCode_4C
            F_Calvibex.mnuRegKey.Enabled = True
            '状態管理キーの値をチェックする(342A)
            If ClassRegistry.get342AValue() = 1 Then
                'ステータスを[1]に設定
                Call ClassRegistry.setStateValue(1)
            ElseIf ClassRegistry.chkStateValue() = -1 Then
                ' This runs only when get342AValue is not 1 and chkStateValue returns -1, after
                ' which the user is asked to restart.
                Call ClassRegistry.setPrimaryStateValue()                                                 '初期値設定
                System.Windows.Forms.MessageBox.Show("PeltaVoを再起動してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            '登録済みの場合
        ElseIf RegUserName = UserName_4A And RegCodeNumber = RegCode_4C Then
            'レジストリへの登録
            Call ClassRegistry.setMasterValue(UserName_4A, GroupName_4B, RegCode_4C)
            ' The name and code match the stored values, so only the group can change here, and
            ' the serial values and state are left as they are.
            RegUserName = UserName_4A : RegGroupName = GroupName_4B : RegCodeNumber = RegCode_4C
        Else
            ' Changing the name or code of a registered user needs confirmation. On OK the serial
            ' entries are deleted, and on Cancel nothing is saved.
            Select Case MsgBox("登録済のユーザー情報を変更する場合、新たにシリアル番号を取得しなければなりません。" &
                               Chr(13) & "また、シリアル番号を登録するまでの間、機能制限のある試用モードとなります。" &
                               Chr(13) & "よろしいですか？", MsgBoxStyle.OkCancel + MsgBoxStyle.Question)
                Case MsgBoxResult.Cancel
                    Exit Select
                Case MsgBoxResult.Ok
                    Call ClassRegistry.setMasterValue(UserName_4A, GroupName_4B, RegCode_4C)
                    RegUserName = UserName_4A : RegGroupName = GroupName_4B : RegCodeNumber = RegCode_4C
                    'ステータスをクリア
                    Call ClassRegistry.delSerialValue()
                    RegSerialKey1 = "" : RegSerialKey2 = "" : RegSerialKey3 = ""
                    F_Calvibex.mnuRegKey.Enabled = True
                    ModeFlag = 0
            End Select
        End If

        ' Every path that passes the checks reaches this line, Cancel included, while a failed
        ' check exits earlier and leaves the form open.
        Me.Close()

    End Sub

End Class
