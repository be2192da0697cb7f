' Reads and writes the program's settings, identity, serial keys, connection schedule and trial
' expiry in the Windows registry, mostly under the current user's hive and for server licences
' under the local machine hive. Most readers copy values into module-level globals declared
' elsewhere, such as RegUserName, RegSerialKey1 to RegSerialKey6, StateValue and autoConnectMode,
' rather than returning them. The access code travels through Cryptogram: callers set CryptFlag to
' "Code", then the encrypted form is taken from CryptCode and the decrypted form from OrgCode.
' Readers that use OpenSubKey recover from a missing key by catching the NullReferenceException it
' causes, and most writers swallow every exception. The trial limit is stored twice in different
' encodings, and getTrialLimitValue accepts it only when both copies agree.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32

Module ClassRegistry

    ''' <summary>
    ''' All paths are relative to a hive chosen per method, usually Registry.CurrentUser; the same
    ''' Master path is also used under LocalMachine for server licences.
    ''' </summary>
    Const conRegKey As String = "Software\Pelvolor\CallaVel"
    Const conRegKeyMaster As String = "Software\Pelvolor\CallaVel\Master"
    Const conRegKeyFilePath As String = "Software\Pelvolor\CallaVel\FilePath"
    Const conRegKeyConnect As String = "Software\Pelvolor\CallaVel\Connect"
    Const conRegKeySetting As String = "Software\Pelvolor\CallaVel\Setting"
    Const conRegKeyCommon As String = "Software\Pelvolor\Common"
    Const conRegKeySerial As String = "Software\Pelvolor\Serial"

    ''' <summary>
    ''' The parameters are ByRef but are never reassigned here, so callers' variables are not
    ''' changed.
    ''' </summary>
    Public Sub setMasterValue(ByRef InputUser As String, ByRef InputGroupName As String, ByRef InputCode As String)

        Dim rkey As String = conRegKeyMaster
        Try
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeyMaster.SetValue("User", InputUser)
            rkeyMaster.SetValue("Group", InputGroupName)
            ' CryptFlag must be set before Encrypt, and CryptCode is read only after it, because
            ' that global is where the encrypted text is written back; only the encrypted form of
            ' the code is stored.
            CryptFlag = "Code"
            Cryptogram.Encrypt(InputCode)
            rkeyMaster.SetValue("Code", CryptCode)
            rkeyMaster.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
    End Sub
    ''' <summary>
    ''' Fills RegUserName, RegGroupName and RegCodeNumber from the Master key; the stored code is
    ''' decrypted through the same CryptFlag and CryptCode handshake that setMasterValue uses.
    ''' </summary>
    Public Sub getMasterValue()
        Dim rkey As String = conRegKeyMaster
        Try
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.OpenSubKey(rkey)
            RegUserName = DirectCast(rkeyMaster.GetValue("User"), String)
            RegGroupName = DirectCast(rkeyMaster.GetValue("Group"), String)
            CryptCode = DirectCast(rkeyMaster.GetValue("Code"), String)
            rkeyMaster.Close()
        Catch ex As System.NullReferenceException
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
        End Try
        ' Runs whether or not the read succeeded, so after a missing key it decrypts whatever
        ' CryptCode already held.
        CryptFlag = "Code"
        Cryptogram.Decrypt(CryptCode)
        RegCodeNumber = OrgCode

    End Sub
    ''' <summary>
    ''' Loads the auto-connect mode, interval and time into globals; if the key is missing they keep
    ''' their previous values and the key is created.
    ''' </summary>
    Public Sub getConnectValue()
        Dim rkey As String = conRegKeyConnect
        Try
            Dim rkeyConnect As RegistryKey = Registry.CurrentUser.OpenSubKey(rkey)
            ' CInt of a missing value gives 0, so an absent AutoMode or Interval reads as 0 rather
            ' than failing.
            autoConnectMode = CShort(CInt(rkeyConnect.GetValue("AutoMode")))
            autoConnectInterval = CShort(CInt(rkeyConnect.GetValue("Interval")))
            If rkeyConnect.GetValue("Time") Is Nothing Then
                autoConnectTime = Date.Today
            Else
                ' Parsed with the current culture, so the text written by setConnectValue or
                ' setConnectTimeValue must use a format that culture accepts.
                autoConnectTime = Date.Parse(rkeyConnect.GetValue("Time").ToString)
            End If
            rkeyConnect.Close()
        Catch ex As System.NullReferenceException
            Dim rkeyConnect As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
        End Try

    End Sub
    ''' <summary>
    ''' Mode and interval are stored as integer values and the time as text; getConnectValue reads
    ''' them back with CInt and Date.Parse.
    ''' </summary>
    Public Sub setConnectValue(ByVal AutoMode As Integer, ByVal Interval As Integer, ByVal Time As String)

        Dim rkey As String = conRegKeyConnect
        Try
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeyMaster.SetValue("AutoMode", AutoMode)
            rkeyMaster.SetValue("Interval", Interval)
            rkeyMaster.SetValue("Time", Time)
            rkeyMaster.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
    End Sub
    ''' <summary>
    ''' Updates only the Time value and leaves the mode and interval untouched.
    ''' </summary>
    Public Sub setConnectTimeValue(ByVal Time As String)

        Dim rkey As String = conRegKeyConnect
        Try
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeyMaster.SetValue("Time", Time)
            rkeyMaster.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
    End Sub
    ''' <summary>
    ''' wType picks the slot: 1 writes Key1 to Key3 and 3 writes Key4 to Key6 in the same Master
    ''' key; any other value opens the key and writes nothing.
    ''' </summary>
    Public Sub setSerialValue(ByRef SerialKey1 As String, _
                              ByRef SerialKey2 As String, _
                              ByRef SerialKey3 As String, ByVal wType As Short)

        Dim rkey As String = conRegKeyMaster
        Try
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            If wType = 1 Then   'BMPS6T
                rkeyMaster.SetValue("Key1", SerialKey1)
                rkeyMaster.SetValue("Key2", SerialKey2)
                rkeyMaster.SetValue("Key3", SerialKey3)
            ElseIf wType = 3 Then 'BMPPRO7
                rkeyMaster.SetValue("Key4", SerialKey1)
                rkeyMaster.SetValue("Key5", SerialKey2)
                rkeyMaster.SetValue("Key6", SerialKey3)
            End If
            rkeyMaster.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
    End Sub
    ''' <summary>
    ''' Joins the three parts with no separator into one value named bmp7 under the Serial key, the
    ''' value name getRemoteRegistryValue reads; for example "AB", "CD" and "EF" are stored as
    ''' "ABCDEF".
    ''' </summary>
    Public Sub setSerialValueLM(ByRef SerialKey1 As String, _
                              ByRef SerialKey2 As String, _
                              ByRef SerialKey3 As String)

        Dim rkey As String = conRegKeySerial
        Try
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            Dim sBmpsKey As String
            sBmpsKey = SerialKey1 & SerialKey2 & SerialKey3
            rkeyMaster.SetValue("bmp7", sBmpsKey)
            rkeyMaster.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors setSerialValue: wType 1 fills RegSerialKey1 to RegSerialKey3 from Key1 to Key3,
    ''' wType 3 fills RegSerialKey4 to RegSerialKey6 from Key4 to Key6, and other values leave all
    ''' six unchanged.
    ''' </summary>
    Public Sub getSerialValue(ByVal wType As Short)

        Dim rkey As String = conRegKeyMaster
        Try
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.OpenSubKey(rkey)
            If wType = 1 Then   'BMPS6T
                RegSerialKey1 = DirectCast(rkeyMaster.GetValue("Key1"), String)
                RegSerialKey2 = DirectCast(rkeyMaster.GetValue("Key2"), String)
                RegSerialKey3 = DirectCast(rkeyMaster.GetValue("Key3"), String)
            ElseIf wType = 3 Then   'BMPPRO7
                RegSerialKey4 = DirectCast(rkeyMaster.GetValue("Key4"), String)
                RegSerialKey5 = DirectCast(rkeyMaster.GetValue("Key5"), String)
                RegSerialKey6 = DirectCast(rkeyMaster.GetValue("Key6"), String)
            End If
            rkeyMaster.Close()
        Catch ex As System.NullReferenceException
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
        End Try
    End Sub

    ''' <summary>
    ''' Writing under LocalMachine needs administrator rights; any failure is reported to the user
    ''' by the warning box below instead of being silently dropped.
    ''' </summary>
    Public Sub setSerialServerValue(ByRef strUser As String, ByRef strGroup As String, ByRef strCode As String, _
                              ByRef SerialKey1 As String, _
                              ByRef SerialKey2 As String, _
                              ByRef SerialKey3 As String)

        Dim rkey As String = conRegKeyMaster
        Try
            ' The same Master path as the per-user methods, but in the machine hive, so a server
            ' licence is shared by every user of the computer.
            Dim rkeyMaster As RegistryKey = Registry.LocalMachine.CreateSubKey(rkey)
            rkeyMaster.SetValue("User", strUser)
            rkeyMaster.SetValue("Group", strGroup)
            CryptFlag = "Code"
            Cryptogram.Encrypt(strCode)
            rkeyMaster.SetValue("Code", CryptCode)
            rkeyMaster.SetValue("Key1", SerialKey1)
            rkeyMaster.SetValue("Key2", SerialKey2)
            rkeyMaster.SetValue("Key3", SerialKey3)
            rkeyMaster.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
            MessageBox.Show("サーバーライセンス登録は、BitMailPROを管理者として実行してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try
    End Sub
    ''' <summary>
    ''' Machine-hive Key1 to Key3 land in RegSerialKey4 to RegSerialKey6, the same globals
    ''' getSerialValue fills for wType 3; when the key is absent the exception is swallowed and
    ''' nothing is created.
    ''' </summary>
    Public Sub getSerialServerValue()
        Dim rkey As String = conRegKeyMaster
        Try
            Dim rkeyMaster As RegistryKey = Registry.LocalMachine.OpenSubKey(rkey)
            RegSerialKey4 = DirectCast(rkeyMaster.GetValue("Key1"), String)
            RegSerialKey5 = DirectCast(rkeyMaster.GetValue("Key2"), String)
            RegSerialKey6 = DirectCast(rkeyMaster.GetValue("Key3"), String)
            rkeyMaster.Close()
        Catch ex As System.NullReferenceException
        End Try
    End Sub
    ''' <summary>
    ''' Machine-hive counterpart of getMasterValue, filling the same user, group and code globals.
    ''' </summary>
    Public Sub getSerialServerValue2()
        Dim rkey As String = conRegKeyMaster
        Try
            Dim rkeyMaster As RegistryKey = Registry.LocalMachine.OpenSubKey(rkey)
            RegUserName = DirectCast(rkeyMaster.GetValue("User"), String)
            RegGroupName = DirectCast(rkeyMaster.GetValue("Group"), String)
            ' No DirectCast here; with Option Strict Off the Object result is converted to String
            ' implicitly.
            CryptCode = rkeyMaster.GetValue("Code")
            rkeyMaster.Close()
        Catch ex As System.NullReferenceException
            ' Attempts to create the missing machine key; without administrator rights this can
            ' throw, and that exception is not caught here.
            Registry.LocalMachine.CreateSubKey(rkey)
        End Try
        CryptFlag = "Code"
        Cryptogram.Decrypt(CryptCode)
        RegCodeNumber = OrgCode

    End Sub
    ''' <summary>
    ''' DeleteValue throws when a value is absent, so deletion stops at the first missing name and
    ''' the remaining values stay; the exception is swallowed.
    ''' </summary>
    Public Sub delMasterValue()
        Try
            Dim rkeyMaster As RegistryKey = Registry.CurrentUser.OpenSubKey(conRegKeyMaster, True)
            rkeyMaster.DeleteValue("User")
            rkeyMaster.DeleteValue("Group")
            rkeyMaster.DeleteValue("Code")
            rkeyMaster.DeleteValue("Key1")
            rkeyMaster.DeleteValue("Key2")
            rkeyMaster.DeleteValue("Key3")
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
    End Sub
    ''' <summary>
    ''' No Try block, so a missing key or value raises to the caller, and Key4 to Key6 are left in
    ''' place.
    ''' </summary>
    Public Sub delSerialValue()

        Dim rkeyMaster As RegistryKey = Registry.CurrentUser.OpenSubKey(conRegKeyMaster, True)
        rkeyMaster.DeleteValue("Key1")
        rkeyMaster.DeleteValue("Key2")
        rkeyMaster.DeleteValue("Key3")
    End Sub
    ''' <summary>
    ''' Records the full path of the executable in the application's directory so it can be located
    ''' from the registry.
    ''' </summary>
    Public Sub setFilePathValue()
        Dim rkey As String = conRegKeyFilePath
        Try
            Dim rkeyFilePath As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            Dim filename As String = My.Application.Info.DirectoryPath & "\CallaVel.exe"
            rkeyFilePath.SetValue("Program", filename)
            rkeyFilePath.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try

    End Sub

    Public Sub setVersionValue()

        Dim rkey As String = conRegKeySetting
        RegVersion = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
        Try
            Dim rkeySetting1 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeySetting1.SetValue("Version", RegVersion)
            rkeySetting1.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try

    End Sub
    ''' <summary>
    ''' The value is written as an integer; getStateValue and chkStateValue read it back through
    ''' CStr and Short.Parse.
    ''' </summary>
    Public Sub setStateValue(ByVal val As Short)
        Dim rkey As String = conRegKeySetting
        Try
            Dim rkeySetting1 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeySetting1.SetValue("State", val)
            rkeySetting1.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
    End Sub

    Public Sub setPrimaryStateValue()

        Dim rkey As String = conRegKeySetting
        Try
            Dim rkeySetting1 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeySetting1.SetValue("State", 0)
            rkeySetting1.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 after storing an expiry 30 days from now, or -1 if a limit is already stored or
    ''' any step fails.
    ''' </summary>
    Public Function setTrialLimitValue() As Short
        Dim rkey As String = conRegKey
        Dim rkeyCommon As String = conRegKeyCommon
        Try
            Dim dt As Date
            Dim dtn As Date = Date.Now
            dt = dtn.AddDays(30)
            Dim regCommonKey As RegistryKey = Registry.CurrentUser.CreateSubKey(rkeyCommon)
            ' A positive stored value means a limit was already set, so this exits before writing;
            ' the first expiry is therefore never pushed forward.
            If Convert.ToInt32(CStr(regCommonKey.GetValue("342A")), 16) > 0 Then
                setTrialLimitValue = -1
                Exit Function
            End If
            ' The date as a yyyyMMdd integer, written in hexadecimal text.
            Dim strTL As String = Convert.ToString(Integer.Parse(dt.ToString("yyyyMMdd")), 16)
            regCommonKey.SetValue("342A", strTL)
            regCommonKey.Close()
            Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            ' The second copy stores year, month and day as separate binary strings; for example
            ' month 12 becomes "1100" and day 5 becomes "101".
            regKey.SetValue("100", Convert.ToString(Integer.Parse(dt.ToString("yyyy")), 2))
            regKey.SetValue("010", Convert.ToString(Integer.Parse(dt.ToString("MM")), 2))
            regKey.SetValue("001", Convert.ToString(Integer.Parse(dt.ToString("dd")), 2))
            regKey.Close()
            setTrialLimitValue = 0
        Catch ex As Exception
            setTrialLimitValue = -1
        End Try

    End Function
    ''' <summary>
    ''' Writes yesterday's date, in the same two encodings, where getTrialLimitValue reads it (342A
    ''' and the program key) and again under BPP8. Each one is in its own Try, so a failure on the
    ''' first does not skip the second.
    ''' </summary>
    Public Sub setTrialLimitYesterday()
        Dim rkeyCommon As String = conRegKeyCommon
        Dim dt As Date
        Dim dtn As Date = Date.Now
        dt = dtn.AddDays(-1)
        Try
            Dim rkey As String = conRegKey
            Dim regCommonKey As RegistryKey = Registry.CurrentUser.CreateSubKey(rkeyCommon)
            Dim strTL As String = Convert.ToString(Integer.Parse(dt.ToString("yyyyMMdd")), 16)
            regCommonKey.SetValue("342A", strTL)
            regCommonKey.Close()
            Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            regKey.SetValue("100", Convert.ToString(Integer.Parse(dt.ToString("yyyy")), 2))
            regKey.SetValue("010", Convert.ToString(Integer.Parse(dt.ToString("MM")), 2))
            regKey.SetValue("001", Convert.ToString(Integer.Parse(dt.ToString("dd")), 2))
            regKey.Close()
        Catch ex As Exception

        End Try
        Try
            Dim rkey As String = "SOFTWARE\Pelvolor\BPP8"
            Dim regCommonKey As RegistryKey = Registry.CurrentUser.CreateSubKey(rkeyCommon)
            Dim strTL As String = Convert.ToString(Integer.Parse(dt.ToString("yyyyMMdd")), 16)
            regCommonKey.SetValue("3376", strTL)
            regCommonKey.Close()
            Dim regKey As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            regKey.SetValue("100", Convert.ToString(Integer.Parse(dt.ToString("yyyy")), 2))
            regKey.SetValue("010", Convert.ToString(Integer.Parse(dt.ToString("MM")), 2))
            regKey.SetValue("001", Convert.ToString(Integer.Parse(dt.ToString("dd")), 2))
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Three handles to the same Setting key are opened, one per value; all three are closed only
    ''' when every write succeeds.
    ''' </summary>
    Public Sub setLogSave(ByVal d1 As String, ByVal d2 As String, ByVal d3 As String)

        Dim rkey As String = conRegKeySetting

        Try

            Dim rkeySetting1 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            Dim rkeySetting2 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            Dim rkeySetting3 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeySetting1.SetValue("LogSave1", d1)
            rkeySetting2.SetValue("LogSave2", d2)
            rkeySetting3.SetValue("LogSave3", d3)
            rkeySetting1.Close()
            rkeySetting2.Close()
            rkeySetting3.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
    End Sub
    ''' <summary>
    ''' Returns the stored version text, or "" when the key is missing; a missing value with the key
    ''' present also raises NullReferenceException through ToString and gives "".
    ''' </summary>
    Public Function getVersionValue() As String

        Dim rkey As String = conRegKeySetting

        Try
            Dim rkeySetting2 As RegistryKey = Registry.CurrentUser.OpenSubKey(rkey)
            getVersionValue = rkeySetting2.GetValue("Version").ToString
            rkeySetting2.Close()
        Catch ex As System.NullReferenceException
            Dim rkeySetting2 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            getVersionValue = ""
        End Try


    End Function


    ''' <summary>
    ''' CreateSubKey makes the key if needed; a missing State value makes Short.Parse fail and the
    ''' method return -1. On success the result is also left in the StateValue global.
    ''' </summary>
    Public Function getStateValue() As Short

        Dim rkey As String = conRegKeySetting
        Try

            Dim rkeySetting2 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            StateValue = Short.Parse(CStr(rkeySetting2.GetValue("State")))
            rkeySetting2.Close()
            Return StateValue
        Catch ex As Exception
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Same read as getStateValue, but the return happens after the Try block; both give -1 on any
    ''' failure.
    ''' </summary>
    Public Function chkStateValue() As Short

        Dim rkey As String = conRegKeySetting

        Try
            Dim rkeySetting2 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            StateValue = Short.Parse(CStr(rkeySetting2.GetValue("State")))
            rkeySetting2.Close()
        Catch ex As Exception
            Return -1
        End Try

        Return StateValue

    End Function
    ''' <summary>
    ''' Returns 1 when the stored hexadecimal limit is positive, 0 when it is zero or less, and -1
    ''' on any exception, such as a missing key or non-hexadecimal text.
    ''' </summary>
    Public Function get342AValue() As Short
        Dim rkeyCommon As String = conRegKeyCommon
        Try
            Dim regCommonKey As RegistryKey = Registry.CurrentUser.OpenSubKey(rkeyCommon)
            If CStr(System.Convert.ToInt32(CStr(regCommonKey.GetValue("342A")), 16)) > 0 Then
                get342AValue = 1
                Exit Function
            End If
            regCommonKey.Close()
            Return 0
        Catch ex As Exception
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Returns the trial expiry date, or 1900/01/01 whenever it is absent or its two copies
    ''' disagree.
    ''' </summary>
    Public Function getTrialLimitValue() As Date
        Dim rkey As String = conRegKey
        Dim rkeyCommon As String = conRegKeyCommon
        Dim dt As Date
        Dim dt0, dt1, dt2 As String
        Dim dtn As Date
        Try
            Dim regCommonKey As RegistryKey = Registry.CurrentUser.OpenSubKey(rkeyCommon)
            ' The hexadecimal text is converted back to an integer and held as decimal text, so it
            ' again reads as eight yyyyMMdd digits that the Substring calls split into year, month
            ' and day.
            Dim atL As String = System.Convert.ToInt32(CStr(regCommonKey.GetValue("342A")), 16)
            regCommonKey.Close()

            ' With Option Strict Off this compares numerically, so a stored zero returns the 1900
            ' sentinel before the date is split.
            If CStr(atL) = 0 Then
                Return CDate("1900/01/01")
            End If

            '061215 Change
            dt = New Date(CInt(atL.Substring(0, 4)), CInt(atL.Substring(4, 2)), CInt(atL.Substring(6, 2)))
            Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(rkey)

            ' Each binary string is turned back into a decimal number, so "1100" becomes "12".
            dt0 = System.Convert.ToInt32(CStr(regKey.GetValue("100")), 2).ToString
            dt1 = System.Convert.ToInt32(CStr(regKey.GetValue("010")), 2).ToString
            dt2 = System.Convert.ToInt32(CStr(regKey.GetValue("001")), 2).ToString
            ' If any component is zero, dtn keeps its default value, the comparison below fails
            ' and the sentinel is returned.
            If CStr(dt0) <> 0 And CStr(dt1) <> 0 And CStr(dt2) <> 0 Then
                dtn = New Date(CInt(dt0), CInt(dt1), CInt(dt2))
            End If
            regKey.Close()
            ' Both copies must name the same day; if either is edited on its own, the trial date
            ' is rejected.
            If Date.Compare(dt, dtn) = 0 Then
                Return dt
            End If
            Return CDate("1900/01/01")
        Catch ex As System.NullReferenceException
            Return CDate("1900/01/01")
        End Try

    End Function
    ''' <summary>
    ''' Writes the integer 1; getLicensingValue reads it back.
    ''' </summary>
    Public Sub setLicensingValue()

        Dim rkey As String = conRegKeySetting

        Try
            Dim rkeySetting1 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeySetting1.SetValue("Licensing", 1)
            rkeySetting1.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try

    End Sub

    ''' <summary>
    ''' Shares the StateValue global with getStateValue, so calling it replaces the last State read;
    ''' returns -1 when the value is missing or not numeric.
    ''' </summary>
    Public Function getLicensingValue() As Short

        Dim rkey As String = conRegKeySetting
        Try

            Dim rkeySetting2 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            StateValue = Short.Parse(CStr(rkeySetting2.GetValue("Licensing")))
            rkeySetting2.Close()
            Return StateValue
        Catch ex As Exception

            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Stores the caller's text as is; getWindowPos returns it unchanged.
    ''' </summary>
    Public Sub setWindowPos(ByVal strWinPos As String)

        Dim rkey As String = conRegKeySetting
        Try
            Dim rkeySetting2 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeySetting2.SetValue("WindowPos", strWinPos)
            rkeySetting2.Close()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Falls back to the fixed default "2,-4,-4,1288,778" when either the key or the WindowPos
    ''' value is missing, since both end in NullReferenceException.
    ''' </summary>
    Public Function getWindowPos() As String

        Dim rkey As String = conRegKeySetting

        Try
            Dim rkeySetting2 As RegistryKey = Registry.CurrentUser.OpenSubKey(rkey)
            getWindowPos = rkeySetting2.GetValue("WindowPos").ToString
            rkeySetting2.Close()
        Catch ex As System.NullReferenceException
            Dim rkeySetting2 As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            getWindowPos = "2,-4,-4,1288,778"
        End Try


    End Function
    ''' <summary>
    ''' Copies the RegSerialKey1 to RegSerialKey3 globals into the Serial key, so they must be
    ''' filled before this is called.
    ''' </summary>
    Public Sub setSerialCode()

        Dim rkey As String = conRegKeySerial

        Try
            Dim rkeySerial As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeySerial.SetValue("Key1", RegSerialKey1)
            rkeySerial.SetValue("Key2", RegSerialKey2)
            rkeySerial.SetValue("Key3", RegSerialKey3)
            rkeySerial.Close()
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try

    End Sub
    ''' <summary>
    ''' Reads bmp7 from the Serial key in another computer's LocalMachine hive; returns "" when the
    ''' machine cannot be reached, the key or value is missing, or access is denied.
    ''' </summary>
    Public Function getRemoteRegistryValue(ByVal remoteComputerName As String) As String

        Dim regB As String = ""

        Try
            Dim rrkeySerial As RegistryKey
            rrkeySerial = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, remoteComputerName).OpenSubKey(conRegKeySerial)
            regB = rrkeySerial.GetValue("bmp7").ToString
            rrkeySerial.Close()
            Return regB
        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try
        Return regB

    End Function

    ''' <summary>
    ''' Returns LogSave1 as a Short, or -1 when it is missing or not numeric; the text written by
    ''' setLogSave must therefore be a whole number in Short range.
    ''' </summary>
    Public Function getLogSave1() As Short
        Dim rkey As String = conRegKeySetting

        Try

            Dim rkeySetting As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            Dim itemp As Short = Short.Parse(rkeySetting.GetValue("LogSave1"))
            rkeySetting.Close()
            Return itemp

        Catch ex As Exception
            Return -1
        End Try


    End Function
    ''' <summary>
    ''' Same as getLogSave1 for the LogSave2 value.
    ''' </summary>
    Public Function getLogSave2() As Short
        Dim rkey As String = conRegKeySetting
        Try

            Dim rkeySetting As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            Dim itemp As Short = Short.Parse(rkeySetting.GetValue("LogSave2"))
            rkeySetting.Close()
            Return itemp

        Catch ex As Exception
            Return -1
        End Try


    End Function
    ''' <summary>
    ''' Same as getLogSave1 for the LogSave3 value.
    ''' </summary>
    Public Function getLogSave3() As Short
        Dim rkey As String = conRegKeySetting
        Try

            Dim rkeySetting As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            Dim itemp As Short = Short.Parse(rkeySetting.GetValue("LogSave3"))
            rkeySetting.Close()
            Return itemp

        Catch ex As Exception
            Return -1
        End Try


    End Function

    ''' <summary>
    ''' Writes the SysFileType global, which must be set before this is called.
    ''' </summary>
    Public Sub setSysFileType()
        Dim rkey As String = conRegKeySetting

        Try

            Dim rkeySetting As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            rkeySetting.SetValue("SystemFile", SysFileType)
            rkeySetting.Close()

        Catch ex As Exception
            '上記の処理で例外が発生した時に実行する
        End Try

    End Sub

    ''' <summary>
    ''' CType of a missing value gives 0, and a missing key also yields 0, so 0 is returned whenever
    ''' nothing has been stored.
    ''' </summary>
    Public Function getSysFileType() As Short
        Dim rkey As String = conRegKeySetting

        Try
            Dim rkeySetting As RegistryKey = Registry.CurrentUser.OpenSubKey(rkey)
            getSysFileType = CType(rkeySetting.GetValue("SystemFile"), Short)
            rkeySetting.Close()
        Catch ex As System.NullReferenceException
            Dim rkeySetting As RegistryKey = Registry.CurrentUser.CreateSubKey(rkey)
            getSysFileType = 0
        End Try

    End Function

End Module
