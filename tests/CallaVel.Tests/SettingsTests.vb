Imports System.IO

' The 設定 menu's ログ削除ルール設定, 接続設定 and システムファイル選択.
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

    ' システムファイル選択 of the shared files, up to the restart: they are made from the program's own when none are
    ' shared yet; where the shared folder can't be made, the error is shown and the per-user files stay in use.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub TheSharedFilesAreMadeOrThePerUserFilesKept(ByVal blocked As Boolean)
        Main()
        Directory.CreateDirectory(Path.GetDirectoryName(App.SharedData))
        If blocked Then File.WriteAllText(App.SharedData, "")
        Try
            Ui.OnModal(Sub(f)
                           Ui.Ctl(Of RadioButton)(f, "RadioButton2").Checked = True
                           Ui.Click(f, "Setting_Button")
                           If f.Visible Then Ui.Click(f, "Cancel_Button")
                       End Sub)
            Ui.Answer(DialogResult.OK)
            Ui.Run(Sub() CallaVel.My.MyProject.Forms.DialogMode.ShowDialog())
            Assert.Equal(If(blocked, 0S, 1S), ClassRegistry.getSysFileType())
            Assert.Equal(Not blocked, File.Exists(Path.Combine(App.SharedData, "bppLog.nbs")))
            Assert.Equal(Path.Combine(If(blocked, App.UserData, App.SharedData), "bppRule.nbs"), Path.GetFullPath(defNbitFile.Replace("\", "/")))
        Finally
            If blocked Then File.Delete(App.SharedData)
        End Try
    End Sub

    ''' <summary>
    ''' In a child runner, the nth program (RESTART_CHILD = n): runs the program as its Sub Main does (the
    ''' program is then the entry assembly, so Application.Restart starts this runner again as n + 1), lists
    ''' 設定 > 受信メール設定 and, in the first two, switches to the other location; prints each box met.
    ''' </summary>
    Private Shared Sub RunProgram(ByVal n As Integer)
        Console.OutputEncoding = Text.Encoding.UTF8
        Console.WriteLine("PID " & Process.GetCurrentProcess().Id)
        Environment.SetEnvironmentVariable("RESTART_CHILD", CStr(n + 1))
        For i = 1 To If(n < 3, 3, 1)
            Ui.OnModal(Sub(f)
                           Console.WriteLine(Ui.Boxes.Last())
                           If TypeOf f Is CallaVel.ConnectList Then
                               Console.WriteLine("LISTED " & String.Join(",", Ui.Ctl(Of ListView)(f, "ListView1").Items.Cast(Of ListViewItem)().Select(Function(r) r.Text)))
                               Ui.Click(f, "CloseButton")
                           ElseIf TypeOf f Is CallaVel.DialogMode Then
                               Ui.Ctl(Of RadioButton)(f, If(Ui.Ctl(Of RadioButton)(f, "RadioButton1").Checked, "RadioButton2", "RadioButton1")).Checked = True
                               f.BeginInvoke(Sub() Ui.Click(f, "Setting_Button"))
                           Else
                               f.DialogResult = DialogResult.OK
                           End If
                       End Sub)
        Next
        Ui.Run(Sub()
                   AddHandler CallaVel.My.MyProject.Application.Startup,
                       Sub()
                           Dim main = CallaVel.My.MyProject.Forms.F_Calvibex
                           AddHandler main.Shown, Sub()
                                                      Ui.Click(main, "mnuServer")
                                                      If n < 3 Then Ui.Click(main, "mnuSystemFile") Else main.Close()
                                                  End Sub
                       End Sub
                   AppDomain.CurrentDomain.ExecuteAssemblyByName("CallaVel")
               End Sub)
        ' As the program's process does when its Sub Main returns (the runner's domain unload can hang here).
        Environment.Exit(0)
    End Sub

    ' Per-user -> shared -> per-user from the running program: each program ends and the restarted one opens,
    ' without the "already running" box, on the files chosen, whose rules it lists.
    <Fact>
    Public Sub SwitchingTheSystemFilesRestartsTheProgramOnThem()
        Dim n = CInt(If(Environment.GetEnvironmentVariable("RESTART_CHILD"), "0"))
        If n > 0 Then
            RunProgram(n)
            Return
        End If
        App.NewUser()
        ClassRegistry.setLicensingValue()
        For Each place In {App.UserData, App.SharedData}
            Directory.CreateDirectory(place)
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bppRule.nbs"), Path.Combine(place, "bppRule.nbs"))
            Receive.Rx.Rows(Path.Combine(place, "bppRule.nbs"), "INSERT INTO ConnectRule (SettingName, ReceiveMethod, Validity, SettingState) VALUES (?, 0, 1, 0)", If(place = App.UserData, "個人", "共通"))
        Next
        Dim psi As New ProcessStartInfo("mono", "xunit.console.exe CallaVel.Tests.dll -noshadow -method CallaVel.Tests.SettingsTests.SwitchingTheSystemFilesRestartsTheProgramOnThem") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        psi.EnvironmentVariables("RESTART_CHILD") = "1"
        Dim lines As New List(Of String), closed As New Threading.ManualResetEvent(False), allEnded As Boolean
        Using p = Process.Start(psi)
            ' The output closes when every program (each writes to it) has ended.
            AddHandler p.OutputDataReceived, Sub(s, e)
                                                 If e.Data Is Nothing Then closed.Set() Else SyncLock lines : lines.Add(e.Data) : End SyncLock
                                             End Sub
            p.BeginOutputReadLine()
            allEnded = closed.WaitOne(90000)
            ' Any program still running is ended here.
            SyncLock lines
                For Each line In lines.Where(Function(l) l.StartsWith("PID "))
                    Try
                        Process.GetProcessById(CInt(line.Substring(4))).Kill()
                    Catch ex As Exception
                    End Try
                Next
            End SyncLock
            closed.WaitOne(10000)
        End Using
        Assert.DoesNotContain("PeltaVoは既に起動しているので二重に起動することはできません。", lines)
        Assert.Equal({"LISTED 個人", "LISTED 共通", "LISTED 個人"}, lines.Where(Function(l) l.StartsWith("LISTED ")))
        Assert.True(allEnded, String.Join(vbLf, lines))
    End Sub
End Class
