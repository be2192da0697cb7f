Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class RegServerLicense
	Inherits System.Windows.Forms.Form
	
	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
    End Sub
	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer
	Public WithEvents KeyNum6 As System.Windows.Forms.TextBox
    Public WithEvents KeyNum5 As System.Windows.Forms.TextBox
    Public WithEvents KeyNum4 As System.Windows.Forms.TextBox
    Public WithEvents CancelButton_Renamed As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegServerLicense))
        Me.KeyNum6 = New System.Windows.Forms.TextBox()
        Me.KeyNum5 = New System.Windows.Forms.TextBox()
        Me.KeyNum4 = New System.Windows.Forms.TextBox()
        Me.CancelButton_Renamed = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'KeyNum6
        '
        Me.KeyNum6.AcceptsReturn = True
        Me.KeyNum6.BackColor = System.Drawing.SystemColors.Window
        Me.KeyNum6.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.KeyNum6.ForeColor = System.Drawing.SystemColors.WindowText
        Me.KeyNum6.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.KeyNum6.Location = New System.Drawing.Point(286, 24)
        Me.KeyNum6.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.KeyNum6.MaxLength = 8
        Me.KeyNum6.Name = "KeyNum6"
        Me.KeyNum6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.KeyNum6.Size = New System.Drawing.Size(94, 23)
        Me.KeyNum6.TabIndex = 12
        '
        'KeyNum5
        '
        Me.KeyNum5.AcceptsReturn = True
        Me.KeyNum5.BackColor = System.Drawing.SystemColors.Window
        Me.KeyNum5.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.KeyNum5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.KeyNum5.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.KeyNum5.Location = New System.Drawing.Point(202, 24)
        Me.KeyNum5.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.KeyNum5.MaxLength = 5
        Me.KeyNum5.Name = "KeyNum5"
        Me.KeyNum5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.KeyNum5.Size = New System.Drawing.Size(66, 23)
        Me.KeyNum5.TabIndex = 11
        '
        'KeyNum4
        '
        Me.KeyNum4.AcceptsReturn = True
        Me.KeyNum4.BackColor = System.Drawing.SystemColors.Window
        Me.KeyNum4.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.KeyNum4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.KeyNum4.Location = New System.Drawing.Point(118, 24)
        Me.KeyNum4.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.KeyNum4.MaxLength = 5
        Me.KeyNum4.Name = "KeyNum4"
        Me.KeyNum4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.KeyNum4.Size = New System.Drawing.Size(66, 23)
        Me.KeyNum4.TabIndex = 10
        '
        'CancelButton_Renamed
        '
        Me.CancelButton_Renamed.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton_Renamed.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelButton_Renamed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelButton_Renamed.Location = New System.Drawing.Point(286, 105)
        Me.CancelButton_Renamed.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CancelButton_Renamed.Name = "CancelButton_Renamed"
        Me.CancelButton_Renamed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelButton_Renamed.Size = New System.Drawing.Size(94, 31)
        Me.CancelButton_Renamed.TabIndex = 14
        Me.CancelButton_Renamed.Text = "キャンセル"
        Me.CancelButton_Renamed.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.SystemColors.Control
        Me.OkButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkButton.Location = New System.Drawing.Point(184, 105)
        Me.OkButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkButton.Size = New System.Drawing.Size(94, 31)
        Me.OkButton.TabIndex = 13
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(44, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(336, 28)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "※弊社が発行したサーバー用シリアルコードを正確に入力してください"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(268, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(20, 21)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "-"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(184, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(20, 21)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "-"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(12, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(94, 21)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "シリアルコード"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'RegServerLicense
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(408, 149)
        Me.Controls.Add(Me.KeyNum6)
        Me.Controls.Add(Me.KeyNum5)
        Me.Controls.Add(Me.KeyNum4)
        Me.Controls.Add(Me.CancelButton_Renamed)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "RegServerLicense"
        Me.Text = "サーバーライセンス登録"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
