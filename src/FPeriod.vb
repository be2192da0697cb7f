' Lets the user pick a receive rule and a date range, then starts a receive run in the main
' window. On load, the rule list is filled from ConnectRule rows whose ReceiveMethod is 0, and the
' range defaults to the last day. Start checks the choices, copies the dates and the all-messages
' flag into dtDT1, dtDT2 and AllMsg, then calls ExecCalvibex with the chosen rule name.
Imports System.Data.OleDb
Public Class FPeriod
    Private Sub FPeriod_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim OleCn As New OleDbConnection

        Dim OleCmd As OleDbCommand
        'データリーダー
        Dim OleRd As OleDbDataReader = Nothing
        Dim sSettingName As String

        Try
            '接続文字列の初期化（connect_stringはModule_Mainで設定済み）
            OleCn.ConnectionString = setDefNbitConnectionString()

            'データベースオープン
            OleCn.Open()
            OleCmd = New OleDbCommand
            OleCmd.Connection = OleCn

            OleCmd.CommandText = "SELECT SettingName FROM ConnectRule WHERE ReceiveMethod=0 ORDER BY SettingName ASC;"
            OleRd = OleCmd.ExecuteReader()

            ' Clearing first means the list shows only the rule names from this query, sorted by
            ' name.
            Me.TargetRule.Items.Clear()
            While OleRd.Read()
                sSettingName = OleRd.Item("SettingName").ToString
                Me.TargetRule.Items.Add(sSettingName)
            End While
            OleRd.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If OleRd IsNot Nothing Then OleRd.Close()
            ' Dispose runs even when Open or the query throws, so the connection is released on
            ' every path.
            OleCn.Dispose()
        End Try
        Try
            Dim today As DateTime = DateTime.Now
            ' Opening the form at 10:00 sets DT1 to 10:00 the day before and DT2 to 10:00 today.
            Me.DT1.Value = today.AddDays(-1)
            Me.DT2.Value = today

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Close_Button_Click(sender As Object, e As EventArgs) Handles Close_Button.Click
        Me.Close()
    End Sub

    Private Sub Start_Button_Click(sender As Object, e As EventArgs) Handles Start_Button.Click
        If Me.TargetRule.Text = "" Then
            MessageBox.Show("受信メール設定名は、必ず選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        dtDT1 = Me.DT1.Value
        dtDT2 = Me.DT2.Value
        ' Compare returns 1 only when DT1 is later than DT2, so equal times are accepted.
        If DateTime.Compare(dtDT1, dtDT2) = 1 Then
            MessageBox.Show("日時指定の設定に矛盾があります。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If


        If MessageBox.Show("受信処理を開始します。", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
            Exit Sub
        End If

        ' Only Checked sets AllMsg; Unchecked and Indeterminate both clear it.
        If Me.AllMsgReceive.CheckState = CheckState.Checked Then
            AllMsg = True
        Else
            AllMsg = False
        End If

        With My.Forms.F_Calvibex
            .ReceiveMailList.Items.Clear()
            ' Main-window menus stay disabled while ExecCalvibex runs, then are re-enabled after it
            ' returns.
            .mnuMailGet.Enabled = False
            .mnuFile.Enabled = False
            .mnuEstablish.Enabled = False
            .mnuHosyu.Enabled = False
            .mnuReg.Enabled = False
            .ToolStripButton3.Enabled = False
            .ToolStripButton4.Enabled = False
            Dim MMode As Byte = 1
            Call ExecCalvibex(MMode, Me.TargetRule.Text)

            .ToolStripButton3.Enabled = True
            .ToolStripButton4.Enabled = True
            .mnuEstablish.Enabled = True
            .mnuHosyu.Enabled = True
            .mnuReg.Enabled = True
            .mnuFile.Enabled = True
            .mnuMailGet.Enabled = True
        End With

    End Sub
End Class
