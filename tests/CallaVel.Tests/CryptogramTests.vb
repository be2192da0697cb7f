Imports CallaVel

''' <summary>
''' These helpers pass values through module globals, not return values.
''' </summary>
Public Class CryptogramTests
    <Fact>
    Public Sub CustomerCodeIsStoredUnreadableAndReadBack()
        ClassRegistry.setMasterValue("利用者", "グループ", "C-0042")
        Dim stored = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Pelvolor\CallaVel\Master").GetValue("Code")
        Assert.NotEqual("C-0042", stored)
        ' Cleared so the read-back can only come from the registry.
        RegCodeNumber = ""
        ClassRegistry.getMasterValue()
        Assert.Equal("C-0042", RegCodeNumber)
        Assert.Equal("利用者", RegUserName)
    End Sub

    <Fact>
    Public Sub EmptyPasswordDecryptsToEmpty()
        ' The flag selects the password slot: Encrypt fills CryptPasswd and Decrypt fills
        ' OrgPasswd.
        CryptFlag = "Pass"
        Cryptogram.Encrypt("")
        Cryptogram.Decrypt(CryptPasswd)
        Assert.Equal("", OrgPasswd)
    End Sub
End Class
