<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegLicense
#Region "Windows フォーム デザイナー生成コード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'この呼び出しが必要です。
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
    Public WithEvents KeyNum3 As System.Windows.Forms.TextBox
    Public WithEvents KeyNum2 As System.Windows.Forms.TextBox
    Public WithEvents KeyNum1 As System.Windows.Forms.TextBox
    Public WithEvents CancelButton_Renamed As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    '注意: 下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更してください。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegLicense))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.KeyNum3 = New System.Windows.Forms.TextBox()
        Me.KeyNum2 = New System.Windows.Forms.TextBox()
        Me.KeyNum1 = New System.Windows.Forms.TextBox()
        Me.CancelButton_Renamed = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SendTest_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'KeyNum3
        '
        Me.KeyNum3.AcceptsReturn = True
        Me.KeyNum3.BackColor = System.Drawing.SystemColors.Window
        Me.KeyNum3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.KeyNum3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.KeyNum3.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.KeyNum3.Location = New System.Drawing.Point(292, 30)
        Me.KeyNum3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.KeyNum3.MaxLength = 8
        Me.KeyNum3.Name = "KeyNum3"
        Me.KeyNum3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.KeyNum3.Size = New System.Drawing.Size(94, 23)
        Me.KeyNum3.TabIndex = 2
        '
        'KeyNum2
        '
        Me.KeyNum2.AcceptsReturn = True
        Me.KeyNum2.BackColor = System.Drawing.SystemColors.Window
        Me.KeyNum2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.KeyNum2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.KeyNum2.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.KeyNum2.Location = New System.Drawing.Point(208, 30)
        Me.KeyNum2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.KeyNum2.MaxLength = 5
        Me.KeyNum2.Name = "KeyNum2"
        Me.KeyNum2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.KeyNum2.Size = New System.Drawing.Size(66, 23)
        Me.KeyNum2.TabIndex = 1
        '
        'KeyNum1
        '
        Me.KeyNum1.AcceptsReturn = True
        Me.KeyNum1.BackColor = System.Drawing.SystemColors.Window
        Me.KeyNum1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.KeyNum1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.KeyNum1.Location = New System.Drawing.Point(124, 30)
        Me.KeyNum1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.KeyNum1.MaxLength = 5
        Me.KeyNum1.Name = "KeyNum1"
        Me.KeyNum1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.KeyNum1.Size = New System.Drawing.Size(66, 23)
        Me.KeyNum1.TabIndex = 0
        '
        'CancelButton_Renamed
        '
        Me.CancelButton_Renamed.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton_Renamed.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelButton_Renamed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelButton_Renamed.Location = New System.Drawing.Point(289, 112)
        Me.CancelButton_Renamed.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CancelButton_Renamed.Name = "CancelButton_Renamed"
        Me.CancelButton_Renamed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelButton_Renamed.Size = New System.Drawing.Size(94, 31)
        Me.CancelButton_Renamed.TabIndex = 4
        Me.CancelButton_Renamed.Text = "キャンセル"
        Me.CancelButton_Renamed.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.SystemColors.Control
        Me.OkButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkButton.Location = New System.Drawing.Point(187, 112)
        Me.OkButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkButton.Size = New System.Drawing.Size(94, 31)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(72, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(314, 28)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "※弊社が発行したシリアルコードを正確に入力してください"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(274, 30)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(20, 21)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "-"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(190, 30)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(20, 21)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "-"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(12, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(94, 21)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "シリアルコード"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'SendTest_Button
        '
        Me.SendTest_Button.Location = New System.Drawing.Point(38, 112)
        Me.SendTest_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SendTest_Button.Name = "SendTest_Button"
        Me.SendTest_Button.Size = New System.Drawing.Size(93, 31)
        Me.SendTest_Button.TabIndex = 9
        Me.SendTest_Button.Text = "送信テスト"
        Me.SendTest_Button.UseVisualStyleBackColor = True
        Me.SendTest_Button.Visible = False
        '
        'RegLicense
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(418, 159)
        Me.Controls.Add(Me.SendTest_Button)
        Me.Controls.Add(Me.KeyNum3)
        Me.Controls.Add(Me.KeyNum2)
        Me.Controls.Add(Me.KeyNum1)
        Me.Controls.Add(Me.CancelButton_Renamed)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegLicense"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.Text = "ライセンス登録"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SendTest_Button As System.Windows.Forms.Button
#End Region
End Class
