<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FAccessMake
#Region "Windows フォーム デザイナで生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'この呼び出しは、Windows フォーム デザイナで必要です。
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
	Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
	Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
	Public WithEvents AccessMakeCancel As System.Windows.Forms.Button
	Public WithEvents AccessTableName As System.Windows.Forms.TextBox
	Public WithEvents MakeAccessFile As System.Windows.Forms.Button
	Public WithEvents SaveFileDialog_OpenButton As System.Windows.Forms.Button
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。  
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FAccessMake))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog()
		Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog()
		Me.AccessMakeCancel = New System.Windows.Forms.Button()
		Me.AccessTableName = New System.Windows.Forms.TextBox()
		Me.MakeAccessFile = New System.Windows.Forms.Button()
		Me.SaveFileDialog_OpenButton = New System.Windows.Forms.Button()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.AccessFileName = New System.Windows.Forms.RichTextBox()
		Me.SuspendLayout()
		'
		'AccessMakeCancel
		'
		Me.AccessMakeCancel.BackColor = System.Drawing.SystemColors.Control
		Me.AccessMakeCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.AccessMakeCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.AccessMakeCancel.Location = New System.Drawing.Point(433, 124)
		Me.AccessMakeCancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.AccessMakeCancel.Name = "AccessMakeCancel"
		Me.AccessMakeCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.AccessMakeCancel.Size = New System.Drawing.Size(106, 31)
		Me.AccessMakeCancel.TabIndex = 10
		Me.AccessMakeCancel.Text = "キャンセル"
		Me.AccessMakeCancel.UseVisualStyleBackColor = False
		'
		'AccessTableName
		'
		Me.AccessTableName.AcceptsReturn = True
		Me.AccessTableName.BackColor = System.Drawing.SystemColors.Window
		Me.AccessTableName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.AccessTableName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.AccessTableName.ImeMode = System.Windows.Forms.ImeMode.Off
		Me.AccessTableName.Location = New System.Drawing.Point(35, 124)
		Me.AccessTableName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.AccessTableName.MaxLength = 0
		Me.AccessTableName.Name = "AccessTableName"
		Me.AccessTableName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.AccessTableName.Size = New System.Drawing.Size(224, 23)
		Me.AccessTableName.TabIndex = 9
		'
		'MakeAccessFile
		'
		Me.MakeAccessFile.BackColor = System.Drawing.SystemColors.Control
		Me.MakeAccessFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.MakeAccessFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.MakeAccessFile.Location = New System.Drawing.Point(304, 124)
		Me.MakeAccessFile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.MakeAccessFile.Name = "MakeAccessFile"
		Me.MakeAccessFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.MakeAccessFile.Size = New System.Drawing.Size(106, 31)
		Me.MakeAccessFile.TabIndex = 5
		Me.MakeAccessFile.Text = "新規作成"
		Me.MakeAccessFile.UseVisualStyleBackColor = False
		'
		'SaveFileDialog_OpenButton
		'
		Me.SaveFileDialog_OpenButton.BackColor = System.Drawing.SystemColors.Control
		Me.SaveFileDialog_OpenButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.SaveFileDialog_OpenButton.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.SaveFileDialog_OpenButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.SaveFileDialog_OpenButton.Location = New System.Drawing.Point(492, 35)
		Me.SaveFileDialog_OpenButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.SaveFileDialog_OpenButton.Name = "SaveFileDialog_OpenButton"
		Me.SaveFileDialog_OpenButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.SaveFileDialog_OpenButton.Size = New System.Drawing.Size(47, 25)
		Me.SaveFileDialog_OpenButton.TabIndex = 3
		Me.SaveFileDialog_OpenButton.Text = "参照"
		Me.SaveFileDialog_OpenButton.UseVisualStyleBackColor = False
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(12, 15)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(192, 21)
		Me.Label1.TabIndex = 8
		Me.Label1.Text = "ACCDBファイル名"
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(12, 104)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(104, 21)
		Me.Label2.TabIndex = 7
		Me.Label2.Text = "テーブル名"
		'
		'AccessFileName
		'
		Me.AccessFileName.ImeMode = System.Windows.Forms.ImeMode.Off
		Me.AccessFileName.Location = New System.Drawing.Point(35, 35)
		Me.AccessFileName.Name = "AccessFileName"
		Me.AccessFileName.ReadOnly = True
		Me.AccessFileName.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
		Me.AccessFileName.Size = New System.Drawing.Size(451, 52)
		Me.AccessFileName.TabIndex = 11
		Me.AccessFileName.Text = ""
		'
		'FAccessMake
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(560, 176)
		Me.Controls.Add(Me.AccessFileName)
		Me.Controls.Add(Me.AccessMakeCancel)
		Me.Controls.Add(Me.AccessTableName)
		Me.Controls.Add(Me.MakeAccessFile)
		Me.Controls.Add(Me.SaveFileDialog_OpenButton)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.Label2)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FAccessMake"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "ACCESSファイル新規作成"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

    Friend WithEvents AccessFileName As System.Windows.Forms.RichTextBox
#End Region
End Class
