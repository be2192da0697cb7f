''' <summary>
''' ログ削除ルール設定: days kept of the event log (LogSave1), the receive log (LogSave2) and the
''' error log (LogSave3), purged by F_Calvibex.LogDelete at start-up.
''' </summary>
Public Class RegLogDelete

    Private Sub RegLogDelete_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' -1 means not set yet; LogDelete then stores 30 days, which is shown here.
        Dim d1 As Short = ClassRegistry.getLogSave1()
        Dim d2 As Short = ClassRegistry.getLogSave2()
        Dim d3 As Short = ClassRegistry.getLogSave3()
        EventLogDays.Value = If(d1 = -1, 30, d1)
        ReceiveLogDays.Value = If(d2 = -1, 30, d2)
        ErrorLogDays.Value = If(d3 = -1, 30, d3)
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ClassRegistry.setLogSave(CShort(EventLogDays.Value), CShort(ReceiveLogDays.Value), CShort(ErrorLogDays.Value))
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
