<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FGrid
#Region "Windows フォーム デザイナで生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()
	End Sub
	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
	Public WithEvents RowAdd_Button As System.Windows.Forms.Button
	Public WithEvents RowInsert_Button As System.Windows.Forms.Button
	Public WithEvents Clear_Button As System.Windows.Forms.Button
	Public WithEvents Delete_Button As System.Windows.Forms.Button
	Public WithEvents Read_Button As System.Windows.Forms.Button
	Public WithEvents TargetRow As System.Windows.Forms.TextBox
	Public WithEvents _ListView1_ColumnHeader_1 As System.Windows.Forms.ColumnHeader
	Public WithEvents ListView1 As System.Windows.Forms.ListView
	Public WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
	Public WithEvents Text1 As System.Windows.Forms.TextBox
	Public WithEvents CLOSE_Button As System.Windows.Forms.Button
	Public WithEvents Cancel_Button As System.Windows.Forms.Button
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuClear As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuAllClear As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuRowInsert As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuRowAdd As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuInsert As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。  
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FGrid))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.RowAdd_Button = New System.Windows.Forms.Button()
		Me.RowInsert_Button = New System.Windows.Forms.Button()
		Me.Clear_Button = New System.Windows.Forms.Button()
		Me.Delete_Button = New System.Windows.Forms.Button()
		Me.Read_Button = New System.Windows.Forms.Button()
		Me.CLOSE_Button = New System.Windows.Forms.Button()
		Me.Cancel_Button = New System.Windows.Forms.Button()
		Me.TargetRow = New System.Windows.Forms.TextBox()
		Me.ListView1 = New System.Windows.Forms.ListView()
		Me._ListView1_ColumnHeader_1 = New System.Windows.Forms.ColumnHeader()
		Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
		Me.Text1 = New System.Windows.Forms.TextBox()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
		Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuClear = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuAllClear = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuInsert = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuRowInsert = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuRowAdd = New System.Windows.Forms.ToolStripMenuItem()
		Me.DataGridView1 = New System.Windows.Forms.DataGridView()
		Me.受信メールの項目名 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.データベースのフィールド名 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.MainMenu1.SuspendLayout()
		CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'RowAdd_Button
		'
		Me.RowAdd_Button.BackColor = System.Drawing.SystemColors.Control
		Me.RowAdd_Button.Cursor = System.Windows.Forms.Cursors.Default
		Me.RowAdd_Button.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.RowAdd_Button.ForeColor = System.Drawing.SystemColors.ControlText
		Me.RowAdd_Button.Location = New System.Drawing.Point(580, 210)
		Me.RowAdd_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.RowAdd_Button.Name = "RowAdd_Button"
		Me.RowAdd_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.RowAdd_Button.Size = New System.Drawing.Size(141, 31)
		Me.RowAdd_Button.TabIndex = 14
		Me.RowAdd_Button.Text = "行追加(&A)"
		Me.ToolTip1.SetToolTip(Me.RowAdd_Button, "末尾に行を追加します。")
		Me.RowAdd_Button.UseVisualStyleBackColor = False
		'
		'RowInsert_Button
		'
		Me.RowInsert_Button.BackColor = System.Drawing.SystemColors.Control
		Me.RowInsert_Button.Cursor = System.Windows.Forms.Cursors.Default
		Me.RowInsert_Button.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.RowInsert_Button.ForeColor = System.Drawing.SystemColors.ControlText
		Me.RowInsert_Button.Location = New System.Drawing.Point(580, 160)
		Me.RowInsert_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.RowInsert_Button.Name = "RowInsert_Button"
		Me.RowInsert_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.RowInsert_Button.Size = New System.Drawing.Size(141, 31)
		Me.RowInsert_Button.TabIndex = 13
		Me.RowInsert_Button.Text = "行挿入(&I)"
		Me.ToolTip1.SetToolTip(Me.RowInsert_Button, "選択された行の前に行を挿入します。")
		Me.RowInsert_Button.UseVisualStyleBackColor = False
		'
		'Clear_Button
		'
		Me.Clear_Button.BackColor = System.Drawing.SystemColors.Control
		Me.Clear_Button.Cursor = System.Windows.Forms.Cursors.Default
		Me.Clear_Button.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.Clear_Button.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Clear_Button.Location = New System.Drawing.Point(580, 110)
		Me.Clear_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Clear_Button.Name = "Clear_Button"
		Me.Clear_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Clear_Button.Size = New System.Drawing.Size(141, 31)
		Me.Clear_Button.TabIndex = 12
		Me.Clear_Button.Text = "行クリア(&C)"
		Me.ToolTip1.SetToolTip(Me.Clear_Button, "選択された行の値をクリアします。")
		Me.Clear_Button.UseVisualStyleBackColor = False
		'
		'Delete_Button
		'
		Me.Delete_Button.BackColor = System.Drawing.SystemColors.Control
		Me.Delete_Button.Cursor = System.Windows.Forms.Cursors.Default
		Me.Delete_Button.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.Delete_Button.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Delete_Button.Location = New System.Drawing.Point(580, 60)
		Me.Delete_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Delete_Button.Name = "Delete_Button"
		Me.Delete_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Delete_Button.Size = New System.Drawing.Size(141, 31)
		Me.Delete_Button.TabIndex = 11
		Me.Delete_Button.Text = "行削除(&D)"
		Me.ToolTip1.SetToolTip(Me.Delete_Button, "選択された行を削除します。")
		Me.Delete_Button.UseVisualStyleBackColor = False
		'
		'Read_Button
		'
		Me.Read_Button.BackColor = System.Drawing.SystemColors.Control
		Me.Read_Button.Cursor = System.Windows.Forms.Cursors.Default
		Me.Read_Button.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.Read_Button.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Read_Button.Location = New System.Drawing.Point(16, 656)
		Me.Read_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Read_Button.Name = "Read_Button"
		Me.Read_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Read_Button.Size = New System.Drawing.Size(178, 31)
		Me.Read_Button.TabIndex = 7
		Me.Read_Button.Text = "メールテキスト読込み"
		Me.ToolTip1.SetToolTip(Me.Read_Button, "サンプルメールのテキストを読み込みます。")
		Me.Read_Button.UseVisualStyleBackColor = False
		'
		'CLOSE_Button
		'
		Me.CLOSE_Button.BackColor = System.Drawing.SystemColors.Control
		Me.CLOSE_Button.Cursor = System.Windows.Forms.Cursors.Default
		Me.CLOSE_Button.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.CLOSE_Button.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CLOSE_Button.Location = New System.Drawing.Point(548, 656)
		Me.CLOSE_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.CLOSE_Button.Name = "CLOSE_Button"
		Me.CLOSE_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CLOSE_Button.Size = New System.Drawing.Size(94, 31)
		Me.CLOSE_Button.TabIndex = 2
		Me.CLOSE_Button.Text = "OK"
		Me.ToolTip1.SetToolTip(Me.CLOSE_Button, "定義ファイルを保存して終了します。")
		Me.CLOSE_Button.UseVisualStyleBackColor = False
		'
		'Cancel_Button
		'
		Me.Cancel_Button.BackColor = System.Drawing.SystemColors.Control
		Me.Cancel_Button.Cursor = System.Windows.Forms.Cursors.Default
		Me.Cancel_Button.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.Cancel_Button.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Cancel_Button.Location = New System.Drawing.Point(660, 656)
		Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Cancel_Button.Name = "Cancel_Button"
		Me.Cancel_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Cancel_Button.Size = New System.Drawing.Size(94, 31)
		Me.Cancel_Button.TabIndex = 1
		Me.Cancel_Button.Text = "キャンセル"
		Me.ToolTip1.SetToolTip(Me.Cancel_Button, "定義ファイルの編集をキャンセルして終了します。")
		Me.Cancel_Button.UseVisualStyleBackColor = False
		'
		'TargetRow
		'
		Me.TargetRow.AcceptsReturn = True
		Me.TargetRow.BackColor = System.Drawing.SystemColors.Window
		Me.TargetRow.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TargetRow.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TargetRow.Location = New System.Drawing.Point(231, 666)
		Me.TargetRow.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.TargetRow.MaxLength = 0
		Me.TargetRow.Name = "TargetRow"
		Me.TargetRow.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TargetRow.Size = New System.Drawing.Size(19, 23)
		Me.TargetRow.TabIndex = 6
		Me.TargetRow.Visible = False
		'
		'ListView1
		'
		Me.ListView1.BackColor = System.Drawing.SystemColors.Window
		Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me._ListView1_ColumnHeader_1})
		Me.ListView1.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.ListView1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.ListView1.GridLines = True
		Me.ListView1.LabelEdit = True
		Me.ListView1.LabelWrap = False
		Me.ListView1.Location = New System.Drawing.Point(548, 370)
		Me.ListView1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.ListView1.Name = "ListView1"
		Me.ListView1.Size = New System.Drawing.Size(206, 278)
		Me.ListView1.TabIndex = 5
		Me.ListView1.UseCompatibleStateImageBehavior = False
		Me.ListView1.View = System.Windows.Forms.View.Details
		'
		'_ListView1_ColumnHeader_1
		'
		Me._ListView1_ColumnHeader_1.Text = "出力フィールド名"
		Me._ListView1_ColumnHeader_1.Width = 259
		'
		'RichTextBox1
		'
		Me.RichTextBox1.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.RichTextBox1.Location = New System.Drawing.Point(16, 370)
		Me.RichTextBox1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.RichTextBox1.Name = "RichTextBox1"
		Me.RichTextBox1.Size = New System.Drawing.Size(523, 278)
		Me.RichTextBox1.TabIndex = 4
		Me.RichTextBox1.Text = ""
		'
		'Text1
		'
		Me.Text1.AcceptsReturn = True
		Me.Text1.BackColor = System.Drawing.SystemColors.Window
		Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Text1.Location = New System.Drawing.Point(580, 311)
		Me.Text1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Text1.MaxLength = 0
		Me.Text1.Name = "Text1"
		Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text1.Size = New System.Drawing.Size(122, 23)
		Me.Text1.TabIndex = 3
		Me.Text1.Visible = False
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(14, 34)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(206, 21)
		Me.Label3.TabIndex = 10
		Me.Label3.Text = "定義ファイル"
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(16, 350)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(206, 21)
		Me.Label1.TabIndex = 9
		Me.Label1.Text = "取込対象メールサンプル"
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(548, 350)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(206, 21)
		Me.Label2.TabIndex = 8
		Me.Label2.Text = "データベースのフィールド名"
		'
		'MainMenu1
		'
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuInsert})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
		Me.MainMenu1.Size = New System.Drawing.Size(768, 26)
		Me.MainMenu1.TabIndex = 15
		'
		'mnuFile
		'
		Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExit})
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Size = New System.Drawing.Size(85, 22)
		Me.mnuFile.Text = "ファイル(&F)"
		'
		'mnuExit
		'
		Me.mnuExit.Name = "mnuExit"
		Me.mnuExit.Size = New System.Drawing.Size(130, 22)
		Me.mnuExit.Text = "閉じる(&X)"
		'
		'mnuEdit
		'
		Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDelete, Me.mnuClear, Me.mnuAllClear})
		Me.mnuEdit.Name = "mnuEdit"
		Me.mnuEdit.Size = New System.Drawing.Size(61, 22)
		Me.mnuEdit.Text = "編集(&E)"
		'
		'mnuDelete
		'
		Me.mnuDelete.Name = "mnuDelete"
		Me.mnuDelete.Size = New System.Drawing.Size(165, 22)
		Me.mnuDelete.Text = "行削除(&D)"
		'
		'mnuClear
		'
		Me.mnuClear.Name = "mnuClear"
		Me.mnuClear.Size = New System.Drawing.Size(165, 22)
		Me.mnuClear.Text = "行クリア(&C)"
		'
		'mnuAllClear
		'
		Me.mnuAllClear.Name = "mnuAllClear"
		Me.mnuAllClear.Size = New System.Drawing.Size(165, 22)
		Me.mnuAllClear.Text = "すべてクリア(&P)"
		'
		'mnuInsert
		'
		Me.mnuInsert.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRowInsert, Me.mnuRowAdd})
		Me.mnuInsert.Name = "mnuInsert"
		Me.mnuInsert.Size = New System.Drawing.Size(59, 22)
		Me.mnuInsert.Text = "挿入(&I)"
		'
		'mnuRowInsert
		'
		Me.mnuRowInsert.Name = "mnuRowInsert"
		Me.mnuRowInsert.Size = New System.Drawing.Size(130, 22)
		Me.mnuRowInsert.Text = "行挿入(&I)"
		'
		'mnuRowAdd
		'
		Me.mnuRowAdd.Name = "mnuRowAdd"
		Me.mnuRowAdd.Size = New System.Drawing.Size(130, 22)
		Me.mnuRowAdd.Text = "行追加(&A)"
		'
		'DataGridView1
		'
		Me.DataGridView1.AllowUserToAddRows = False
		Me.DataGridView1.AllowUserToResizeColumns = False
		DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
		DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
		DataGridViewCellStyle1.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
		DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
		Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.受信メールの項目名, Me.データベースのフィールド名})
		Me.DataGridView1.Location = New System.Drawing.Point(16, 60)
		Me.DataGridView1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.DataGridView1.Name = "DataGridView1"
		Me.DataGridView1.RowTemplate.Height = 21
		Me.DataGridView1.Size = New System.Drawing.Size(524, 274)
		Me.DataGridView1.TabIndex = 16
		'
		'受信メールの項目名
		'
		DataGridViewCellStyle2.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.受信メールの項目名.DefaultCellStyle = DataGridViewCellStyle2
		Me.受信メールの項目名.HeaderText = "受信メールの項目名"
		Me.受信メールの項目名.Name = "受信メールの項目名"
		Me.受信メールの項目名.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
		Me.受信メールの項目名.Width = 200
		'
		'データベースのフィールド名
		'
		DataGridViewCellStyle3.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.データベースのフィールド名.DefaultCellStyle = DataGridViewCellStyle3
		Me.データベースのフィールド名.HeaderText = "データベースのフィールド名"
		Me.データベースのフィールド名.Name = "データベースのフィールド名"
		Me.データベースのフィールド名.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
		Me.データベースのフィールド名.Width = 200
		'
		'FGrid
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(768, 703)
		Me.Controls.Add(Me.DataGridView1)
		Me.Controls.Add(Me.RowAdd_Button)
		Me.Controls.Add(Me.RowInsert_Button)
		Me.Controls.Add(Me.Clear_Button)
		Me.Controls.Add(Me.Delete_Button)
		Me.Controls.Add(Me.Read_Button)
		Me.Controls.Add(Me.TargetRow)
		Me.Controls.Add(Me.ListView1)
		Me.Controls.Add(Me.RichTextBox1)
		Me.Controls.Add(Me.Text1)
		Me.Controls.Add(Me.CLOSE_Button)
		Me.Controls.Add(Me.Cancel_Button)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.MainMenu1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(10, 56)
		Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FGrid"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "定義ファイル編集"
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
	Friend WithEvents 受信メールの項目名 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents データベースのフィールド名 As System.Windows.Forms.DataGridViewTextBoxColumn
#End Region
End Class
