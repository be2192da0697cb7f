''' <summary>
''' 接続設定: the receive schedule, manual (0), every autoConnectInterval minutes (1) or daily at
''' autoConnectTime (2). OK stores it in the registry and sets the next run as start-up does.
''' </summary>
Public Class FConn

    Private Sub FConn_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClassRegistry.getConnectValue()
        Select Case autoConnectMode
            Case 1
                RadioButton2.Checked = True
            Case 2
                RadioButton3.Checked = True
            Case Else
                RadioButton1.Checked = True
        End Select
        ' An interval of 0 (never set) keeps the designer's 60 minutes.
        If autoConnectInterval > 0 Then
            ConnectInterval.Value = autoConnectInterval
        End If
        ' Only the time of day is shown; autoConnectTime stays MinValue when Connect was never written.
        ConnectTime.Value = Date.Today.Add(autoConnectTime.TimeOfDay)
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If RadioButton2.Checked Then
            autoConnectMode = 1
        ElseIf RadioButton3.Checked Then
            autoConnectMode = 2
        Else
            autoConnectMode = 0
        End If
        autoConnectInterval = CShort(ConnectInterval.Value)
        ' The next daily run is today at the chosen time, or tomorrow when that time has passed.
        autoConnectTime = Date.Today.AddHours(ConnectTime.Value.Hour).AddMinutes(ConnectTime.Value.Minute)
        If autoConnectTime <= Now Then
            autoConnectTime = autoConnectTime.AddDays(1)
        End If
        ClassRegistry.setConnectValue(autoConnectMode, autoConnectInterval, autoConnectTime.ToString)

        ' As at start-up, so that Timer1 (enabled by the caller) fires at the next time, not at once.
        If autoConnectMode = 0 Then
            F_Calvibex.lblState.Text = "手動接続モード"
        Else
            nextExecTime = If(autoConnectMode = 1, Now.AddMinutes(autoConnectInterval), autoConnectTime)
            F_Calvibex.lblState.Text = "次回接続時間 : " & nextExecTime.ToString("HH:mm")
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
