' Lets the user choose where the rule, registration and log files live: the per-user application
' data folder (mode 0) or a shared common application data folder (mode 1). Load records the
' current mode. The settings button rewrites the path globals and SysFileType, seeds the shared
' folder from the program folder when needed, then saves the mode through ClassRegistry. A changed
' mode ends with a restart notice and a DialogResult of Retry for the caller.
Imports System.IO
Imports System.Security.AccessControl

Public Class DialogMode
    ''' <summary>
    ''' Holds the mode read at load, 0 or 1. It decides whether a restart is needed and restores
    ''' SysFileType on failure.
    ''' </summary>
    Dim OpenSysFileType As Short

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

    Private Sub Setting_Button_Click(sender As Object, e As EventArgs) Handles Setting_Button.Click

        ' Runs while the path globals still name the files of the mode that was active.
        ForceUpdateLogDB()

        ' Per-user mode needs no copying, and the event log and the log share the one bppLog.nbs
        ' file.
        If (RadioButton1.Checked = True) Then
            SysFileType = 0
            defNbitFile = (strAppDataPath & "\bppRule.nbs")
            regFileName = (strAppDataPath & "\bpReg.nbs")
            eventLogFileName = (strAppDataPath & "\bppLog.nbs")
            logFileName = (strAppDataPath & "\bppLog.nbs")
        ElseIf (RadioButton2.Checked = True) Then
            '共通システムファイルへのコピー
            SysFileType = 1
            Try
                Dim progPath = prgDirName
                If Not Directory.Exists(strCommonAppDataPath) Then
                    'ないフォルダは作成
                    Directory.CreateDirectory(strCommonAppDataPath & "\")
                End If

                ' Each file is copied only when absent, so files already in the shared folder are
                ' never overwritten.
                If Not File.Exists(strCommonAppDataPath & "\bppRule.nbs") Then
                    'ない場合プログラムフォルダからコピー
                    File.Copy(progPath + "\bppRule.nbs", strCommonAppDataPath & "\bppRule.nbs")
                    'ユーザーにフルコントロールの権限を付与
                    AccessControl(strCommonAppDataPath & "\bppRule.nbs")
                End If
                If Not File.Exists(strCommonAppDataPath & "\bpReg.nbs") Then
                    'ない場合プログラムフォルダからコピー
                    File.Copy(progPath + "\bpReg.nbs", strCommonAppDataPath & "\bpReg.nbs")
                    'ユーザーにフルコントロールの権限を付与
                    AccessControl(strCommonAppDataPath & "\bpReg.nbs")
                End If
                If Not File.Exists(strCommonAppDataPath & "\bppLog.nbs") Then
                    'ない場合プログラムフォルダからコピー
                    File.Copy(progPath + "\bppLog.nbs", strCommonAppDataPath & "\bppLog.nbs")
                    'ユーザーにフルコントロールの権限を付与
                    AccessControl(strCommonAppDataPath & "\bppLog.nbs")
                End If

                ' These paths are set only after all three checks pass. If any step throws, they
                ' keep their earlier values and SysFileType is restored.
                defNbitFile = (strCommonAppDataPath & "\bppRule.nbs")
                regFileName = (strCommonAppDataPath & "\bpReg.nbs")
                eventLogFileName = (strCommonAppDataPath & "\bppLog.nbs")
                logFileName = (strCommonAppDataPath & "\bppLog.nbs")

            Catch ex As Exception
                ' Any failure, such as a missing source file or a folder that cannot be created,
                ' undoes the mode change and leaves without saving the mode or closing the dialog.
                SysFileType = OpenSysFileType
                MessageBox.Show(ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        ' Reached only when the paths switched without error. The restart check below compares the
        ' selection with OpenSysFileType, not with the saved value.
        ClassRegistry.setSysFileType()

        'ダイアログを閉じる
        Me.Close()

        'モードを変更した場合に、再起動する
        If (RadioButton1.Checked = True) Then
            '共通システムファイルのコピー
            If OpenSysFileType = 1 Then
                SystemFileUpdate()
                MessageBox.Show("設定ファイルが変更されたので、プログラムを再起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Me.DialogResult = DialogResult.Retry
            End If
        ElseIf (RadioButton2.Checked = True) Then
            '共通システムファイルへのコピー
            If OpenSysFileType = 0 Then
                SystemFileUpdate()
                MessageBox.Show("設定ファイルが変更されたので、プログラムを再起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Me.DialogResult = DialogResult.Retry
            End If
        End If

    End Sub

    ''' <summary>
    ''' Gives the built-in Users group full control of a copied file, whichever account is logged
    ''' on. Other errors only show a warning, so the caller carries on with a file that keeps its
    ''' inherited rights.
    ''' </summary>
    Private Sub AccessControl(ByVal strPath As String)
        Dim fs As FileInfo = New FileInfo(strPath)
        Try
            'FileSecurityオブジェクトを作成する
            Dim sec As FileSecurity = fs.GetAccessControl()
            'ルールを作成する
            'Users(ユーザー)に、アクセス許可のフルコントロール権限を与えるルールを作成する
            '今は組み込みのユーザーグループを使用しているので、Usersに対する権限を設定すればログオン状況に関わらず設定可能
            '（以前はカレントユーザーでレジストリを参照していたため、カレントユーザ以外ではアクセス拒否になっていた）
            Dim rule As FileSystemAccessRule = New FileSystemAccessRule("Users", FileSystemRights.FullControl, AccessControlType.Allow)
            'FileSystemAccessRuleオブジェクトをFileSecurityオブジェクトに追加する
            sec.AddAccessRule(rule)
            'FileSecurityオブジェクトをファイルに設定する
            fs.SetAccessControl(sec)
        Catch ex As PlatformNotSupportedException
            ' Monoではアクセス権は設定できない
        Catch ex As Exception
            MessageBox.Show(ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    Private Sub DialogMode_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Any stored value other than 1 is treated as per-user mode 0.
        If (ClassRegistry.getSysFileType() = 1) Then
            RadioButton2.Checked = True
            OpenSysFileType = 1
        Else
            RadioButton1.Checked = True
            OpenSysFileType = 0
        End If

    End Sub
End Class
