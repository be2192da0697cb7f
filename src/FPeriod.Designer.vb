<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FPeriod
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FPeriod))
        Me.DT1 = New System.Windows.Forms.DateTimePicker()
        Me.DT2 = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TargetRule = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Start_Button = New System.Windows.Forms.Button()
        Me.Close_Button = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.AllMsgReceive = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'DT1
        '
        Me.DT1.CustomFormat = "yyyy年MM月dd日(dddd) HH時mm分ss秒"
        Me.DT1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DT1.Location = New System.Drawing.Point(133, 74)
        Me.DT1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DT1.Name = "DT1"
        Me.DT1.ShowUpDown = True
        Me.DT1.Size = New System.Drawing.Size(262, 23)
        Me.DT1.TabIndex = 0
        '
        'DT2
        '
        Me.DT2.CustomFormat = "yyyy年MM月dd日(dddd) HH時mm分ss秒"
        Me.DT2.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DT2.Location = New System.Drawing.Point(426, 74)
        Me.DT2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DT2.Name = "DT2"
        Me.DT2.ShowUpDown = True
        Me.DT2.Size = New System.Drawing.Size(262, 23)
        Me.DT2.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 15)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "処理対象日時"
        '
        'TargetRule
        '
        Me.TargetRule.FormattingEnabled = True
        Me.TargetRule.Location = New System.Drawing.Point(136, 33)
        Me.TargetRule.Name = "TargetRule"
        Me.TargetRule.Size = New System.Drawing.Size(342, 23)
        Me.TargetRule.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(32, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(95, 15)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "受信メール設定名"
        '
        'Start_Button
        '
        Me.Start_Button.Location = New System.Drawing.Point(426, 122)
        Me.Start_Button.Name = "Start_Button"
        Me.Start_Button.Size = New System.Drawing.Size(113, 27)
        Me.Start_Button.TabIndex = 9
        Me.Start_Button.Text = "受信処理開始"
        Me.Start_Button.UseVisualStyleBackColor = True
        '
        'Close_Button
        '
        Me.Close_Button.Location = New System.Drawing.Point(575, 122)
        Me.Close_Button.Name = "Close_Button"
        Me.Close_Button.Size = New System.Drawing.Size(113, 28)
        Me.Close_Button.TabIndex = 10
        Me.Close_Button.Text = "閉じる"
        Me.Close_Button.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(401, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(19, 15)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "～"
        '
        'AllMsgReceive
        '
        Me.AllMsgReceive.AutoSize = True
        Me.AllMsgReceive.Location = New System.Drawing.Point(35, 122)
        Me.AllMsgReceive.Name = "AllMsgReceive"
        Me.AllMsgReceive.Size = New System.Drawing.Size(294, 19)
        Me.AllMsgReceive.TabIndex = 16
        Me.AllMsgReceive.Text = "受信メール設定に関わらず全てのメールを処理対象とする"
        Me.AllMsgReceive.UseVisualStyleBackColor = True
        '
        'FPeriod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(718, 175)
        Me.Controls.Add(Me.AllMsgReceive)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Close_Button)
        Me.Controls.Add(Me.Start_Button)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TargetRule)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DT2)
        Me.Controls.Add(Me.DT1)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "FPeriod"
        Me.Text = "日時指定受信"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DT1 As DateTimePicker
    Friend WithEvents DT2 As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents TargetRule As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Start_Button As Button
    Friend WithEvents Close_Button As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents AllMsgReceive As CheckBox
End Class
