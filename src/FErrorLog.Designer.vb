<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FErrorLog
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents ErrorGuide As System.Windows.Forms.TextBox
	Public WithEvents MailHeader As System.Windows.Forms.RichTextBox
	Public WithEvents MailBody As System.Windows.Forms.RichTextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDelete As ToolStripMenuItem
    Public WithEvents mnuAllDel As ToolStripMenuItem
    Public WithEvents mnuEdit As ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FErrorLog))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ErrorGuide = New System.Windows.Forms.TextBox()
        Me.MailHeader = New System.Windows.Forms.RichTextBox()
        Me.MailBody = New System.Windows.Forms.RichTextBox()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCsvExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAllDel = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenu1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ErrorGuide
        '
        Me.ErrorGuide.AcceptsReturn = True
        Me.ErrorGuide.BackColor = System.Drawing.SystemColors.Control
        Me.ErrorGuide.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ErrorGuide.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ErrorGuide.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ErrorGuide.Location = New System.Drawing.Point(523, 666)
        Me.ErrorGuide.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ErrorGuide.MaxLength = 0
        Me.ErrorGuide.Multiline = True
        Me.ErrorGuide.Name = "ErrorGuide"
        Me.ErrorGuide.ReadOnly = True
        Me.ErrorGuide.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ErrorGuide.Size = New System.Drawing.Size(496, 65)
        Me.ErrorGuide.TabIndex = 3
        '
        'MailHeader
        '
        Me.MailHeader.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MailHeader.Location = New System.Drawing.Point(513, 370)
        Me.MailHeader.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MailHeader.Name = "MailHeader"
        Me.MailHeader.Size = New System.Drawing.Size(476, 270)
        Me.MailHeader.TabIndex = 2
        Me.MailHeader.Text = ""
        '
        'MailBody
        '
        Me.MailBody.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MailBody.Location = New System.Drawing.Point(0, 370)
        Me.MailBody.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MailBody.Name = "MailBody"
        Me.MailBody.Size = New System.Drawing.Size(504, 360)
        Me.MailBody.TabIndex = 1
        Me.MailBody.Text = ""
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuHelp})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
        Me.MainMenu1.Size = New System.Drawing.Size(1164, 24)
        Me.MainMenu1.TabIndex = 5
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCsvExport, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(84, 20)
        Me.mnuFile.Text = "ファイル（&F）"
        '
        'mnuCsvExport
        '
        Me.mnuCsvExport.Name = "mnuCsvExport"
        Me.mnuCsvExport.Size = New System.Drawing.Size(242, 22)
        Me.mnuCsvExport.Text = "エラーメールログCSVエクスポート(&E)"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(242, 22)
        Me.mnuExit.Text = "閉じる(&X)"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDelete, Me.mnuAllDel})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(60, 20)
        Me.mnuEdit.Text = "編集(&E)"
        '
        'mnuDelete
        '
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(176, 22)
        Me.mnuDelete.Text = "選択レコード削除(&D)"
        '
        'mnuAllDel
        '
        Me.mnuAllDel.Name = "mnuAllDel"
        Me.mnuAllDel.Size = New System.Drawing.Size(176, 22)
        Me.mnuAllDel.Text = "全レコード削除(&A)"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(0, 38)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowTemplate.Height = 21
        Me.DataGridView1.Size = New System.Drawing.Size(1063, 324)
        Me.DataGridView1.TabIndex = 7
        '
        'mnuHelp
        '
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(67, 20)
        Me.mnuHelp.Text = "ヘルプ(&H)"
        '
        'FErrorLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1164, 766)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.ErrorGuide)
        Me.Controls.Add(Me.MailHeader)
        Me.Controls.Add(Me.MailBody)
        Me.Controls.Add(Me.MainMenu1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(11, 57)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "FErrorLog"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "PeltaVo-エラーメールログ"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents mnuCsvExport As ToolStripMenuItem
    Friend WithEvents mnuHelp As ToolStripMenuItem
#End Region
End Class
