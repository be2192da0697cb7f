<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegLogDelete
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegLogDelete))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.EventLogDays = New System.Windows.Forms.NumericUpDown()
        Me.ReceiveLogDays = New System.Windows.Forms.NumericUpDown()
        Me.ErrorLogDays = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        CType(Me.EventLogDays, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReceiveLogDays, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorLogDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(30, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(115, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "イベントログ保存期間"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(30, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(139, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "受信メールログ保存期間"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(30, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(151, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "エラーメールログ保存期間"
        '
        'EventLogDays
        '
        Me.EventLogDays.Location = New System.Drawing.Point(200, 24)
        Me.EventLogDays.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.EventLogDays.Name = "EventLogDays"
        Me.EventLogDays.Size = New System.Drawing.Size(70, 23)
        Me.EventLogDays.TabIndex = 1
        Me.EventLogDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.EventLogDays.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'ReceiveLogDays
        '
        Me.ReceiveLogDays.Location = New System.Drawing.Point(200, 58)
        Me.ReceiveLogDays.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.ReceiveLogDays.Name = "ReceiveLogDays"
        Me.ReceiveLogDays.Size = New System.Drawing.Size(70, 23)
        Me.ReceiveLogDays.TabIndex = 4
        Me.ReceiveLogDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ReceiveLogDays.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'ErrorLogDays
        '
        Me.ErrorLogDays.Location = New System.Drawing.Point(200, 92)
        Me.ErrorLogDays.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.ErrorLogDays.Name = "ErrorLogDays"
        Me.ErrorLogDays.Size = New System.Drawing.Size(70, 23)
        Me.ErrorLogDays.TabIndex = 7
        Me.ErrorLogDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ErrorLogDays.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(276, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 15)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "日"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(276, 62)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(19, 15)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "日"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(276, 96)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(19, 15)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "日"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(30, 130)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(379, 15)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "保存期間を過ぎたログは、次回の起動時にCSVファイルへ出力してから削除します。"
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(244, 166)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 10
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(334, 166)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 11
        Me.Cancel_Button.Text = "キャンセル"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'RegLogDelete
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(436, 210)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ErrorLogDays)
        Me.Controls.Add(Me.ReceiveLogDays)
        Me.Controls.Add(Me.EventLogDays)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegLogDelete"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ログ削除ルール設定"
        CType(Me.EventLogDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReceiveLogDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorLogDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents EventLogDays As NumericUpDown
    Friend WithEvents ReceiveLogDays As NumericUpDown
    Friend WithEvents ErrorLogDays As NumericUpDown
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
End Class
