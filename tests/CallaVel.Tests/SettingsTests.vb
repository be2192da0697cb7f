Imports System.IO

' Issue 6, jobs 4, 6 and 7: the 設定 menu's ログ削除ルール設定, 接続設定 and システムファイル選択.
Public Class SettingsTests
    ''' <summary>A new user with the main form open; the schedule globals as a new process has them.</summary>
    Private Shared Function Main() As CallaVel.F_Calvibex
        autoConnectMode = 0 : autoConnectInterval = 0 : autoConnectTime = Nothing : nextExecTime = Nothing
        App.NewUser()
        Return App.Start()
    End Function

    <Fact>
    Public Sub TheRetentionPeriodsAreShownAndSaved()
        Dim start = Main()
        Dim names = {"EventLogDays", "ReceiveLogDays", "ErrorLogDays"}
        Dim shown As New List(Of String)
        For Each button In {"OK_Button", "Cancel_Button"}
            Dim b = button
            Ui.OnModal(Sub(f)
                           shown.Add(String.Join(",", names.Select(Function(n) Ui.Ctl(Of NumericUpDown)(f, n).Value)))
                           For i = 0 To 2
                               Ui.Ctl(Of NumericUpDown)(f, names(i)).Value = If(b = "OK_Button", 5 + 5 * i * i, 1)
                           Next
                           Ui.Click(f, b)
                       End Sub)
            Ui.Run(Sub() Ui.Click(start, "mnuLogDelete"))
        Next
        ' Unset periods became 30 days at the first start; Cancel keeps what OK saved.
        Assert.Equal({"30,30,30", "5,10,25"}, shown)
        Assert.Equal({5S, 10S, 25S}, {ClassRegistry.getLogSave1(), ClassRegistry.getLogSave2(), ClassRegistry.getLogSave3()})
    End Sub

    ' Mode 0 manual, 1 every N minutes from now, 2 daily at a time: today when it is still ahead, else
    ' tomorrow. The schedule is in force at once and again after a restart.
    <Theory>
    <InlineData(0, 0)>
    <InlineData(1, 0)>
    <InlineData(2, 90)>
    <InlineData(2, -90)>
    Public Sub TheScheduleSetsTheNextTimeAndTheTimer(ByVal mode As Integer, ByVal minutes As Integer)
        Dim start = Main()
        Dim at = Now.AddMinutes(minutes)
        Ui.OnModal(Sub(f)
                       Ui.Ctl(Of RadioButton)(f, "RadioButton" & (mode + 1)).Checked = True
                       Ui.Ctl(Of NumericUpDown)(f, "ConnectInterval").Value = 15
                       Ui.Ctl(Of DateTimePicker)(f, "ConnectTime").Value = at
                       Ui.Click(f, "OK_Button")
                   End Sub)
        Ui.Run(Sub() Ui.Click(start, "mnuConnectSet"))
        Dim expected = If(mode = 1, Now.AddMinutes(15), Date.Today.AddHours(at.Hour).AddMinutes(at.Minute))
        If mode = 2 AndAlso expected <= Now Then expected = expected.AddDays(1)
        For Each restarted In {False, True}
            If restarted Then
                App.Close()
                start = App.Start()
            End If
            Ui.Run(Sub()
                       Assert.Equal(mode <> 0, start.Timer1.Enabled)
                       If mode = 0 Then
                           Assert.Equal("手動接続モード", start.lblState.Text)
                       Else
                           Assert.InRange(nextExecTime, expected.AddSeconds(-5), expected.AddSeconds(5))
                           Assert.Equal("次回接続時間 : " & nextExecTime.ToString("HH:mm"), start.lblState.Text)
                       End If
                   End Sub)
        Next
        App.Close()
    End Sub

    ''' <summary>Chooses per-user (RadioButton1) or shared (RadioButton2) files; returns what Application.Restart threw.</summary>
    Private Shared Function Switch(ByVal start As CallaVel.F_Calvibex, ByVal radio As String) As Exception
        Dim restart As Exception = Nothing
        Ui.OnModal(Sub(f)
                       Ui.Ctl(Of RadioButton)(f, radio).Checked = True
                       f.BeginInvoke(Sub()
                                         Try
                                             Ui.Click(f, "Setting_Button")
                                         Catch ex As Exception
                                             restart = ex
                                         End Try
                                     End Sub)
                   End Sub)
        Ui.Answer(DialogResult.OK)
        Ui.Run(Sub() Ui.Click(start, "mnuSystemFile"))
        Assert.Equal("設定ファイルが変更されたので、プログラムを再起動します。", Ui.Boxes(1))
        Return restart
    End Function

    ' The test runner has no entry assembly, so Application.Restart throws NotSupportedException before it
    ' closes anything; the restart is then the main form started again as My.Application starts it. The
    ' event log's accounts show which files the restarted program works on.
    <Fact>
    Public Sub SwitchingTheSystemFilesCopiesThemSavesTheChoiceAndRestartsOnThem()
        Dim start = Main()
        Dim restart = Function() As String
                          App.Close()
                          start = App.Start()
                          Dim accounts As String = Nothing
                          LogsTests.Open(start, "mnuEventLog", True, Sub(f) accounts = String.Join(",", Ui.Ctl(Of DataGridView)(f, "DataGridView1").Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells("Account").Value)))
                          Return accounts
                      End Function
        Assert.IsType(Of NotSupportedException)(Switch(start, "RadioButton2"))
        Assert.Equal(1, ClassRegistry.getSysFileType())
        For Each name In {"bppRule.nbs", "bpReg.nbs", "bppLog.nbs"}
            Assert.True(File.Exists(Path.Combine(strCommonAppDataPath.Replace("\", "/"), name)), name)
        Next
        ReDim rtnInfo(1)
        rtnInfo(1).Account = "共通"
        addEventLogStart(1)
        Assert.Equal("共通", restart())
        Assert.IsType(Of NotSupportedException)(Switch(start, "RadioButton1"))
        Assert.Equal(0, ClassRegistry.getSysFileType())
        Assert.Equal("", restart())
        App.Close()
    End Sub
End Class
