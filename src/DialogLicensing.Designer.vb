<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogLicensing
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogLicensing))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LicenseText = New System.Windows.Forms.TextBox()
        Me.Agree_Button = New System.Windows.Forms.Button()
        Me.Disagree_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(393, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ご使用の前に、以下の使用許諾契約をお読みいただき、同意の上ご利用ください。"
        '
        'LicenseText
        '
        Me.LicenseText.BackColor = System.Drawing.SystemColors.Window
        Me.LicenseText.Location = New System.Drawing.Point(14, 40)
        Me.LicenseText.Multiline = True
        Me.LicenseText.Name = "LicenseText"
        Me.LicenseText.ReadOnly = True
        Me.LicenseText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.LicenseText.Size = New System.Drawing.Size(510, 300)
        Me.LicenseText.TabIndex = 1
        Me.LicenseText.TabStop = False
        Me.LicenseText.Text = "PeltaVo 使用許諾契約" & vbCrLf & vbCrLf &
            "本契約は、お客様と弊社との間で、本ソフトウェア（PeltaVo）の使用について定めるものです。" &
            "「同意する」をクリックすると、お客様は本契約に同意したものとみなされます。" & vbCrLf & vbCrLf &
            "第1条（使用許諾）" & vbCrLf &
            "お客様は、本契約に従い本ソフトウェアを使用することができます。試用期間を過ぎて使用する場合は、" &
            "ライセンスを購入し、登録してください。" & vbCrLf & vbCrLf &
            "第2条（禁止事項）" & vbCrLf &
            "お客様は、本ソフトウェアを改変、逆コンパイル、逆アセンブルすること、ならびに第三者に貸与、" &
            "譲渡または再使用許諾することはできません。" & vbCrLf & vbCrLf &
            "第3条（著作権）" & vbCrLf &
            "本ソフトウェアの著作権その他の権利は、弊社に帰属します。" & vbCrLf & vbCrLf &
            "第4条（免責）" & vbCrLf &
            "弊社は、本ソフトウェアの使用または使用できないことにより生じたいかなる損害についても、" &
            "責任を負いません。受信したメールおよび出力先のデータベースは、お客様の責任で管理してください。" & vbCrLf & vbCrLf &
            "第5条（契約の終了）" & vbCrLf &
            "お客様が本契約に違反した場合、本契約は終了します。この場合、お客様は本ソフトウェアを" &
            "直ちに削除してください。"
        '
        'Agree_Button
        '
        Me.Agree_Button.Location = New System.Drawing.Point(314, 356)
        Me.Agree_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Agree_Button.Name = "Agree_Button"
        Me.Agree_Button.Size = New System.Drawing.Size(100, 26)
        Me.Agree_Button.TabIndex = 2
        Me.Agree_Button.Text = "同意する"
        Me.Agree_Button.UseVisualStyleBackColor = True
        '
        'Disagree_Button
        '
        Me.Disagree_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Disagree_Button.Location = New System.Drawing.Point(424, 356)
        Me.Disagree_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Disagree_Button.Name = "Disagree_Button"
        Me.Disagree_Button.Size = New System.Drawing.Size(100, 26)
        Me.Disagree_Button.TabIndex = 3
        Me.Disagree_Button.Text = "同意しない"
        Me.Disagree_Button.UseVisualStyleBackColor = True
        '
        'DialogLicensing
        '
        Me.AcceptButton = Me.Agree_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Disagree_Button
        Me.ClientSize = New System.Drawing.Size(538, 397)
        Me.Controls.Add(Me.Disagree_Button)
        Me.Controls.Add(Me.Agree_Button)
        Me.Controls.Add(Me.LicenseText)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogLicensing"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PeltaVo 使用許諾契約"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents LicenseText As TextBox
    Friend WithEvents Agree_Button As Button
    Friend WithEvents Disagree_Button As Button
End Class
