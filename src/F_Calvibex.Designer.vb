<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class F_Calvibex
	Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナによって生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'この呼び出しは、Windows フォーム デザイナで必要です。
		InitializeComponent()
		Form_Initialize_Renamed()
	End Sub
	'フォームは、コンポーネント一覧をクリーンアップするために dispose をオーバーライド
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Public WithEvents ImageList1 As System.Windows.Forms.ImageList
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
	Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
	Public CommonDialog1Font As System.Windows.Forms.FontDialog
	Public CommonDialog1Color As System.Windows.Forms.ColorDialog
    Public CommonDialog1Print As System.Windows.Forms.PrintDialog
	Public WithEvents Account As System.Windows.Forms.ComboBox
    Public WithEvents _ReceiveMailList_ColumnHeader_0 As System.Windows.Forms.ColumnHeader
    Public WithEvents _ReceiveMailList_ColumnHeader_1 As System.Windows.Forms.ColumnHeader
    Public WithEvents _ReceiveMailList_ColumnHeader_2 As System.Windows.Forms.ColumnHeader
    Public WithEvents _ReceiveMailList_ColumnHeader_3 As System.Windows.Forms.ColumnHeader
    Public WithEvents _ReceiveMailList_ColumnHeader_4 As System.Windows.Forms.ColumnHeader
    Public WithEvents _ReceiveMailList_ColumnHeader_5 As System.Windows.Forms.ColumnHeader
    Public WithEvents _ReceiveMailList_ColumnHeader_6 As System.Windows.Forms.ColumnHeader
    Public WithEvents _ReceiveMailList_ColumnHeader_7 As System.Windows.Forms.ColumnHeader
    Public WithEvents _ReceiveMailList_ColumnHeader_8 As System.Windows.Forms.ColumnHeader
    Public WithEvents _ReceiveMailList_ColumnHeader_9 As System.Windows.Forms.ColumnHeader
	Public WithEvents ReceiveMailList As System.Windows.Forms.ListView
	Public WithEvents lblState As System.Windows.Forms.Label
	Public WithEvents mnuEventLog As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuErrLog As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuLookdb As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuMailGet As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuCancel As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuConnect As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuServer As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuConnectSet As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuEstablish As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuMailDel As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuHosyu As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuRegUser As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuRegKey As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuReg As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuVersion As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents nmuHome As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuOther As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_Calvibex))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Account = New System.Windows.Forms.ComboBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog()
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog()
        Me.CommonDialog1Font = New System.Windows.Forms.FontDialog()
        Me.CommonDialog1Color = New System.Windows.Forms.ColorDialog()
        Me.CommonDialog1Print = New System.Windows.Forms.PrintDialog()
        Me.ReceiveMailList = New System.Windows.Forms.ListView()
        Me._ReceiveMailList_ColumnHeader_0 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._ReceiveMailList_ColumnHeader_1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._ReceiveMailList_ColumnHeader_2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._ReceiveMailList_ColumnHeader_3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._ReceiveMailList_ColumnHeader_4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._ReceiveMailList_ColumnHeader_5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._ReceiveMailList_ColumnHeader_6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._ReceiveMailList_ColumnHeader_7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._ReceiveMailList_ColumnHeader_8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._ReceiveMailList_ColumnHeader_9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblState = New System.Windows.Forms.Label()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEventLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReceiveLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuErrLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLookdb = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMailGet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPeriod = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEstablish = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConnectSet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLogDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRuleExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRuleImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccdbFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccdbSet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddField = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHosyu = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMailDel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRegUser = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRegKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRegServerKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRegClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOther = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVersion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.nmuSupport = New System.Windows.Forms.ToolStripMenuItem()
        Me.nmuHome = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTEST = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MainMenu1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Account
        '
        Me.Account.BackColor = System.Drawing.SystemColors.Window
        Me.Account.Cursor = System.Windows.Forms.Cursors.Default
        Me.Account.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Account.Location = New System.Drawing.Point(784, 55)
        Me.Account.Name = "Account"
        Me.Account.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Account.Size = New System.Drawing.Size(73, 20)
        Me.Account.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.Account, "Acount")
        Me.Account.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(312, 55)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(447, 19)
        Me.ProgressBar1.TabIndex = 6
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'ReceiveMailList
        '
        Me.ReceiveMailList.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.ReceiveMailList.BackColor = System.Drawing.SystemColors.Window
        Me.ReceiveMailList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me._ReceiveMailList_ColumnHeader_0, Me._ReceiveMailList_ColumnHeader_1, Me._ReceiveMailList_ColumnHeader_2, Me._ReceiveMailList_ColumnHeader_3, Me._ReceiveMailList_ColumnHeader_4, Me._ReceiveMailList_ColumnHeader_5, Me._ReceiveMailList_ColumnHeader_6, Me._ReceiveMailList_ColumnHeader_7, Me._ReceiveMailList_ColumnHeader_8, Me._ReceiveMailList_ColumnHeader_9})
        Me.ReceiveMailList.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ReceiveMailList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ReceiveMailList.FullRowSelect = True
        Me.ReceiveMailList.LabelEdit = True
        Me.ReceiveMailList.LabelWrap = False
        Me.ReceiveMailList.Location = New System.Drawing.Point(0, 80)
        Me.ReceiveMailList.Name = "ReceiveMailList"
        Me.ReceiveMailList.Size = New System.Drawing.Size(951, 537)
        Me.ReceiveMailList.TabIndex = 7
        Me.ReceiveMailList.UseCompatibleStateImageBehavior = False
        Me.ReceiveMailList.View = System.Windows.Forms.View.Details
        '
        '_ReceiveMailList_ColumnHeader_0
        '
        Me._ReceiveMailList_ColumnHeader_0.Text = "ID"
        Me._ReceiveMailList_ColumnHeader_0.Width = 43
        '
        '_ReceiveMailList_ColumnHeader_1
        '
        Me._ReceiveMailList_ColumnHeader_1.Text = "ErrorCode"
        Me._ReceiveMailList_ColumnHeader_1.Width = 77
        '
        '_ReceiveMailList_ColumnHeader_2
        '
        Me._ReceiveMailList_ColumnHeader_2.Text = "From"
        Me._ReceiveMailList_ColumnHeader_2.Width = 201
        '
        '_ReceiveMailList_ColumnHeader_3
        '
        Me._ReceiveMailList_ColumnHeader_3.Text = "Subject"
        Me._ReceiveMailList_ColumnHeader_3.Width = 234
        '
        '_ReceiveMailList_ColumnHeader_4
        '
        Me._ReceiveMailList_ColumnHeader_4.Text = "Date"
        Me._ReceiveMailList_ColumnHeader_4.Width = 101
        '
        '_ReceiveMailList_ColumnHeader_5
        '
        Me._ReceiveMailList_ColumnHeader_5.Text = "Type"
        Me._ReceiveMailList_ColumnHeader_5.Width = 68
        '
        '_ReceiveMailList_ColumnHeader_6
        '
        Me._ReceiveMailList_ColumnHeader_6.Text = "Size"
        Me._ReceiveMailList_ColumnHeader_6.Width = 58
        '
        '_ReceiveMailList_ColumnHeader_7
        '
        Me._ReceiveMailList_ColumnHeader_7.Text = "To"
        Me._ReceiveMailList_ColumnHeader_7.Width = 170
        '
        '_ReceiveMailList_ColumnHeader_8
        '
        Me._ReceiveMailList_ColumnHeader_8.Text = "SortID"
        Me._ReceiveMailList_ColumnHeader_8.Width = 0
        '
        '_ReceiveMailList_ColumnHeader_9
        '
        Me._ReceiveMailList_ColumnHeader_9.Text = "SortSize"
        Me._ReceiveMailList_ColumnHeader_9.Width = 0
        '
        'lblState
        '
        Me.lblState.BackColor = System.Drawing.SystemColors.Control
        Me.lblState.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblState.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblState.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblState.Location = New System.Drawing.Point(8, 55)
        Me.lblState.Name = "lblState"
        Me.lblState.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblState.Size = New System.Drawing.Size(297, 19)
        Me.lblState.TabIndex = 0
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuConnect, Me.mnuEstablish, Me.mnuTool, Me.mnuHosyu, Me.mnuReg, Me.mnuOther})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(950, 24)
        Me.MainMenu1.TabIndex = 24
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEventLog, Me.mnuReceiveLog, Me.mnuErrLog, Me.mnuLookdb, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(70, 20)
        Me.mnuFile.Text = "ファイル(&F)"
        '
        'mnuEventLog
        '
        Me.mnuEventLog.Name = "mnuEventLog"
        Me.mnuEventLog.Size = New System.Drawing.Size(198, 22)
        Me.mnuEventLog.Text = "イベントログ(&L)"
        '
        'mnuReceiveLog
        '
        Me.mnuReceiveLog.Name = "mnuReceiveLog"
        Me.mnuReceiveLog.Size = New System.Drawing.Size(198, 22)
        Me.mnuReceiveLog.Text = "受信メールログ(&R)"
        '
        'mnuErrLog
        '
        Me.mnuErrLog.Name = "mnuErrLog"
        Me.mnuErrLog.Size = New System.Drawing.Size(198, 22)
        Me.mnuErrLog.Text = "エラーメールログ(&E)"
        '
        'mnuLookdb
        '
        Me.mnuLookdb.Name = "mnuLookdb"
        Me.mnuLookdb.Size = New System.Drawing.Size(198, 22)
        Me.mnuLookdb.Text = "データベース出力閲覧(&O)"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(198, 22)
        Me.mnuExit.Text = "終了(&X)"
        '
        'mnuConnect
        '
        Me.mnuConnect.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMailGet, Me.mnuPeriod, Me.mnuCancel})
        Me.mnuConnect.Name = "mnuConnect"
        Me.mnuConnect.Size = New System.Drawing.Size(61, 20)
        Me.mnuConnect.Text = "接続(&C)"
        '
        'mnuMailGet
        '
        Me.mnuMailGet.Name = "mnuMailGet"
        Me.mnuMailGet.Size = New System.Drawing.Size(166, 22)
        Me.mnuMailGet.Text = "受信処理開始(&M)"
        '
        'mnuPeriod
        '
        Me.mnuPeriod.Name = "mnuPeriod"
        Me.mnuPeriod.Size = New System.Drawing.Size(166, 22)
        Me.mnuPeriod.Text = "日時指定受信(&P)"
        '
        'mnuCancel
        '
        Me.mnuCancel.Name = "mnuCancel"
        Me.mnuCancel.Size = New System.Drawing.Size(166, 22)
        Me.mnuCancel.Text = "処理中止(&S)"
        '
        'mnuEstablish
        '
        Me.mnuEstablish.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuServer, Me.mnuConnectSet, Me.mnuLogDelete, Me.mnuSystemFile, Me.mnuRuleExport, Me.mnuRuleImport})
        Me.mnuEstablish.Name = "mnuEstablish"
        Me.mnuEstablish.Size = New System.Drawing.Size(60, 20)
        Me.mnuEstablish.Text = "設定(&E)"
        '
        'mnuServer
        '
        Me.mnuServer.Name = "mnuServer"
        Me.mnuServer.Size = New System.Drawing.Size(221, 22)
        Me.mnuServer.Text = "受信メール設定(&A)"
        '
        'mnuConnectSet
        '
        Me.mnuConnectSet.Name = "mnuConnectSet"
        Me.mnuConnectSet.Size = New System.Drawing.Size(221, 22)
        Me.mnuConnectSet.Text = "接続設定(&C)"
        '
        'mnuLogDelete
        '
        Me.mnuLogDelete.Name = "mnuLogDelete"
        Me.mnuLogDelete.Size = New System.Drawing.Size(221, 22)
        Me.mnuLogDelete.Text = "ログ削除ルール設定(D)"
        '
        'mnuSystemFile
        '
        Me.mnuSystemFile.Name = "mnuSystemFile"
        Me.mnuSystemFile.Size = New System.Drawing.Size(221, 22)
        Me.mnuSystemFile.Text = "システムファイル選択(&Q)"
        '
        'mnuRuleExport
        '
        Me.mnuRuleExport.Name = "mnuRuleExport"
        Me.mnuRuleExport.Size = New System.Drawing.Size(221, 22)
        Me.mnuRuleExport.Text = "受信メール設定エクスポート(&E)"
        '
        'mnuRuleImport
        '
        Me.mnuRuleImport.Name = "mnuRuleImport"
        Me.mnuRuleImport.Size = New System.Drawing.Size(221, 22)
        Me.mnuRuleImport.Text = "受信メール設定インポート(&I)"
        '
        'mnuTool
        '
        Me.mnuTool.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAccdbFile, Me.mnuAccdbSet, Me.mnuAddField})
        Me.mnuTool.Name = "mnuTool"
        Me.mnuTool.Size = New System.Drawing.Size(66, 20)
        Me.mnuTool.Text = "ツール(&T)"
        '
        'mnuAccdbFile
        '
        Me.mnuAccdbFile.Name = "mnuAccdbFile"
        Me.mnuAccdbFile.Size = New System.Drawing.Size(229, 22)
        Me.mnuAccdbFile.Text = "ACCESSファイル新規作成(&M)"
        '
        'mnuAccdbSet
        '
        Me.mnuAccdbSet.Name = "mnuAccdbSet"
        Me.mnuAccdbSet.Size = New System.Drawing.Size(229, 22)
        Me.mnuAccdbSet.Text = "ACCESSファイル設定(&S)"
        '
        'mnuAddField
        '
        Me.mnuAddField.Name = "mnuAddField"
        Me.mnuAddField.Size = New System.Drawing.Size(229, 22)
        Me.mnuAddField.Text = "ACCESSフィールド自動作成(&F)"
        '
        'mnuHosyu
        '
        Me.mnuHosyu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMailDel})
        Me.mnuHosyu.Name = "mnuHosyu"
        Me.mnuHosyu.Size = New System.Drawing.Size(61, 20)
        Me.mnuHosyu.Text = "保守(&S)"
        '
        'mnuMailDel
        '
        Me.mnuMailDel.Name = "mnuMailDel"
        Me.mnuMailDel.Size = New System.Drawing.Size(179, 22)
        Me.mnuMailDel.Text = "メールボックス保守(&D)"
        '
        'mnuReg
        '
        Me.mnuReg.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRegUser, Me.mnuRegKey, Me.mnuRegServerKey, Me.mnuRegClear})
        Me.mnuReg.Name = "mnuReg"
        Me.mnuReg.Size = New System.Drawing.Size(61, 20)
        Me.mnuReg.Text = "登録(&R)"
        '
        'mnuRegUser
        '
        Me.mnuRegUser.Name = "mnuRegUser"
        Me.mnuRegUser.Size = New System.Drawing.Size(177, 22)
        Me.mnuRegUser.Text = "ユーザー情報(&U)"
        '
        'mnuRegKey
        '
        Me.mnuRegKey.Name = "mnuRegKey"
        Me.mnuRegKey.Size = New System.Drawing.Size(177, 22)
        Me.mnuRegKey.Text = "ライセンス(&L)"
        '
        'mnuRegServerKey
        '
        Me.mnuRegServerKey.Name = "mnuRegServerKey"
        Me.mnuRegServerKey.Size = New System.Drawing.Size(177, 22)
        Me.mnuRegServerKey.Text = "サーバーライセンス(&S)"
        '
        'mnuRegClear
        '
        Me.mnuRegClear.Name = "mnuRegClear"
        Me.mnuRegClear.Size = New System.Drawing.Size(177, 22)
        Me.mnuRegClear.Text = "登録情報クリア(&C)"
        '
        'mnuOther
        '
        Me.mnuOther.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVersion, Me.mnuHelp, Me.nmuSupport, Me.nmuHome, Me.mnuTEST})
        Me.mnuOther.Name = "mnuOther"
        Me.mnuOther.Size = New System.Drawing.Size(69, 20)
        Me.mnuOther.Text = "その他(&O)"
        '
        'mnuVersion
        '
        Me.mnuVersion.Name = "mnuVersion"
        Me.mnuVersion.Size = New System.Drawing.Size(203, 22)
        Me.mnuVersion.Text = "バージョン情報(&A)"
        '
        'mnuHelp
        '
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(203, 22)
        Me.mnuHelp.Text = "ヘルプファイル(&H)"
        '
        'nmuSupport
        '
        Me.nmuSupport.Name = "nmuSupport"
        Me.nmuSupport.Size = New System.Drawing.Size(203, 22)
        Me.nmuSupport.Text = "サポートフォーム(&S)"
        '
        'nmuHome
        '
        Me.nmuHome.Name = "nmuHome"
        Me.nmuHome.Size = New System.Drawing.Size(203, 22)
        Me.nmuHome.Text = "サンプル社(&W)"
        '
        'mnuTEST
        '
        Me.mnuTEST.Name = "mnuTEST"
        Me.mnuTEST.Size = New System.Drawing.Size(203, 22)
        Me.mnuTEST.Text = "TEST"
        Me.mnuTEST.Visible = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripSeparator1, Me.ToolStripButton2, Me.ToolStripSeparator2, Me.ToolStripButton3, Me.ToolStripSeparator3, Me.ToolStripButton4, Me.ToolStripSeparator4})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(950, 25)
        Me.ToolStrip1.TabIndex = 25
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(107, 22)
        Me.ToolStripButton1.Text = "受信処理開始　"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(75, 22)
        Me.ToolStripButton2.Text = "処理中止"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(103, 22)
        Me.ToolStripButton3.Text = "受信メール設定"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(113, 22)
        Me.ToolStripButton4.Text = "メールボックス保守"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'F_Calvibex
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(950, 584)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Account)
        Me.Controls.Add(Me.ReceiveMailList)
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.MainMenu1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(11, 57)
        Me.Name = "F_Calvibex"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "PeltaVo"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents nmuSupport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRegServerKey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRegClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTEST As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPeriod As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReceiveLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLogDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTool As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccdbFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAccdbSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddField As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRuleExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRuleImport As System.Windows.Forms.ToolStripMenuItem
#End Region
End Class
