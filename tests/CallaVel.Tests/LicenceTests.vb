Imports System.IO
Imports Microsoft.Win32

' The start-up licence flow and the 登録, その他 and ファイル > 終了 menus, for a new user, a user
' in the trial and one after it. A key is only ever tried to be refused. What ends with `End` runs in a
' child process: this runner on the same test, which then takes the child's part.
Public Class LicenceTests
    Private Const Master As String = "Software\Pelvolor\CallaVel\Master"
    ''' <summary>
    ''' A child prints this only when the program returned instead of ending its process. Its
    ''' absence from the output shows End ran.
    ''' </summary>
    Private Const NotEnded As String = "LICENCE-CHILD: the program did not end"
    ''' <summary>
    ''' RunChild sets this in the child's environment. Each child-capable test checks it first to
    ''' choose its part.
    ''' </summary>
    Private Shared ReadOnly IsChild As Boolean = Environment.GetEnvironmentVariable("LICENCE_CHILD") IsNot Nothing

    ''' <summary>
    ''' A user who agreed to the licence, with the globals of a new process; a trial limit `days` ahead
    ''' (written as the program writes it) and a registered user when asked.
    ''' </summary>
    Private Shared Sub Prepare(Optional ByVal days As Integer = 0, Optional ByVal user As String = Nothing)
        App.NewUser()
        ' The program keeps the user, code, keys and mode in module globals that outlive a form.
        ' They are reset as a fresh process would have them.
        RegUserName = Nothing : RegGroupName = Nothing : RegCodeNumber = Nothing : CryptCode = Nothing : OrgCode = Nothing
        RegSerialKey1 = Nothing : RegSerialKey2 = Nothing : RegSerialKey3 = Nothing
        RegSerialKey4 = Nothing : RegSerialKey5 = Nothing : RegSerialKey6 = Nothing
        ModeFlag = 0
        ' With the agreement recorded, App.Start queues no Agree click.
        ClassRegistry.setLicensingValue()
        If user IsNot Nothing Then ClassRegistry.setMasterValue(user, "", "1234")
        ' With days 0 no limit is written at all. 30 and -1 use the program's own setters, and any
        ' other value is written by hand in both places the program reads.
        If days = 30 Then
            ClassRegistry.setTrialLimitValue()
        ElseIf days = -1 Then
            ClassRegistry.setTrialLimitYesterday()
        ElseIf days <> 0 Then
            Dim limit = Date.Today.AddDays(days)
            ' The limit is stored twice: as the hex of its yyyyMMdd number in Common, and as year,
            ' month and day in binary. For 2024-03-05 these are the hex of 20240305 and
            ' "11111101000", "11", "101".
            Registry.CurrentUser.CreateSubKey("Software\Pelvolor\Common").SetValue("342A", Convert.ToString(CInt(limit.ToString("yyyyMMdd")), 16))
            Dim key = Registry.CurrentUser.CreateSubKey("Software\Pelvolor\CallaVel")
            key.SetValue("100", Convert.ToString(limit.Year, 2))
            key.SetValue("010", Convert.ToString(limit.Month, 2))
            key.SetValue("001", Convert.ToString(limit.Day, 2))
            key.Close()
        End If
    End Sub

    ''' <summary>Answers a notice or message box with its OK (DialogTrialEnd: ライセンス登録モードで開く).</summary>
    Private Shared Sub Ok(ByVal f As Form)
        ' The trial dialogs close through their own OK button so that its handler runs. Any other
        ' box just gets DialogResult OK, which closes it.
        If TypeOf f Is CallaVel.DialogTrial OrElse TypeOf f Is CallaVel.DialogTrialEnd Then
            Ui.Click(f, "OK_Button")
        Else
            f.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Shared Function Locked(ByVal main As CallaVel.F_Calvibex) As Boolean
        Dim result As Boolean
        ' Checked on the UI thread. It is true only when mnuFile, mnuConnect, mnuEstablish,
        ' mnuHosyu and ToolStrip1 are all disabled; a single enabled item means not locked.
        Ui.Run(Sub() result = Not (main.mnuFile.Enabled Or main.mnuConnect.Enabled Or main.mnuEstablish.Enabled Or main.mnuHosyu.Enabled Or main.ToolStrip1.Enabled))
        Return result
    End Function

    ''' <summary>Runs this test in a child runner, which takes the child's part; returns what it printed.</summary>
    Private Shared Function RunChild(ByVal test As String) As String
        ' The child is the xunit console under mono, filtered by -method to this one test. It runs
        ' from the test folder so the relative exe and dll names resolve.
        Dim psi As New ProcessStartInfo("mono", "xunit.console.exe CallaVel.Tests.dll -noshadow -method CallaVel.Tests.LicenceTests." & test) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        psi.EnvironmentVariables("LICENCE_CHILD") = "1"
        Using p = Process.Start(psi)
            ' Reading starts before the wait, so a child that fills the pipe cannot stall while
            ' the parent waits for it.
            Dim out = p.StandardOutput.ReadToEndAsync()
            ' A child still running after two minutes is killed, and whatever it printed until
            ' then is still returned.
            If Not p.WaitForExit(120000) Then p.Kill()
            Return out.Result
        End Using
    End Function

    ''' <summary>In the child: prints each box met, answered by `answer`.</summary>
    Private Shared Sub Print(ByVal answer As Action(Of Form))
        ' UTF-8 matches StandardOutputEncoding in RunChild, so the Japanese box texts reach the
        ' parent intact.
        Console.OutputEncoding = Text.Encoding.UTF8
        Ui.OnModal(Sub(f)
                       ' Boxes.Last() is the record of the box about to be answered, so it is
                       ' printed before answer closes it.
                       Console.WriteLine(Ui.Boxes.Last())
                       answer(f)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DecliningTheAgreementEndsAndItIsAskedAgain()
        If IsChild Then
            ' The child shows the main form directly rather than through App.Start, so no Agree
            ' click is queued and the agreement is declined.
            Print(Sub(f) Ui.Click(f, "Disagree_Button"))
            Ui.Run(Sub() CallaVel.My.MyProject.Forms.F_Calvibex.Show())
            Console.WriteLine(NotEnded)
            Return
        End If
        ' The parent wipes the user first, so the child finds no agreement recorded and asks for
        ' it.
        App.NewUser()
        Dim out = RunChild("DecliningTheAgreementEndsAndItIsAskedAgain")
        Assert.Contains("DialogLicensing: ", out)
        Assert.DoesNotContain(NotEnded, out)
        Assert.False(File.Exists(Path.Combine(App.UserData, "bppRule.nbs")))
        ' The agreement is still unrecorded, so App.Start queues an Agree click, and the first box
        ' met is the agreement again.
        App.Start()
        Assert.StartsWith("DialogLicensing: ", Ui.Boxes(0))
    End Sub

    <Fact>
    Public Sub ASecondStartIsRefused()
        If IsChild Then
            Print(AddressOf Ok)
            ' The parent's main form is still open while the child starts, so this second start is
            ' met with the refusal box and the process ends.
            App.Start()
            Console.WriteLine(NotEnded)
            Return
        End If
        Prepare()
        App.Start()
        Dim out = RunChild("ASecondStartIsRefused")
        Assert.Contains("PeltaVoは既に起動しているので二重に起動することはできません。", out)
        Assert.DoesNotContain(NotEnded, out)
    End Sub

    ' 30: the trial as the first receive starts it; 31 days left still pass, 32 are a tampered limit,
    ' moved to yesterday; -1: the trial is over. The next start shows what the stored limit says.
    <Theory>
    <InlineData(30, "試用期限は、あと29日です。", False)>
    <InlineData(31, "試用期限は、あと30日です。", False)>
    <InlineData(32, "システムが管理している試用期限の情報が正しくないためライセンス登録モードでプログラムを起動します。", True)>
    <InlineData(-1, "DialogTrialEnd: PeltaVo 試用期間終了のご案内", True)>
    Public Sub TheTrialLimitDecidesTheNoticeAndTheLock(ByVal days As Integer, ByVal notice As String, ByVal locks As Boolean)
        Prepare(days)
        ' The first start shows the notice. The second repeats it while the trial runs, or shows
        ' the trial-end dialog once the limit is yesterday or past. Example: days 31 writes a
        ' limit 31 days ahead, and the notice counts 30 left.
        For Each expected In {notice, If(locks, "DialogTrialEnd: PeltaVo 試用期間終了のご案内", notice)}
            Dim seen As String = Nothing
            Ui.OnModal(Sub(f)
                           ' DialogTrial's text is read from its label, and every other box from
                           ' its record.
                           seen = If(TypeOf f Is CallaVel.DialogTrial, Ui.Ctl(Of Label)(f, "Label1").Text, Ui.Boxes.Last())
                           Ok(f)
                       End Sub)
            Dim main = App.Start()
            Assert.Equal(expected, seen)
            Assert.Equal(locks, Locked(main))
            ' Close clears the default form instance, so the next Start builds a new main form and
            ' runs the start checks again.
            App.Close()
        Next
    End Sub

    <Fact>
    Public Sub TheWindowIsRestoredAndExitSavesItAndEnds()
        If IsChild Then
            ' In the child, the window is moved, then mnuExit saves its position and ends the
            ' process before NotEnded can print.
            Dim main = App.Start()
            Ui.Run(Sub()
                       main.SetBounds(50, 60, 800, 600)
                       Ui.Click(main, "mnuExit")
                   End Sub)
            Console.WriteLine(NotEnded)
            Return
        End If
        Prepare()
        ' The stored position is a leading field followed by x, y, width and height, and the first
        ' start must restore those bounds.
        ClassRegistry.setWindowPos("0,30,40,900,700")
        Dim first = App.Start()
        Ui.Run(Sub() Assert.Equal(New Drawing.Rectangle(30, 40, 900, 700), first.Bounds))
        App.Close()
        Dim out = RunChild("TheWindowIsRestoredAndExitSavesItAndEnds")
        Assert.DoesNotContain(NotEnded, out)
        ' Read from Mono's registry file: this process keeps the key it read before.
        Dim saved = File.ReadAllText(Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".mono/registry/CurrentUser/software/pelvolor/callavel/setting/values.xml"))
        ' The saved value has the same form: the leading 0, then the child's bounds.
        Assert.Contains(">0,50,60,800,600<", saved)
    End Sub

    <Fact>
    Public Sub TheUserIsSavedAndReadBackAtTheNextStart()
        Prepare()
        Dim main = App.Start()
        Ui.OnModal(Sub(f)
                       Ui.Ctl(Of TextBox)(f, "RegistrationName").Text = "山田太郎"
                       Ui.Ctl(Of TextBox)(f, "RegistrationGroup").Text = "営業部"
                       Ui.Ctl(Of TextBox)(f, "RegistrationCode").Text = "2468"
                       Ui.Click(f, "OkButton")
                   End Sub)
        Ui.Run(Sub()
                   ' The key menu stays disabled until a user is registered.
                   Assert.False(main.mnuRegKey.Enabled)
                   Ui.Click(main, "mnuRegUser")
                   Assert.True(main.mnuRegKey.Enabled)
               End Sub)
        Dim stored = Registry.CurrentUser.OpenSubKey(Master)
        Assert.Equal("山田太郎", stored.GetValue("User"))
        Assert.Equal("営業部", stored.GetValue("Group"))
        ' The code is stored, but not as the digits typed.
        Assert.DoesNotContain("2468", CStr(stored.GetValue("Code")))
        ' No trial yet: the first receive starts it.
        Assert.Equal(0, ClassRegistry.getStateValue())
        App.Close()
        ' Cleared so the dialog at the next start can show only what the registry and decryption
        ' give back.
        RegUserName = Nothing : RegGroupName = Nothing : RegCodeNumber = Nothing
        main = App.Start()
        Dim shown As String = Nothing
        Ui.OnModal(Sub(f)
                       shown = Ui.Ctl(Of TextBox)(f, "RegistrationName").Text & "/" & Ui.Ctl(Of TextBox)(f, "RegistrationGroup").Text & "/" & Ui.Ctl(Of TextBox)(f, "RegistrationCode").Text
                       Ui.Click(f, "CancelButton_Renamed")
                   End Sub)
        Ui.Run(Sub() Ui.Click(main, "mnuRegUser"))
        ' The code comes back as typed, so the stored form decrypts to 2468.
        Assert.Equal("山田太郎/営業部/2468", shown)
    End Sub

    <Theory>
    <InlineData(" ", "1234", "ユーザー名が入力されていません")>
    <InlineData("山田", "", "暗証番号が入力されていません")>
    <InlineData("山田", "123", "入力された暗証番号が正しくありません")>
    Public Sub AnIncompleteUserIsRefused(ByVal name As String, ByVal code As String, ByVal message As String)
        Prepare()
        Dim main = App.Start()
        Dim open As Boolean
        Ui.OnModal(Sub(f)
                       ' A name of one space counts as missing. "123" is refused while "1234" and
                       ' "2468" are accepted elsewhere in this class.
                       Ui.Ctl(Of TextBox)(f, "RegistrationName").Text = name
                       Ui.Ctl(Of TextBox)(f, "RegistrationCode").Text = code
                       Ui.Click(f, "OkButton")
                       ' Read after OK: a refusal leaves the dialog visible, and Cancel then
                       ' closes it.
                       open = f.Visible
                       Ui.Click(f, "CancelButton_Renamed")
                   End Sub)
        Ui.Answer(DialogResult.OK)
        Ui.Run(Sub() Ui.Click(main, "mnuRegUser"))
        ' Boxes(0) is the registration dialog's record and Boxes(1) the refusal.
        Assert.Equal(message, Ui.Boxes(1))
        Assert.True(open)
        ' The null-conditional covers a Master key that was never created.
        Assert.Null(Registry.CurrentUser.OpenSubKey(Master)?.GetValue("User"))
    End Sub

    ' The licence and the server licence: a key that does not match is refused and nothing is stored.
    <Theory>
    <InlineData("mnuRegKey", 1, "シリアルコードを登録することができません。")>
    <InlineData("mnuRegServerKey", 4, "サーバー用シリアルコードを登録することができません。")>
    Public Sub AWrongKeyIsRefusedAndNothingStored(ByVal menu As String, ByVal first As Integer, ByVal message As String)
        Prepare(user:="山田太郎")
        Dim main = App.Start()
        Dim open As Boolean
        Ui.OnModal(Sub(f)
                       ' `first` numbers the first of three key boxes: KeyNum1 to 3 for the
                       ' licence, KeyNum4 to 6 for the server licence.
                       Ui.Ctl(Of TextBox)(f, "KeyNum" & first).Text = "AAAAA"
                       Ui.Ctl(Of TextBox)(f, "KeyNum" & first + 1).Text = "BBBBB"
                       Ui.Ctl(Of TextBox)(f, "KeyNum" & first + 2).Text = "CCCCCCCC"
                       Ui.Click(f, "OkButton")
                       open = f.Visible
                       Ui.Click(f, "CancelButton_Renamed")
                   End Sub)
        Ui.Answer(DialogResult.OK)
        Ui.Run(Sub() Ui.Click(main, menu))
        ' StartsWith is used because the refusal text may go on after this sentence.
        Assert.StartsWith(message, Ui.Boxes(1))
        Assert.True(open)
        Assert.Equal(0, ModeFlag)
        For Each hive In {Registry.CurrentUser, Registry.LocalMachine}
            Dim stored = hive.OpenSubKey(Master)
            ' Both hives are checked. Concatenation treats a missing value as empty, so the check
            ' passes only when neither Key1 nor Key4 holds anything.
            Assert.True(stored Is Nothing OrElse stored.GetValue("Key1") & stored.GetValue("Key4") = "")
        Next
    End Sub

    ' A wrong key in the registry (licence, or server licence in HKLM) starts the program in the trial.
    <Theory>
    <InlineData(False, "シリアル番号が正しくないため試用モードで起動します。")>
    <InlineData(True, "サーバー用シリアルコードが正しくないため試用モードで起動します。")>
    Public Sub AWrongStoredKeyStartsInTheTrial(ByVal server As Boolean, ByVal message As String)
        ' A running trial and a registered user, so falling back still leaves a valid trial to
        ' start in.
        Prepare(30, "山田太郎")
        If server Then
            ClassRegistry.setSerialServerValue("山田太郎", "", "1234", "AAAAA", "BBBBB", "CCCCCCCC")
        Else
            ClassRegistry.setSerialValue("AAAAA", "BBBBB", "CCCCCCCC", 1)
        End If
        ' Two Oks: one for the key message, one for the trial notice after it.
        Ui.OnModal(AddressOf Ok)
        Ui.OnModal(AddressOf Ok)
        Dim main = App.Start()
        Assert.Equal({message, "DialogTrial: PeltaVo試用のご案内"}, Ui.Boxes)
        Assert.Equal(0, ModeFlag)
        ' Falling back to the trial leaves the menus usable.
        Assert.False(Locked(main))
    End Sub

    <Theory>
    <InlineData(DialogResult.OK)>
    <InlineData(DialogResult.Cancel)>
    Public Sub ClearingRemovesTheUserAndTheKeys(ByVal answer As DialogResult)
        Prepare(user:="山田太郎")
        ClassRegistry.setSerialValue("AAAAA", "BBBBB", "CCCCCCCC", 1)
        ' This OK answers the box the start shows for the stored key.
        Ui.Answer(DialogResult.OK)
        Dim main = App.Start()
        ' The answer to the clear confirmation decides everything below; only OK removes anything.
        Ui.Answer(answer)
        Ui.Run(Sub() Ui.Click(main, "mnuRegClear"))
        Dim cleared = answer = DialogResult.OK
        Dim stored = Registry.CurrentUser.OpenSubKey(Master)
        For Each name In {"User", "Group", "Code", "Key1", "Key2", "Key3"}
            ' On OK each of the six values is gone, and on Cancel each is still there.
            Assert.Equal(cleared, stored.GetValue(name) Is Nothing)
        Next
        Assert.Equal(cleared, RegUserName & RegCodeNumber & RegSerialKey1 & RegSerialKey2 & RegSerialKey3 = "")
        ' After clearing, mnuRegKey goes back to disabled, as before any user was registered.
        Ui.Run(Sub() Assert.Equal(Not cleared, main.mnuRegKey.Enabled))
    End Sub

    <Fact>
    Public Sub TheVersionShowsTheProgramAndTheUser()
        Prepare(user:="山田太郎")
        Dim main = App.Start()
        Dim shown As String = Nothing
        Ui.OnModal(Sub(f)
                       shown = Ui.Ctl(Of Label)(f, "LabelVersion").Text & "/" & Ui.Ctl(Of Label)(f, "LabelUser").Text
                       Ok(f)
                   End Sub)
        Ui.Run(Sub() Ui.Click(main, "mnuVersion"))
        ' The version label carries the assembly version after "バージョン ", and the user label
        ' carries the registered name.
        Assert.Equal("バージョン " & GetType(CallaVel.F_Calvibex).Assembly.GetName().Version.ToString() & "/ユーザー名 : 山田太郎", shown)
    End Sub

    ' The help file beside the program is missing here; the browser calls fail (no browser can start:
    ' PATH is empty meanwhile) and their errors are swallowed.
    <Theory>
    <InlineData("mnuHelp", "ヘルプファイルが見つからないため開くことができません。")>
    <InlineData("nmuSupport", Nothing)>
    <InlineData("nmuHome", Nothing)>
    Public Sub HelpAndTheWebItems(ByVal menu As String, ByVal message As String)
        Prepare()
        Dim main = App.Start()
        Dim path = Environment.GetEnvironmentVariable("PATH")
        ' PATH points at the user data folder, where no browser exists.
        Environment.SetEnvironmentVariable("PATH", App.UserData)
        If message IsNot Nothing Then Ui.Answer(DialogResult.OK)
        Try
            Ui.Run(Sub() Ui.Click(main, menu))
        Finally
            ' Restored in Finally so later tests keep their PATH even if the click throws.
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
        Assert.Equal(If(message Is Nothing, {}, {message}), Ui.Boxes.ToArray())
    End Sub

    ' The trial note outlives a wiped registry: the next start is not a new user's.
    <Fact>
    Public Sub AWipedRegistryAfterTheTrialBeganIsCaught()
        Prepare()
        App.Start()
        ' The note is written somewhere the registry wipe below does not reach.
        Module7.setLicenseNote()
        App.Close()
        Registry.CurrentUser.DeleteSubKeyTree("Software\Pelvolor")
        ' Re-agreed so no licence dialog shows at the next start.
        ClassRegistry.setLicensingValue()
        Ui.Answer(DialogResult.OK)
        Dim main = App.Start()
        Assert.Equal("システムが管理している情報が正しくないためライセンス登録モードでプログラムを起動します。", Ui.Boxes(0))
        Assert.True(Locked(main))
        ' The state is 1 here, where a user without a trial reads 0.
        Assert.Equal(1, ClassRegistry.getStateValue())
    End Sub
End Class
