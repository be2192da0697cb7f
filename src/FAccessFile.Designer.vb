<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FAccessFile
#Region "Windows フォーム デザイナーで生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'この呼び出しは Windows フォーム デザイナーで必要です。
		InitializeComponent()
	End Sub
	'Form は dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents AddFld As System.Windows.Forms.Button
	Public WithEvents Command_Ok As System.Windows.Forms.Button
	Public WithEvents AccessTable As System.Windows.Forms.ComboBox
	Public WithEvents delField As System.Windows.Forms.Button
	Public WithEvents FldList As System.Windows.Forms.ListBox
	Public WithEvents FldSize As System.Windows.Forms.TextBox
	Public WithEvents addField As System.Windows.Forms.Button
	Public WithEvents FldType As System.Windows.Forms.ComboBox
	Public WithEvents FldName As System.Windows.Forms.TextBox
	Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
	Public WithEvents OpenFileDialog_OpenButton As System.Windows.Forms.Button
	Public WithEvents AccessFile As System.Windows.Forms.TextBox
	Public WithEvents FldSizeLabel As System.Windows.Forms.Label
	Public WithEvents Label16 As System.Windows.Forms.Label
	Public WithEvents Label14 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	'Windows フォーム デザイナーを使用して変更できます。  
	'コード エディターを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FAccessFile))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.AddFld = New System.Windows.Forms.Button()
        Me.FldList = New System.Windows.Forms.ListBox()
        Me.FldSize = New System.Windows.Forms.TextBox()
        Me.FldType = New System.Windows.Forms.ComboBox()
        Me.FldName = New System.Windows.Forms.TextBox()
        Me.AccessFile = New System.Windows.Forms.TextBox()
        Me.Command_Ok = New System.Windows.Forms.Button()
        Me.AccessTable = New System.Windows.Forms.ComboBox()
        Me.delField = New System.Windows.Forms.Button()
        Me.addField = New System.Windows.Forms.Button()
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog_OpenButton = New System.Windows.Forms.Button()
        Me.FldSizeLabel = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AddTable = New System.Windows.Forms.Button()
        Me.DelTable = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'AddFld
        '
        Me.AddFld.BackColor = System.Drawing.SystemColors.Control
        Me.AddFld.Cursor = System.Windows.Forms.Cursors.Default
        Me.AddFld.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AddFld.Location = New System.Drawing.Point(419, 148)
        Me.AddFld.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AddFld.Name = "AddFld"
        Me.AddFld.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AddFld.Size = New System.Drawing.Size(122, 31)
        Me.AddFld.TabIndex = 15
        Me.AddFld.Text = "基本ﾌｨｰﾙﾄﾞ作成"
        Me.ToolTip1.SetToolTip(Me.AddFld, "PeltaVoの送信先テーブルに最低限必要なﾌｨｰﾙﾄﾞを作成します。")
        Me.AddFld.UseVisualStyleBackColor = False
        '
        'FldList
        '
        Me.FldList.BackColor = System.Drawing.SystemColors.Window
        Me.FldList.Cursor = System.Windows.Forms.Cursors.Default
        Me.FldList.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FldList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FldList.ItemHeight = 15
        Me.FldList.Location = New System.Drawing.Point(93, 130)
        Me.FldList.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FldList.Name = "FldList"
        Me.FldList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FldList.Size = New System.Drawing.Size(168, 169)
        Me.FldList.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.FldList, "テーブル内のフィールドが表示されます。")
        '
        'FldSize
        '
        Me.FldSize.AcceptsReturn = True
        Me.FldSize.BackColor = System.Drawing.SystemColors.Window
        Me.FldSize.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FldSize.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FldSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FldSize.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.FldSize.Location = New System.Drawing.Point(401, 100)
        Me.FldSize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FldSize.MaxLength = 0
        Me.FldSize.Name = "FldSize"
        Me.FldSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FldSize.Size = New System.Drawing.Size(38, 23)
        Me.FldSize.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.FldSize, "漢字やひらがなは、１文字で2バイト必要です。1～255の間で必要な大きさを指定してください。")
        Me.FldSize.Visible = False
        '
        'FldType
        '
        Me.FldType.BackColor = System.Drawing.SystemColors.Window
        Me.FldType.Cursor = System.Windows.Forms.Cursors.Default
        Me.FldType.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FldType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FldType.Items.AddRange(New Object() {"テキスト型", "メモ型", "数値型", "日付/時刻型", "通貨型", "オートナンバー", "Yes/No型"})
        Me.FldType.Location = New System.Drawing.Point(271, 100)
        Me.FldType.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FldType.Name = "FldType"
        Me.FldType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FldType.Size = New System.Drawing.Size(122, 23)
        Me.FldType.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.FldType, "電話番号や郵便番号などは、ハイフン等が入るのでテキスト型を選択してください。")
        '
        'FldName
        '
        Me.FldName.AcceptsReturn = True
        Me.FldName.BackColor = System.Drawing.SystemColors.Window
        Me.FldName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FldName.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FldName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FldName.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.FldName.Location = New System.Drawing.Point(93, 100)
        Me.FldName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FldName.MaxLength = 0
        Me.FldName.Name = "FldName"
        Me.FldName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FldName.Size = New System.Drawing.Size(168, 23)
        Me.FldName.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.FldName, "フィールド名の最初の文字に数字を使用しないで下さい。")
        '
        'AccessFile
        '
        Me.AccessFile.AcceptsReturn = True
        Me.AccessFile.BackColor = System.Drawing.SystemColors.Window
        Me.AccessFile.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.AccessFile.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.AccessFile.ForeColor = System.Drawing.SystemColors.WindowText
        Me.AccessFile.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.AccessFile.Location = New System.Drawing.Point(93, 10)
        Me.AccessFile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AccessFile.MaxLength = 0
        Me.AccessFile.Name = "AccessFile"
        Me.AccessFile.ReadOnly = True
        Me.AccessFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AccessFile.Size = New System.Drawing.Size(383, 23)
        Me.AccessFile.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.AccessFile, "参照ボタンをクリックしてファイルを選択してください。")
        '
        'Command_Ok
        '
        Me.Command_Ok.BackColor = System.Drawing.SystemColors.Control
        Me.Command_Ok.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command_Ok.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command_Ok.Location = New System.Drawing.Point(419, 268)
        Me.Command_Ok.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Command_Ok.Name = "Command_Ok"
        Me.Command_Ok.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command_Ok.Size = New System.Drawing.Size(122, 31)
        Me.Command_Ok.TabIndex = 14
        Me.Command_Ok.Text = "OK"
        Me.Command_Ok.UseVisualStyleBackColor = False
        '
        'AccessTable
        '
        Me.AccessTable.BackColor = System.Drawing.SystemColors.Window
        Me.AccessTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.AccessTable.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.AccessTable.ForeColor = System.Drawing.SystemColors.WindowText
        Me.AccessTable.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.AccessTable.Location = New System.Drawing.Point(93, 40)
        Me.AccessTable.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AccessTable.Name = "AccessTable"
        Me.AccessTable.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AccessTable.Size = New System.Drawing.Size(262, 23)
        Me.AccessTable.TabIndex = 13
        '
        'delField
        '
        Me.delField.BackColor = System.Drawing.SystemColors.Control
        Me.delField.Cursor = System.Windows.Forms.Cursors.Default
        Me.delField.ForeColor = System.Drawing.SystemColors.ControlText
        Me.delField.Location = New System.Drawing.Point(419, 228)
        Me.delField.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.delField.Name = "delField"
        Me.delField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.delField.Size = New System.Drawing.Size(122, 31)
        Me.delField.TabIndex = 12
        Me.delField.Text = "フィールド削除"
        Me.delField.UseVisualStyleBackColor = False
        '
        'addField
        '
        Me.addField.BackColor = System.Drawing.SystemColors.Control
        Me.addField.Cursor = System.Windows.Forms.Cursors.Default
        Me.addField.ForeColor = System.Drawing.SystemColors.ControlText
        Me.addField.Location = New System.Drawing.Point(419, 188)
        Me.addField.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.addField.Name = "addField"
        Me.addField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.addField.Size = New System.Drawing.Size(122, 31)
        Me.addField.TabIndex = 9
        Me.addField.Text = "フィールド追加"
        Me.addField.UseVisualStyleBackColor = False
        '
        'OpenFileDialog_OpenButton
        '
        Me.OpenFileDialog_OpenButton.BackColor = System.Drawing.SystemColors.Control
        Me.OpenFileDialog_OpenButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OpenFileDialog_OpenButton.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OpenFileDialog_OpenButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OpenFileDialog_OpenButton.Location = New System.Drawing.Point(484, 10)
        Me.OpenFileDialog_OpenButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OpenFileDialog_OpenButton.Name = "OpenFileDialog_OpenButton"
        Me.OpenFileDialog_OpenButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OpenFileDialog_OpenButton.Size = New System.Drawing.Size(57, 25)
        Me.OpenFileDialog_OpenButton.TabIndex = 3
        Me.OpenFileDialog_OpenButton.TabStop = False
        Me.OpenFileDialog_OpenButton.Text = "参照"
        Me.OpenFileDialog_OpenButton.UseVisualStyleBackColor = False
        '
        'FldSizeLabel
        '
        Me.FldSizeLabel.BackColor = System.Drawing.SystemColors.Control
        Me.FldSizeLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FldSizeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FldSizeLabel.Location = New System.Drawing.Point(401, 80)
        Me.FldSizeLabel.Name = "FldSizeLabel"
        Me.FldSizeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FldSizeLabel.Size = New System.Drawing.Size(48, 21)
        Me.FldSizeLabel.TabIndex = 8
        Me.FldSizeLabel.Text = "サイズ"
        Me.FldSizeLabel.Visible = False
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.SystemColors.Control
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(271, 80)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(122, 21)
        Me.Label16.TabIndex = 7
        Me.Label16.Text = "データ型"
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.SystemColors.Control
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(93, 80)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(113, 21)
        Me.Label14.TabIndex = 6
        Me.Label14.Text = "フィールド名"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(9, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(76, 21)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "テーブル名"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(9, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(85, 21)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "ファイル名"
        '
        'AddTable
        '
        Me.AddTable.Location = New System.Drawing.Point(368, 40)
        Me.AddTable.Name = "AddTable"
        Me.AddTable.Size = New System.Drawing.Size(81, 23)
        Me.AddTable.TabIndex = 16
        Me.AddTable.Text = "テーブル追加"
        Me.AddTable.UseVisualStyleBackColor = True
        '
        'DelTable
        '
        Me.DelTable.Location = New System.Drawing.Point(460, 40)
        Me.DelTable.Name = "DelTable"
        Me.DelTable.Size = New System.Drawing.Size(81, 23)
        Me.DelTable.TabIndex = 17
        Me.DelTable.Text = "テーブル削除"
        Me.DelTable.UseVisualStyleBackColor = True
        '
        'FAccessFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(555, 312)
        Me.Controls.Add(Me.DelTable)
        Me.Controls.Add(Me.AddTable)
        Me.Controls.Add(Me.AddFld)
        Me.Controls.Add(Me.Command_Ok)
        Me.Controls.Add(Me.AccessTable)
        Me.Controls.Add(Me.delField)
        Me.Controls.Add(Me.FldList)
        Me.Controls.Add(Me.FldSize)
        Me.Controls.Add(Me.addField)
        Me.Controls.Add(Me.FldType)
        Me.Controls.Add(Me.FldName)
        Me.Controls.Add(Me.OpenFileDialog_OpenButton)
        Me.Controls.Add(Me.AccessFile)
        Me.Controls.Add(Me.FldSizeLabel)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FAccessFile"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "ACCESSファイル設定"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AddTable As System.Windows.Forms.Button
    Friend WithEvents DelTable As System.Windows.Forms.Button
#End Region 
End Class
