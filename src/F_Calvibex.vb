' Main window of a mail-receiving program. At startup it holds a single-instance file lock, copies
' the missing rule, registration and log databases into the per-user folder, and chooses common or
' per-user file paths. It then reconciles the stored version, checks the serial codes and trial
' state to set ModeFlag and the enabled menus, and arms Timer1 for automatic connection. The menu,
' toolbar and timer paths all receive mail through ExecCalvibex and share module-level state such
' as ModeFlag, StopFlag, autoConnectMode and nextExecTime, while settings persist through
' ClassRegistry. Other handlers open dialogs, prune old log rows, and move the ConnectRule table
' to and from CSV through OLE DB's text driver.
Imports System.Data.OleDb

Friend Class F_Calvibex
#Region "Windows API関連の宣言"
    Private Declare Function FindExecutableA Lib "shell32" (ByVal lpFile As String, ByVal lpDir As String, ByVal lpResult As String) As Integer
#End Region
    ''' <summary>
    ''' File stream whose first-byte lock marks a running instance; it must stay open for the form's
    ''' whole life, because closing it in FormClosed is what releases the lock.
    ''' </summary>
    Private objMutex As System.IO.FileStream
    Private bConnect As Boolean 'サーバとの接続フラグ
    ''' <summary>
    ''' Startup sequence. The order matters: the lock comes first so a second instance exits before
    ''' touching files or the registry, the file paths are set before any version or log work, and
    ''' the serial checks set ModeFlag before the trial checks read it. Each failure that makes
    ''' startup impossible shows a message and stops the process with End.
    ''' </summary>
    Private Sub Form_Initialize_Renamed()
        ' A lock on a file in the user's profile is held for the life of the form and released in
        ' FormClosed (Mono's named mutexes are not seen by other processes). Lock fails at once
        ' while another instance holds it.
        objMutex = New System.IO.FileStream(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".CallaVel.lock"), System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, System.IO.FileShare.ReadWrite)
        Try
            objMutex.Lock(0, 1)
        Catch ex As System.IO.IOException
            ' End stops the process at once, so none of the later startup code runs in the second
            ' instance.
            MessageBox.Show("PeltaVoは既に起動しているので二重に起動することはできません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End Try

        ' レジストリ用情報取得
        If ClassRegistry.getLicensingValue() <> 1 Then
            ' The licensing dialog is shown modally whenever the stored licensing value is
            ' anything other than 1. Startup continues after it closes, whatever the result.
            DialogLicensing.StartPosition = FormStartPosition.CenterScreen
            DialogLicensing.ShowDialog()
        End If

        ' Receives the OS description from WindowsVesionCheck; it is searched for "Server" later
        ' to choose which license messages and menus apply.
        Dim ret As String 'os用

        Try
            ' strAppDataPath is the per-user working folder. strAppDataPathV is only a second
            ' source to copy from, and the program folder is the last source.
            strAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Pelvolor\CallaVel"
            Dim strAppDataPathV As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\VisualStore\Program Files\CallaVel"
            strCommonAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Pelvolor\" & _AssemblyName

            ' Each of the three .nbs files is copied only when it is absent, so existing user data
            ' is never overwritten. Any exception, such as a source missing from the program
            ' folder, abandons the remaining copies silently; the existence checks further down
            ' then stop the program.
            If Not System.IO.Directory.Exists(strAppDataPath) Then
                System.IO.Directory.CreateDirectory(strAppDataPath & "\")
            End If
            If Not System.IO.File.Exists(strAppDataPath & "\bppRule.nbs") Then
                If System.IO.File.Exists(strAppDataPathV & "\bppRule.nbs") Then
                    System.IO.File.Copy(strAppDataPathV & "\bppRule.nbs", strAppDataPath & "\bppRule.nbs")
                Else
                    System.IO.File.Copy(Application.StartupPath & "\bppRule.nbs", strAppDataPath & "\bppRule.nbs")
                End If
            End If
            If Not System.IO.File.Exists(strAppDataPath & "\bpReg.nbs") Then
                If System.IO.File.Exists(strAppDataPathV & "\bpReg.nbs") Then
                    System.IO.File.Copy(strAppDataPathV & "\bpReg.nbs", strAppDataPath & "\bpReg.nbs")
                Else
                    System.IO.File.Copy(Application.StartupPath & "\bpReg.nbs", strAppDataPath & "\bpReg.nbs")
                End If
            End If
            If Not System.IO.File.Exists(strAppDataPath & "\bppLog.nbs") Then
                If System.IO.File.Exists(strAppDataPathV & "\bppLog.nbs") Then
                    System.IO.File.Copy(strAppDataPathV & "\bppLog.nbs", strAppDataPath & "\bppLog.nbs")
                Else
                    System.IO.File.Copy(Application.StartupPath & "\bppLog.nbs", strAppDataPath & "\bppLog.nbs")
                End If
            End If
        Catch ex As Exception
        End Try

        ' SysFileType 1 points all four names at the common folder, any other value at the
        ' per-user folder. eventLogFileName and logFileName always name the same bppLog.nbs file.
        SysFileType = ClassRegistry.getSysFileType

        If SysFileType = 1 Then '共通（All）
            defNbitFile = strCommonAppDataPath & "\bppRule.nbs"
            regFileName = strCommonAppDataPath & "\bpReg.nbs"
            eventLogFileName = strCommonAppDataPath & "\bppLog.nbs"
            logFileName = strCommonAppDataPath & "\bppLog.nbs"
        Else
            defNbitFile = strAppDataPath & "\bppRule.nbs"
            regFileName = strAppDataPath & "\bpReg.nbs"
            eventLogFileName = strAppDataPath & "\bppLog.nbs"
            logFileName = strAppDataPath & "\bppLog.nbs"
        End If

        ret = WindowsVesionCheck()
        ' Program directory kept in the shared prgDirName for other code to use.
        prgDirName = My.Application.Info.DirectoryPath

        ClassRegistry.setFilePathValue()

        ' An empty string means no version was ever stored, which the branches below treat as a
        ' new installation.
        RegVersion = ClassRegistry.getVersionValue() 'レジストリのバージョン

        ' Example: a stored "11.0.2" with 11.0.5 running has the same major and is older, so the
        ' system files are updated. A stored version from another major, or an empty one, skips
        ' this.
        If Not String.IsNullOrEmpty(RegVersion) AndAlso New Version(RegVersion).Major = My.Application.Info.Version.Major AndAlso New Version(RegVersion) < New Version(My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build) Then
            ' This must run before setVersionValue below overwrites the stored version, because
            ' the comparison needs the old value.
            SystemFileUpdate()
        End If

        ' A get342AValue of 1 forces state 1. Otherwise the defaults are reset for a new install
        ' or a major change. Example: a stored "10.4.1" gives "10" (the text before the first
        ' dot), which differs from a running major of 11, so setPrimaryStateValue runs.
        If ClassRegistry.get342AValue = 1 Then
            ClassRegistry.setStateValue(1)
        Else
            If RegVersion = "" Then '新規インストール
                ClassRegistry.setPrimaryStateValue()
            Else 'アップデートの場合
                If CDbl(RegVersion.Substring(0, RegVersion.IndexOf("."c))) <> My.Application.Info.Version.Major Then 'メジャーバージョンが違えば新規としてデフォルトセット
                    ClassRegistry.setPrimaryStateValue()
                End If
            End If
        End If

        If RegVersion <> "" Then 'アップデートの場合
        End If
        'レジストリのバージョンが存在しない場合、現在の値をセット
        If RegVersion = "" Then
            ' The stored text is compared with "major.minor.build" of the running program.
            ' Example: a stored "11.0.2" with 11.0.5 running differs, so UpdateLogDB runs first
            ' and the new version is stored afterwards. An equal string does nothing.
            ClassRegistry.setVersionValue()
        Else
            If RegVersion <> My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build Then
                UpdateLogDB()
                ClassRegistry.setVersionValue()
            End If
        End If

        ' Fills the shared registration fields (user, group, code number, serial keys) that the
        ' checks below read.
        Call ClassRegistry.getMasterValue()   'ユーザー情報取得
        Call ClassRegistry.getSerialValue(1)  'シリアルナンバー

        'レジストリーからシリアルナンバー１、２、３，４、５、６を取り込む

        StateValue = ClassRegistry.getStateValue()   'レジストリ状態取得

        Call ClassRegistry.setSerialValueLM(RegSerialKey1, RegSerialKey2, RegSerialKey3)
        'シリアルコードチェック

        Select Case DishonestCheck(RegSerialKey1 & RegSerialKey2 & RegSerialKey3)
            ' A result of 1 deletes the registration and clears key 1, so the branch below treats
            ' the start as unregistered. The trial limit is moved to yesterday, so the trial check
            ' later takes the expired path.
            Case 1
                RegistDelete()
                MessageBox.Show(ClassNetwork.getUserName() & "殿" & vbCrLf & vbCrLf & "入力されたライセンス情報は正規に発行されたものではありません。直ちに使用を中止しプログラムを完全に削除してください。" & vbCrLf & "使用する場合は正規の手続きでライセンスを入手してください。" & vbCrLf & "尚、不正な状態が続く場合は、法的な手続きをとることになります。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                RegSerialKey1 = ""
                ClassRegistry.setTrialLimitYesterday()
        End Select

        ' Loads the server keys 4–6. A non-empty key 4 takes precedence over the normal key. The
        ' group name, when present, replaces the user name as input to Serial_Formation, and type
        ' 3 is used for server codes while type 1 is used for normal ones.
        ClassRegistry.getSerialServerValue() 'ベース
        If Not String.IsNullOrEmpty(RegSerialKey4) Then 'サーバー用
            ClassRegistry.getSerialServerValue2() 'オプション
            If Len(RegGroupName) = 0 Then
                SerialCode = Serial_Formation(RegUserName, RegCodeNumber, 3)
            Else
                SerialCode = Serial_Formation(RegGroupName, RegCodeNumber, 3)
            End If

            ' The generated code must equal the three stored parts joined without separators.
            ' ModeFlag 1 skips the trial checks further down, and 0 runs them.
            If SerialCode = RegSerialKey4 & RegSerialKey5 & RegSerialKey6 Then
                mnuRegServerKey.Enabled = True
                ModeFlag = 1
            Else
                MessageBox.Show("サーバー用シリアルコードが正しくないため試用モードで起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                mnuRegServerKey.Enabled = True
                ModeFlag = 0
            End If
        Else
            If Not String.IsNullOrEmpty(RegSerialKey1) Then
                If String.IsNullOrEmpty(RegGroupName) Then
                    SerialCode = Serial_Formation(RegUserName, RegCodeNumber, 1)
                Else
                    SerialCode = Serial_Formation(RegGroupName, RegCodeNumber, 1)
                End If

                If SerialCode = RegSerialKey1 & RegSerialKey2 & RegSerialKey3 Then
                    ' A valid normal key counts as licensed only when the OS text has no "Server".
                    ' On a server OS it stays in ModeFlag 0 and the server-key menu is shown.
                    If ret.IndexOf("Server") = -1 Then
                        mnuRegServerKey.Visible = False
                        mnuRegKey.Enabled = False
                        ModeFlag = 1
                    Else
                        mnuRegServerKey.Visible = True
                        MessageBox.Show("サーバー用シリアルコードが登録されていません。" & vbCrLf & "サーバーでご利用いただくには、通常のライセンスとは別にサーバー用のライセンスが必要です。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        If String.IsNullOrEmpty(RegUserName) Then
                            mnuRegKey.Enabled = False
                            mnuRegServerKey.Enabled = False
                        Else
                            mnuRegKey.Enabled = True
                            mnuRegServerKey.Enabled = True
                        End If
                        ModeFlag = 0
                    End If
                Else
                    MessageBox.Show("シリアル番号が正しくないため試用モードで起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    mnuRegKey.Enabled = True
                    mnuRegServerKey.Enabled = True
                    ModeFlag = 0
                End If
            Else
                ' With no key at all, the registration menus are enabled only once a user name has
                ' been registered.
                If String.IsNullOrEmpty(RegUserName) Then
                    mnuRegKey.Enabled = False
                    mnuRegServerKey.Enabled = False
                Else
                    mnuRegKey.Enabled = True
                    mnuRegServerKey.Enabled = True
                End If
                ModeFlag = 0
            End If
        End If

        ' The state is read again after the serial checks. A value of -1 disables the working
        ' menus and returns early, skipping the file checks and the timer setup below.
        StateValue = ClassRegistry.getStateValue()   'レジストリ状態取得
        If StateValue = -1 Then 'レジストリ情報なし
            MessageBox.Show("レジストリに必要な情報がないので正常な処理ができません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            DialogTrialEnd.ShowDialog()
            ToolStrip1.Enabled = False
            mnuConnect.Enabled = False
            mnuEstablish.Enabled = False
            mnuHosyu.Enabled = False
            mnuReg.Enabled = True
            mnuFile.Enabled = False
            mnuMailGet.Enabled = False
            Exit Sub
        End If

        ' Trial handling applies only when no valid license was found above. State 1 means trial,
        ' and any other state is checked through CheckLicenseNote.
        If ModeFlag = 0 Then
            If StateValue = 1 Then ' 試用バージョン
                ' レジストリに記録されている試用期限を取り出す
                Dim limitRegTD As Date = ClassRegistry.getTrialLimitValue()

                ' The value 1900/01/01 is treated as an invalid limit rather than as a date.
                If limitRegTD = "1900/01/01" Then '期限不正
                    MessageBox.Show("システムが管理している情報が正しくないためライセンス登録モードでプログラムを起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    mnuFile.Enabled = False
                    mnuConnect.Enabled = False
                    mnuEstablish.Enabled = False
                    mnuHosyu.Enabled = False
                    ToolStrip1.Enabled = False
                ElseIf limitRegTD >= Now Then
                    ' A remaining trial longer than 30 days is treated as inconsistent. Example: a
                    ' limit 45 days ahead gives 45 > 30, so the limit is moved to yesterday and
                    ' the menus are disabled. A limit 10 days ahead shows the trial dialog
                    ' instead.
                    If CStr((limitRegTD.Subtract(Now).Days)) > 30 Then
                        MessageBox.Show("システムが管理している試用期限の情報が正しくないためライセンス登録モードでプログラムを起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ClassRegistry.setTrialLimitYesterday()
                        mnuFile.Enabled = False
                        mnuConnect.Enabled = False
                        mnuEstablish.Enabled = False
                        mnuHosyu.Enabled = False
                        ToolStrip1.Enabled = False
                    Else
                        DialogTrial.StartPosition = FormStartPosition.CenterScreen
                        DialogTrial.ShowDialog()
                    End If
                ElseIf limitRegTD < Now Then
                    DialogTrialEnd.StartPosition = FormStartPosition.CenterScreen
                    DialogTrialEnd.ShowDialog()
                    mnuFile.Enabled = False
                    mnuConnect.Enabled = False
                    mnuEstablish.Enabled = False
                    mnuHosyu.Enabled = False
                    ToolStrip1.Enabled = False
                End If
            Else
                ' Any positive result from CheckLicenseNote puts the state back to trial (1) and
                ' disables the working menus.
                Dim noteFlag As Integer = CheckLicenseNote() ' 正式ライセンスキー
                If noteFlag > 0 Then
                    MessageBox.Show("システムが管理している情報が正しくないためライセンス登録モードでプログラムを起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ClassRegistry.setStateValue(1)
                    mnuFile.Enabled = False
                    mnuConnect.Enabled = False
                    mnuEstablish.Enabled = False
                    mnuHosyu.Enabled = False
                    ToolStrip1.Enabled = False
                End If
            End If

            ' OSがサーバー版ならメッセージ表示
            If ret.IndexOf("Server") > 0 Then
                MessageBox.Show("オペレーティングシステムが、Windows Serverのようです。" & vbCrLf & _
                                "Windows Serverに本製品をインストールしてご利用いただくためには、" & vbCrLf & _
                                "通常ライセンスの他に別途サーバー用のライセンスが必要となります。" & vbCrLf & _
                                "あらかじめご了承ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If

        ' With per-user files, a missing rule or log file ends the program.
        If SysFileType = 0 Then
            If System.IO.File.Exists(defNbitFile) = False Then
                MessageBox.Show("bppRule.nbsが存在しないためプログラムを起動できません。(4)", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            If System.IO.File.Exists(logFileName) = False Then
                MessageBox.Show("bppLog.nbsが存在しないためプログラムを起動できません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            If System.IO.File.Exists(eventLogFileName) = False Then
                MessageBox.Show("bppLog.nbsが存在しないためプログラムを起動できません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
        Else
            ' In common mode SysFileType is reset to 0 in memory only, while the paths still point
            ' at the common folder. When a file is missing, setSysFileType is called before the
            ' restart message and End.
            SysFileType = 0
            If System.IO.File.Exists(defNbitFile) = False Then
                ClassRegistry.setSysFileType()
                MessageBox.Show("システムファイルが存在しないためプログラムを終了します。" & vbCrLf & "再起動してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            If System.IO.File.Exists(logFileName) = False Then
                ClassRegistry.setSysFileType()
                MessageBox.Show("システムファイルが存在しないためプログラムを終了します。" & vbCrLf & "再起動してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            If System.IO.File.Exists(eventLogFileName) = False Then
                ClassRegistry.setSysFileType()
                MessageBox.Show("システムファイルが存在しないためプログラムを終了します。" & vbCrLf & "再起動してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
        End If

        connectInfo = 0

        ' TrialLevel 2 leaves the log views, the connection menus and toolbar buttons 1–4
        ' disabled.
        If TrialLevel = 2 Then
            '閲覧版
            mnuEventLog.Enabled = False
            mnuLookdb.Enabled = False
            mnuErrLog.Enabled = False
            mnuConnect.Enabled = False
            mnuEstablish.Enabled = False
            mnuHosyu.Enabled = False

            ToolStripButton1.Enabled = False
            ToolStripButton2.Enabled = False
            ToolStripButton3.Enabled = False
            ToolStripButton4.Enabled = False
        End If

        ' Loads the connection settings; the Select below reads autoConnectMode from them.
        ClassRegistry.getConnectValue() '接続設定

        Select Case autoConnectMode
            Case 0 '手動接続
                lblState.Text = "手動接続モード"
                Timer1.Enabled = False
            Case 1 '自動間欠接続
                ' Example: an interval of 15 at 10:05 gives a next run at 10:20 and the label
                ' "次回接続時間 : 10:20". Mode 2 uses the stored time as it is.
                nextExecTime = System.DateTime.Now.AddMinutes(autoConnectInterval)
                lblState.Text = "次回接続時間 : " & nextExecTime.ToString("HH:mm")
                Timer1.Enabled = True

            Case 2 '自動時刻指定接続
                nextExecTime = autoConnectTime
                lblState.Text = "次回接続時間 : " & nextExecTime.ToString("HH:mm")
                Timer1.Enabled = True
        End Select

        ProgressBar1.Visible = False

    End Sub

    ''' <summary>
    ''' Closing the stream releases the instance lock so a later start can take it. The window state
    ''' and bounds are saved for F_Calvibex_Load to restore.
    ''' </summary>
    Private Sub F_Calvibex_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        objMutex.Close()
        ' Saved as "state,x,y,width,height", which F_Calvibex_Load reads back.
        ClassRegistry.setWindowPos(CStr(CInt(Me.WindowState)) & "," & CStr(Me.Location.X) & "," & CStr(Me.Location.Y) & "," & CStr(Me.Size.Width) & "," & CStr(Me.Size.Height))
    End Sub
    ''' <summary>
    ''' The list fills the client area below an 80-pixel top band. The fixed columns take
    ''' 40+72+146+110+64 = 432 pixels, and From, Subject and To share the rest equally. Example: a
    ''' client width of 1272 gives (1272−432)/3 = 280 pixels each. Headers and widths are reset on
    ''' every resize.
    ''' </summary>
    Private Sub F_Calvibex_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        Dim objSize As System.Drawing.Size = Me.ClientSize
        Dim intLeft As Integer = objSize.Width
        Dim intTop As Integer = objSize.Height

        Me.ReceiveMailList.Width = intLeft
        Me.ReceiveMailList.Height = intTop - 80

        Me.ReceiveMailList.Location = New System.Drawing.Point(0, 80)

        With Me.ReceiveMailList.Columns
            .Item(0).Text = "ID"
            .Item(0).Width = 40
            .Item(1).Text = "ErrorCode"
            .Item(1).Width = 72
            .Item(2).Text = "From"
            .Item(2).Width = (intLeft - 432) / 3
            .Item(3).Text = "Subject"
            .Item(3).Width = (intLeft - 432) / 3
            .Item(4).Text = "Date"
            .Item(4).Width = 146
            .Item(5).Text = "Type"
            .Item(5).Width = 110
            .Item(6).Text = "Size"
            .Item(6).Width = 64
            .Item(7).Text = "To"
            .Item(7).Width = (intLeft - 432) / 3
        End With
        On Error GoTo 0

        Me.ReceiveMailList.MultiSelect = False '新規追加100126_03
    End Sub

#Region "【設定】ヘルプ "
    ''' <summary>
    ''' The help file is opened through its shell association. Any failure, not only a missing file,
    ''' shows the not-found message.
    ''' </summary>
    Public Sub mnuHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelp.Click
        Try
            System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath & "\peltavo.chm")
        Catch ex As Exception
            MessageBox.Show("ヘルプファイルが見つからないため開くことができません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

#Region "データベース出力閲覧メニュー"
    Public Sub mnuLookdb_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLookdb.Click
        FLookDbMnu.ShowDialog()
    End Sub
#End Region

#Region "保守メニュー "
    Public Sub mnuMailDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMailDel.Click
        FMailDel.ShowDialog()
    End Sub
#End Region

#Region "【メール転送】 "
    ''' <summary>
    ''' AutoFlag becomes 1 if any command-line argument starts with "--auto"; otherwise it ends as
    ''' 0. The first argument is the program path itself.
    ''' </summary>
    Private Sub F_Calvibex_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Try
            Dim cmdArgs() As String = System.Environment.GetCommandLineArgs()
            For Each arg As String In cmdArgs
                If arg.StartsWith("--auto") Then
                    AutoFlag = 1
                    Exit For
                Else
                    AutoFlag = 0
                End If
            Next
        Catch ex As Exception
        End Try

        ' The saved value "state,x,y,width,height" is restored. State 2 maximizes, 1 minimizes,
        ' and anything else applies the saved bounds. Example: "0,100,50,800,600" places a normal
        ' window at (100,50) sized 800×600. An empty or short value throws on conversion or
        ' indexing, and the catch applies fixed default bounds.
        Dim strSplit() As String = Split(ClassRegistry.getWindowPos(), ",")
        Try
            Dim chrSplit As String = ","
            strSplit = Split(ClassRegistry.getWindowPos(), chrSplit, -1, CompareMethod.Text)

            If strSplit(0) = 2 Then
                Me.WindowState = FormWindowState.Maximized
            ElseIf strSplit(0) = 1 Then
                Me.WindowState = FormWindowState.Minimized
            Else
                Me.WindowState = FormWindowState.Normal

                Call Me.SetBounds(CInt(strSplit(1)), CInt(strSplit(2)), CInt(strSplit(3)), CInt(strSplit(4)), BoundsSpecified.All)
            End If
        Catch ex As Exception
            Me.WindowState = FormWindowState.Normal
            Call Me.SetBounds(-4, -4, 1288, 778, BoundsSpecified.All)
        End Try

        ' In automatic mode one receive runs and End stops the process, so LogDelete below runs
        ' only for interactive starts.
        If AutoFlag = 1 Then
            Call mnuMailGet_Click(mnuMailGet, New System.EventArgs())
            End
        End If

        LogDelete()

    End Sub
	''' <summary>
	''' Only sets StopFlag to 1 as a cancel request; this handler neither waits for the receive nor
	''' resets the flag.
	''' </summary>
	Public Sub mnuCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCancel.Click
		StopFlag = 1
	End Sub

#End Region

#Region "受信メール設定メニュー "
    ''' <summary>
    ''' The timer is off while the dialog is open so no automatic receive can start during editing.
    ''' Afterwards it follows autoConnectMode, which the dialog may have changed.
    ''' </summary>
    Public Sub mnuConnectSet_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConnectSet.Click
        Timer1.Enabled = False

        FConn.ShowDialog()

        If autoConnectMode = 0 Then
            Timer1.Enabled = False
        Else
            Timer1.Enabled = True
        End If

    End Sub
#End Region

#Region "エラーログメニュー "
    Public Sub mnuErrLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuErrLog.Click
        FErrorLog.ShowDialog()
    End Sub
#End Region

#Region "イベントログメニュー "
    Public Sub mnuEventLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEventLog.Click
        FLogData.ShowDialog()
    End Sub
#End Region

#Region "【終了】メニュー "

    ''' <summary>
    ''' The other dialogs are closed before End stops the process.
    ''' </summary>
    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        FGrid.Close()
        FLogData.Close()
        FConn.Close()
        FRegist.Close()
        AboutVersion.Close()
        Me.Close()
        End
    End Sub
#End Region

#Region "【メール受信】メニュー "
    Public Sub mnuMailGet_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMailGet.Click
        ' Menus that open settings, files or registration stay disabled while ExecCalvibex runs.
        ' The connect menu stays enabled so that cancel remains available.
        Me.ReceiveMailList.Items.Clear()
        mnuMailGet.Enabled = False
        mnuFile.Enabled = False
        mnuEstablish.Enabled = False
        mnuHosyu.Enabled = False
        mnuReg.Enabled = False
        ToolStripButton3.Enabled = False
        ToolStripButton4.Enabled = False

        ' The menus disabled above come back only when ExecCalvibex returns.
        ExecCalvibex(0, "")

        ' Re-enables these items whatever their state was before the receive started.
        ToolStripButton3.Enabled = True
        ToolStripButton4.Enabled = True
        mnuEstablish.Enabled = True
        mnuHosyu.Enabled = True
        mnuReg.Enabled = True
        mnuFile.Enabled = True
        mnuMailGet.Enabled = True
    End Sub

#End Region

#Region "登録メニュー "
    Public Sub mnuRegKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRegKey.Click
        RegLicense.ShowDialog()
    End Sub

    Public Sub mnuRegUser_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRegUser.Click
        RegUser.ShowDialog()
    End Sub
#End Region

#Region "受信メール設定 "
    ''' <summary>
    ''' Same timer handling as mnuConnectSet_Click: no automatic receive can start while the server
    ''' list is being edited.
    ''' </summary>
    Public Sub mnuServer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuServer.Click
        Timer1.Enabled = False

        ConnectList.ShowDialog()

        If autoConnectMode = 0 Then
            Timer1.Enabled = False
        Else
            Timer1.Enabled = True
        End If

    End Sub
#End Region



#Region "【バージョン情報】メニュー "
    Public Sub mnuVersion_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuVersion.Click
        AboutVersion.ShowDialog()
    End Sub
#End Region

    ''' <summary>
    ''' Opens the vendor site in the default browser; any failure is ignored.
    ''' </summary>
    Public Sub nmuHome_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nmuHome.Click
        Try
            System.Diagnostics.Process.Start("http://www.vendor.example/")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub nmuSupport_Click(sender As Object, e As EventArgs) Handles nmuSupport.Click
        Try
            ' The serial is sent as "key1-key2-key3"; with no registration this becomes "--".
            Dim strSerial As String = RegSerialKey1 & "-" & RegSerialKey2 & "-" & RegSerialKey3
            System.Diagnostics.Process.Start("http://www.vendor.example/software/support.php?serial=" & strSerial)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each click flips the sort direction regardless of which column was clicked. Columns 1
    ''' (ErrorCode) and 7 (To) sort on indexes 8 and 9, and every other column on its own index.
    ''' Assigning a new comparer makes the list re-sort immediately.
    ''' </summary>
    Private Sub ReceiveMailList_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles ReceiveMailList.ColumnClick
        Dim clickedCol As ColumnHeader = Me.ReceiveMailList.Columns(eventArgs.Column)
        With Me.ReceiveMailList
            'ソートの順序を反転する
            If .Sorting = SortOrder.Descending Then
                .Sorting = SortOrder.Ascending
            Else
                .Sorting = SortOrder.Descending
            End If
            ' ListViewItemComparer takes the direction from ListViewSort, as in FMailDel.
            ListViewSort = If(.Sorting = SortOrder.Ascending, 1, -1)

            If eventArgs.Column = 1 Then
                Me.ReceiveMailList.ListViewItemSorter = New ListViewItemComparer(8)
            ElseIf eventArgs.Column = 7 Then
                Me.ReceiveMailList.ListViewItemSorter = New ListViewItemComparer(9)
            Else
                Me.ReceiveMailList.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column)
            End If
        End With
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        ' The timer's 1 ms interval makes this a polling check. The timer is switched off during
        ' ExecCalvibex so ticks cannot start a second receive. It is switched back on according to
        ' the mode, which may have changed.
        Select Case DateTime.Compare(nextExecTime, Now)
            ' A compare result of -1 or 0 means the scheduled time has been reached or passed.
            Case -1, 0
                Timer1.Enabled = False

                ExecCalvibex(0, "")

                If autoConnectMode = 0 Then
                    Timer1.Enabled = False
                Else
                    Timer1.Enabled = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Toolbar buttons 1–4 call the receive, cancel, server settings and mail delete menu handlers,
    ''' so each behaves exactly like its menu item.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Call mnuMailGet_Click(mnuMailGet, New System.EventArgs())
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Call mnuCancel_Click(mnuCancel, New System.EventArgs())
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        Call mnuServer_Click(mnuServer, New System.EventArgs())
    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        Call mnuMailDel_Click(mnuMailDel, New System.EventArgs())
    End Sub

    Private Sub mnuRegServerKey_Click(sender As Object, e As EventArgs) Handles mnuRegServerKey.Click
        RegServerLicense.ShowDialog()
    End Sub

    Private Sub mnuRegClear_Click(sender As Object, e As EventArgs) Handles mnuRegClear.Click
        ' Any answer other than Cancel clears the registration. An exception inside the Try is
        ' ignored and leaves the fields cleared only as far as it got.
        If MessageBox.Show("ユーザー情報ならびにシリアルコードをクリアしてよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> DialogResult.Cancel Then
            Try
                ' Registry values are removed first. The in-memory copies are then emptied so the
                ' rest of the session sees the program as unregistered, and ModeFlag drops to 0.
                ClassRegistry.delMasterValue()

                RegUserName = ""
                RegGroupName = ""
                RegCodeNumber = ""

                RegSerialKey1 = ""
                RegSerialKey2 = ""
                RegSerialKey3 = ""
                RegSerialKey4 = ""
                RegSerialKey5 = ""
                RegSerialKey6 = ""

                mnuRegKey.Enabled = False
                mnuRegServerKey.Enabled = False
                mnuRegClear.Enabled = False
                ModeFlag = 0

            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub mnuPeriod_Click(sender As Object, e As EventArgs) Handles mnuPeriod.Click
        ' Show opens this window without blocking, unlike the ShowDialog calls elsewhere.
        FPeriod.Show()
    End Sub

    Private Sub mnuReceiveLog_Click(sender As Object, e As EventArgs) Handles mnuReceiveLog.Click
        FReceiveLog.Show()
    End Sub
    ''' <summary>
    ''' For each of the event, receive and error logs, the retention in days comes from the
    ''' registry, where -1 means not set and that log is skipped. Rows dated on or before today
    ''' minus that many days are first exported to a CSV in the common folder named with today's
    ''' date, then deleted. Example: a retention of 30 removes every row dated 30 or more days ago.
    ''' </summary>
    Private Sub LogDelete()
        Dim targetDate As Date = DateTime.Today
        Dim sqlCmdStr As String
        Dim oleDbConnection As New OleDbConnection
        Dim oleDbCommand As New OleDbCommand

        oleDbConnection.ConnectionString = setLogConnectionString()
        oleDbCommand.Connection = oleDbConnection
        oleDbConnection.Open()
        Try

        Dim backupFileName As String = ""
        Dim logSave1 As Short = ClassRegistry.getLogSave1()
        If logSave1 <> -1 Then
            Dim logsave1Date As Date = targetDate.AddDays(-1 * logSave1)
            ' The single positional parameter serves both the export and the delete for this log.
            ' It is cleared first so the previous log's cutoff is not sent as well.
            oleDbCommand.Parameters.Clear()
            oleDbCommand.Parameters.Add("@LimitDate", OleDbType.Date).Value = logsave1Date
            Try
                backupFileName = strCommonAppDataPath & "\eventLog" & targetDate.ToString("yyyyMMdd") & ".csv"
                oleDbCommand.CommandText = "SELECT * INTO [Text;Database=" & System.IO.Path.GetDirectoryName(backupFileName) & "\].[" & System.IO.Path.GetFileName(backupFileName) & "] FROM eventLog WHERE Date<=?"
                ' The same-day CSV is removed first so a second run that day can create it again.
                ' A failed export is swallowed, and the delete below still runs.
                IO.File.Delete(backupFileName)
                oleDbCommand.ExecuteNonQuery()

            Catch ex As Exception

            End Try
            sqlCmdStr = "DELETE FROM eventLog WHERE Date<=?"
            oleDbCommand.CommandText = sqlCmdStr
            oleDbCommand.ExecuteNonQuery()
        End If
        Dim logSave2 As Short = ClassRegistry.getLogSave2()
        If logSave2 <> -1 Then
            Dim logsave2Date As Date = targetDate.AddDays(-1 * logSave2)
            oleDbCommand.Parameters.Clear()
            oleDbCommand.Parameters.Add("@LimitDate", OleDbType.Date).Value = logsave2Date

            Try
                backupFileName = strCommonAppDataPath & "\receiveLog" & targetDate.ToString("yyyyMMdd") & ".csv"
                oleDbCommand.CommandText = "SELECT * INTO [Text;Database=" & System.IO.Path.GetDirectoryName(backupFileName) & "\].[" & System.IO.Path.GetFileName(backupFileName) & "] FROM receiveLog WHERE HeaderDate<=?"
                IO.File.Delete(backupFileName)
                oleDbCommand.ExecuteNonQuery()

            Catch ex As Exception

            End Try
            sqlCmdStr = "DELETE FROM receiveLog WHERE HeaderDate<=?"
            oleDbCommand.CommandText = sqlCmdStr
            oleDbCommand.ExecuteNonQuery()
        End If
        Dim logSave3 As Short = ClassRegistry.getLogSave3()
        If logSave3 <> -1 Then
            Dim logsave3Date As Date = targetDate.AddDays(-1 * logSave3)
            oleDbCommand.Parameters.Clear()
            oleDbCommand.Parameters.Add("@LimitDate", OleDbType.Date).Value = logsave3Date
            Try
                backupFileName = strCommonAppDataPath & "\errorLog" & targetDate.ToString("yyyyMMdd") & ".csv"
                oleDbCommand.CommandText = "SELECT * INTO [Text;Database=" & System.IO.Path.GetDirectoryName(backupFileName) & "\].[" & System.IO.Path.GetFileName(backupFileName) & "] FROM errorLog WHERE Date<=?"
                IO.File.Delete(backupFileName)
                oleDbCommand.ExecuteNonQuery()

            Catch ex As Exception

            End Try
            sqlCmdStr = "DELETE FROM errorLog WHERE Date<=?"
            oleDbCommand.CommandText = sqlCmdStr
            oleDbCommand.ExecuteNonQuery()
        End If
        ' Or evaluates all three checks, and a single unset value rewrites all three retentions to
        ' 30 days, including ones that were already set.
        If logSave1 = -1 Or logSave2 = -1 Or logSave3 = -1 Then
            ' 30日保存をデフォルト指定
            Call ClassRegistry.setLogSave(30, 30, 30)
        End If
        Finally
            oleDbConnection.Close()
        End Try

    End Sub
    Private Sub mnuLogDelete_Click(sender As Object, e As EventArgs) Handles mnuLogDelete.Click
        RegLogDelete.ShowDialog()
    End Sub

    Private Sub mnuSystemFile_Click(sender As Object, e As EventArgs) Handles mnuSystemFile.Click
        ' Restarted only once the dialog's loop has ended: closing the window then ends this program (lock
        ' released, position saved) before Application.Restart starts the next one.
        If DialogMode.ShowDialog() = DialogResult.Retry Then
            Me.Close()
            Application.Restart()
        End If
    End Sub


    Private Sub mnuAccdbFile_Click(sender As Object, e As EventArgs) Handles mnuAccdbFile.Click
        FAccessMake.ShowDialog()
    End Sub
    Private Sub mnuAccdbSet_Click(sender As Object, e As EventArgs) Handles mnuAccdbSet.Click
        FAccessFile.ShowDialog()
    End Sub
    Private Sub mnuAddField_Click_1(sender As Object, e As EventArgs) Handles mnuAddField.Click
        PartOption2.ShowDialog()
    End Sub
    Private Sub mnuRuleExport_Click(sender As Object, e As EventArgs) Handles mnuRuleExport.Click
        ' Exports ConnectRule through the text driver's SELECT INTO. The connection opens only
        ' after a file is chosen; Cancel leaves through Exit Sub, and Finally still closes the
        ' connection.
        Dim oleDbConnection As New OleDbConnection(setDefNbitConnectionString())
        Dim oleDbCommand As New OleDbCommand
        Try

            oleDbCommand.Connection = oleDbConnection
            Dim saveDlg As New SaveFileDialog()

            With saveDlg
                .Title = "受信メール設定CSV出力"
                .FileName = "bpp_rule" & Now.ToString("yyyyMMdd") & ".csv"
                .Filter = "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
                .FilterIndex = 1
                .RestoreDirectory = True
                Dim targetFile As String

                If .ShowDialog() = DialogResult.OK Then
                    targetFile = .FileName

                    oleDbConnection.Open()

                    oleDbCommand.CommandText = "SELECT * INTO [Text;Database=" & System.IO.Path.GetDirectoryName(targetFile) & "\].[" & System.IO.Path.GetFileName(targetFile) & "] FROM ConnectRule"
                    ' An existing target file is deleted first so SELECT INTO can create it anew.
                    System.IO.File.Delete(targetFile)

                    oleDbCommand.ExecuteNonQuery()
                    MessageBox.Show("受信メール設定のエクスポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    'キャンセル時は終了
                    Exit Sub
                End If
            End With

            saveDlg.Dispose()

        Catch ex As Exception
            MessageBox.Show("受信メール設定をCSV形式でエクスポートする際ににエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            If oleDbConnection IsNot Nothing Then
                oleDbConnection.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Imports rule rows from a CSV whose first line holds the column names. Rows whose SettingName
    ''' already exists in ConnectRule are skipped, so existing settings are never overwritten. Any
    ''' error shows one message, and rows inserted before it stay in place.
    ''' </summary>
    Private Sub mnuRuleImport_Click(sender As Object, e As EventArgs) Handles mnuRuleImport.Click
        Dim oleDbConnection As New OleDbConnection(setDefNbitConnectionString())
        Dim oleDbCommand As New OleDbCommand
        Dim fileOleDbConnection As New OleDbConnection
        Dim fileOleDbCommand As New OleDbCommand
        Dim targetTable As String
        Try
            oleDbConnection.Open()
            oleDbCommand.Connection = oleDbConnection
            Dim openDlg As New OpenFileDialog()

            With openDlg
                .Title = "受信メール設定CSV選択"
                .Filter = "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
                .FilterIndex = 1
                .RestoreDirectory = True

                If .ShowDialog() = DialogResult.OK Then
                    targetTable = .FileName
                Else
                    'キャンセル時は終了
                    GoTo ImportFunctionEnd
                End If
            End With

            ' The folder is the text driver's data source, and the file name is used as the table
            ' name in the SELECT below.
            fileOleDbConnection.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & System.IO.Path.GetDirectoryName(targetTable) & "\;Extended Properties=""text;HDR=Yes;FMT=Delimited;"";"
            fileOleDbConnection.Open()
            Dim cmd2OleDb As OleDbCommand = New OleDbCommand()
            cmd2OleDb.Connection = fileOleDbConnection
            cmd2OleDb.CommandType = CommandType.Text
            cmd2OleDb.CommandText = "SELECT * FROM [" & System.IO.Path.GetFileName(targetTable) & "]"
            Dim rd As OleDbDataReader = cmd2OleDb.ExecuteReader()

            'csvに設定している行の数だけループ
            While rd.Read()
                oleDbCommand.CommandText = "SELECT Count(SettingName) FROM ConnectRule WHERE SettingName = ?;"
                oleDbCommand.Parameters.Clear()
                ' The SettingName column must exist in the CSV; a missing column throws and ends
                ' the import through the catch.
                oleDbCommand.Parameters.AddWithValue("@SettingName", rd.Item("SettingName").ToString())
                'データが存在しない場合のみinsert実行
                If oleDbCommand.ExecuteScalar() = 0 Then
                    Dim fieldName As String = ""
                    Dim fieldStr As String = ""
                    Dim loopCnt As Integer = 0
                    ' The count query's parameter is cleared so the insert values fill the
                    ' positional ? marks from the first one.
                    oleDbCommand.Parameters.Clear()
                    ' Column 0 of the CSV is skipped. Example: a header "ID,SettingName,Server"
                    ' builds INSERT INTO ConnectRule (SettingName,Server) VALUES (?,?). Text
                    ' columns are passed as strings and other columns with their read types.
                    For loopCnt = 1 To rd.FieldCount - 1
                        If loopCnt > 1 Then
                            fieldName &= ","
                            fieldStr &= ","
                        End If
                        fieldName &= rd.GetName(loopCnt)
                        fieldStr &= "?"
                        If rd.GetFieldType(loopCnt) Is GetType(String) Then
                            oleDbCommand.Parameters.AddWithValue("@p" & loopCnt, rd.Item(loopCnt).ToString())
                        Else
                            oleDbCommand.Parameters.AddWithValue("@p" & loopCnt, rd.Item(loopCnt))
                        End If
                    Next loopCnt
                    oleDbCommand.CommandText = "INSERT INTO ConnectRule (" & fieldName & ") VALUES (" & fieldStr & ");"
                    oleDbCommand.ExecuteNonQuery()
                End If
            End While
            ' The reader is closed before the message; the file connection itself is closed in
            ' Finally.
            rd.Close()
            MessageBox.Show("受信メール設定のインポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

ImportFunctionEnd:
            openDlg.Dispose()

        Catch ex As Exception
            MessageBox.Show("受信メール設定をインポートする際にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            If oleDbConnection IsNot Nothing Then
                oleDbConnection.Close()
            End If
            If fileOleDbConnection IsNot Nothing Then
                fileOleDbConnection.Close()
            End If
        End Try

    End Sub
End Class
