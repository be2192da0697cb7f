<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PartOption2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PartOption2))
        Me.Command_Ok = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.addField = New System.Windows.Forms.Button()
        Me.PartSelect1 = New System.Windows.Forms.RadioButton()
        Me.PartSelect2 = New System.Windows.Forms.RadioButton()
        Me.Label_Part = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label_TargetTable = New System.Windows.Forms.Label()
        Me.Label_TargetDbFile = New System.Windows.Forms.Label()
        Me.Label_Pass = New System.Windows.Forms.Label()
        Me.dbPass = New System.Windows.Forms.TextBox()
        Me.TargetTable = New System.Windows.Forms.ComboBox()
        Me.OpenFileDialog_OpenButton = New System.Windows.Forms.Button()
        Me.TargetDbFile = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.emlFile = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog2_OpenButton = New System.Windows.Forms.Button()
        Me.SplitMark = New System.Windows.Forms.ComboBox()
        Me.Label_SplitMark = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Command_Ok
        '
        Me.Command_Ok.BackColor = System.Drawing.SystemColors.Control
        Me.Command_Ok.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command_Ok.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Command_Ok.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command_Ok.Location = New System.Drawing.Point(509, 255)
        Me.Command_Ok.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.Command_Ok.Name = "Command_Ok"
        Me.Command_Ok.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command_Ok.Size = New System.Drawing.Size(122, 31)
        Me.Command_Ok.TabIndex = 21
        Me.Command_Ok.Text = "閉じる"
        Me.Command_Ok.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(-145, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(89, 26)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "テーブル名"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(-145, -24)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(99, 26)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "ファイル名"
        '
        'addField
        '
        Me.addField.BackColor = System.Drawing.SystemColors.Control
        Me.addField.Cursor = System.Windows.Forms.Cursors.Default
        Me.addField.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.addField.ForeColor = System.Drawing.SystemColors.ControlText
        Me.addField.Location = New System.Drawing.Point(371, 255)
        Me.addField.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.addField.Name = "addField"
        Me.addField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.addField.Size = New System.Drawing.Size(122, 31)
        Me.addField.TabIndex = 70
        Me.addField.Text = "フィールド作成"
        Me.addField.UseVisualStyleBackColor = False
        '
        'PartSelect1
        '
        Me.PartSelect1.AutoSize = True
        Me.PartSelect1.Location = New System.Drawing.Point(173, 261)
        Me.PartSelect1.Name = "PartSelect1"
        Me.PartSelect1.Size = New System.Drawing.Size(95, 19)
        Me.PartSelect1.TabIndex = 71
        Me.PartSelect1.TabStop = True
        Me.PartSelect1.Text = "ヘッダー+本文"
        Me.PartSelect1.UseVisualStyleBackColor = True
        '
        'PartSelect2
        '
        Me.PartSelect2.AutoSize = True
        Me.PartSelect2.Location = New System.Drawing.Point(284, 261)
        Me.PartSelect2.Name = "PartSelect2"
        Me.PartSelect2.Size = New System.Drawing.Size(49, 19)
        Me.PartSelect2.TabIndex = 72
        Me.PartSelect2.TabStop = True
        Me.PartSelect2.Text = "本文"
        Me.PartSelect2.UseVisualStyleBackColor = True
        '
        'Label_Part
        '
        Me.Label_Part.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Part.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Part.Font = New System.Drawing.Font("Meiryo UI", 9.0!)
        Me.Label_Part.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Part.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label_Part.Location = New System.Drawing.Point(20, 261)
        Me.Label_Part.Name = "Label_Part"
        Me.Label_Part.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Part.Size = New System.Drawing.Size(124, 25)
        Me.Label_Part.TabIndex = 80
        Me.Label_Part.Text = "emlファイル対象範囲"
        Me.Label_Part.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label_TargetTable)
        Me.GroupBox1.Controls.Add(Me.Label_TargetDbFile)
        Me.GroupBox1.Controls.Add(Me.Label_Pass)
        Me.GroupBox1.Controls.Add(Me.dbPass)
        Me.GroupBox1.Controls.Add(Me.TargetTable)
        Me.GroupBox1.Controls.Add(Me.OpenFileDialog_OpenButton)
        Me.GroupBox1.Controls.Add(Me.TargetDbFile)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 26)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(621, 94)
        Me.GroupBox1.TabIndex = 81
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "データベース"
        '
        'Label_TargetTable
        '
        Me.Label_TargetTable.BackColor = System.Drawing.SystemColors.Control
        Me.Label_TargetTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_TargetTable.Font = New System.Drawing.Font("Meiryo UI", 9.0!)
        Me.Label_TargetTable.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_TargetTable.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label_TargetTable.Location = New System.Drawing.Point(22, 60)
        Me.Label_TargetTable.Name = "Label_TargetTable"
        Me.Label_TargetTable.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_TargetTable.Size = New System.Drawing.Size(73, 17)
        Me.Label_TargetTable.TabIndex = 87
        Me.Label_TargetTable.Text = "テーブル名"
        Me.Label_TargetTable.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_TargetDbFile
        '
        Me.Label_TargetDbFile.BackColor = System.Drawing.SystemColors.Control
        Me.Label_TargetDbFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_TargetDbFile.Font = New System.Drawing.Font("Meiryo UI", 9.0!)
        Me.Label_TargetDbFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_TargetDbFile.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label_TargetDbFile.Location = New System.Drawing.Point(21, 27)
        Me.Label_TargetDbFile.Name = "Label_TargetDbFile"
        Me.Label_TargetDbFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_TargetDbFile.Size = New System.Drawing.Size(73, 17)
        Me.Label_TargetDbFile.TabIndex = 86
        Me.Label_TargetDbFile.Text = "ファイル名"
        Me.Label_TargetDbFile.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label_Pass
        '
        Me.Label_Pass.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Pass.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_Pass.Font = New System.Drawing.Font("Meiryo UI", 9.0!)
        Me.Label_Pass.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_Pass.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label_Pass.Location = New System.Drawing.Point(421, 60)
        Me.Label_Pass.Name = "Label_Pass"
        Me.Label_Pass.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_Pass.Size = New System.Drawing.Size(73, 17)
        Me.Label_Pass.TabIndex = 85
        Me.Label_Pass.Text = "パスワード"
        Me.Label_Pass.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dbPass
        '
        Me.dbPass.Location = New System.Drawing.Point(500, 57)
        Me.dbPass.Name = "dbPass"
        Me.dbPass.Size = New System.Drawing.Size(100, 23)
        Me.dbPass.TabIndex = 84
        '
        'TargetTable
        '
        Me.TargetTable.BackColor = System.Drawing.SystemColors.Window
        Me.TargetTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.TargetTable.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TargetTable.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TargetTable.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TargetTable.Location = New System.Drawing.Point(101, 57)
        Me.TargetTable.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.TargetTable.Name = "TargetTable"
        Me.TargetTable.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TargetTable.Size = New System.Drawing.Size(305, 23)
        Me.TargetTable.TabIndex = 81
        '
        'OpenFileDialog_OpenButton
        '
        Me.OpenFileDialog_OpenButton.BackColor = System.Drawing.SystemColors.Control
        Me.OpenFileDialog_OpenButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OpenFileDialog_OpenButton.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OpenFileDialog_OpenButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OpenFileDialog_OpenButton.Location = New System.Drawing.Point(557, 24)
        Me.OpenFileDialog_OpenButton.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.OpenFileDialog_OpenButton.Name = "OpenFileDialog_OpenButton"
        Me.OpenFileDialog_OpenButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OpenFileDialog_OpenButton.Size = New System.Drawing.Size(43, 20)
        Me.OpenFileDialog_OpenButton.TabIndex = 80
        Me.OpenFileDialog_OpenButton.TabStop = False
        Me.OpenFileDialog_OpenButton.Text = "参照"
        Me.OpenFileDialog_OpenButton.UseVisualStyleBackColor = False
        '
        'TargetDbFile
        '
        Me.TargetDbFile.AcceptsReturn = True
        Me.TargetDbFile.BackColor = System.Drawing.SystemColors.Window
        Me.TargetDbFile.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TargetDbFile.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TargetDbFile.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TargetDbFile.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TargetDbFile.Location = New System.Drawing.Point(101, 24)
        Me.TargetDbFile.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.TargetDbFile.MaxLength = 0
        Me.TargetDbFile.Name = "TargetDbFile"
        Me.TargetDbFile.ReadOnly = True
        Me.TargetDbFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TargetDbFile.Size = New System.Drawing.Size(446, 23)
        Me.TargetDbFile.TabIndex = 79
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.emlFile)
        Me.GroupBox2.Controls.Add(Me.OpenFileDialog2_OpenButton)
        Me.GroupBox2.Controls.Add(Me.SplitMark)
        Me.GroupBox2.Controls.Add(Me.Label_SplitMark)
        Me.GroupBox2.Location = New System.Drawing.Point(15, 137)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(620, 90)
        Me.GroupBox2.TabIndex = 82
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "emlファイル"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Meiryo UI", 9.0!)
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(20, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(73, 17)
        Me.Label3.TabIndex = 84
        Me.Label3.Text = "ファイル名"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'emlFile
        '
        Me.emlFile.Location = New System.Drawing.Point(99, 23)
        Me.emlFile.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.emlFile.Name = "emlFile"
        Me.emlFile.Size = New System.Drawing.Size(446, 23)
        Me.emlFile.TabIndex = 83
        '
        'OpenFileDialog2_OpenButton
        '
        Me.OpenFileDialog2_OpenButton.Location = New System.Drawing.Point(555, 26)
        Me.OpenFileDialog2_OpenButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OpenFileDialog2_OpenButton.Name = "OpenFileDialog2_OpenButton"
        Me.OpenFileDialog2_OpenButton.Size = New System.Drawing.Size(43, 20)
        Me.OpenFileDialog2_OpenButton.TabIndex = 82
        Me.OpenFileDialog2_OpenButton.Text = "参照"
        Me.OpenFileDialog2_OpenButton.UseVisualStyleBackColor = True
        '
        'SplitMark
        '
        Me.SplitMark.BackColor = System.Drawing.SystemColors.Window
        Me.SplitMark.Cursor = System.Windows.Forms.Cursors.Default
        Me.SplitMark.Font = New System.Drawing.Font("Meiryo UI", 9.0!)
        Me.SplitMark.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SplitMark.Items.AddRange(New Object() {": (半角ｺﾛﾝ)", "： (全角ｺﾛﾝ)", "= (半角ｲｺｰﾙ)", "＝ (全角ｲｺｰﾙ)", "; (半角ｾﾐｺﾛﾝ)", "； (全角ｾﾐｺﾛﾝ)", "- (半角ﾊｲﾌﾝ)", "－ (全角ﾊｲﾌﾝ)", "] (半角ｽｸｴｱﾌﾞﾗｹｯﾄ)", "］ (全角ｽｸｴｱﾌﾞﾗｹｯﾄ)", "】 (ｽﾐﾂｷｶｯｺ)"})
        Me.SplitMark.Location = New System.Drawing.Point(99, 54)
        Me.SplitMark.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SplitMark.MaxDropDownItems = 20
        Me.SplitMark.Name = "SplitMark"
        Me.SplitMark.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SplitMark.Size = New System.Drawing.Size(159, 23)
        Me.SplitMark.TabIndex = 80
        '
        'Label_SplitMark
        '
        Me.Label_SplitMark.BackColor = System.Drawing.SystemColors.Control
        Me.Label_SplitMark.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label_SplitMark.Font = New System.Drawing.Font("Meiryo UI", 9.0!)
        Me.Label_SplitMark.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_SplitMark.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label_SplitMark.Location = New System.Drawing.Point(19, 57)
        Me.Label_SplitMark.Name = "Label_SplitMark"
        Me.Label_SplitMark.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label_SplitMark.Size = New System.Drawing.Size(73, 17)
        Me.Label_SplitMark.TabIndex = 81
        Me.Label_SplitMark.Text = "区切り記号"
        Me.Label_SplitMark.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'PartOption2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 303)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label_Part)
        Me.Controls.Add(Me.PartSelect2)
        Me.Controls.Add(Me.PartSelect1)
        Me.Controls.Add(Me.addField)
        Me.Controls.Add(Me.Command_Ok)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PartOption2"
        Me.Text = "フィールド自動作成"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Command_Ok As Button
    Public WithEvents Label2 As Label
    Public WithEvents Label1 As Label
    Public WithEvents addField As Button
    Friend WithEvents PartSelect1 As RadioButton
    Friend WithEvents PartSelect2 As RadioButton
    Public WithEvents Label_Part As Label
    Friend WithEvents GroupBox1 As GroupBox
    Public WithEvents Label_TargetTable As Label
    Public WithEvents Label_TargetDbFile As Label
    Public WithEvents Label_Pass As Label
    Friend WithEvents dbPass As TextBox
    Public WithEvents TargetTable As ComboBox
    Public WithEvents OpenFileDialog_OpenButton As Button
    Public WithEvents TargetDbFile As TextBox
    Friend WithEvents GroupBox2 As GroupBox
    Public WithEvents Label3 As Label
    Friend WithEvents emlFile As TextBox
    Friend WithEvents OpenFileDialog2_OpenButton As Button
    Public WithEvents SplitMark As ComboBox
    Public WithEvents Label_SplitMark As Label
End Class
