Imports System.IO

Public Class StartTests
    <Fact>
    Public Sub NewUserAgreesAndTheMainWindowOpensWithTheSystemFiles()
        App.NewUser()
        Dim main = App.Start()
        Assert.StartsWith("DialogLicensing:", Ui.Boxes(0))
        Assert.Equal(1, ClassRegistry.getLicensingValue())
        Ui.Run(Sub()
                   Assert.True(main.Visible)
                   Assert.True(main.mnuFile.Enabled)
               End Sub)
        For Each name In {"bppRule.nbs", "bpReg.nbs", "bppLog.nbs"}
            Assert.True(File.Exists(Path.Combine(App.UserData, name)), name)
        Next
        ' The start-up purge ran and set the default retention of 30 days.
        Assert.Equal(30, ClassRegistry.getLogSave1())
    End Sub

    ' The first start takes a system file left in the store folder of the program's earlier setup over the program's own.
    <Fact>
    Public Sub TheFirstStartTakesTheRulesOfTheStoreFolder()
        App.NewUser()
        Dim store = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "VisualStore", "Program Files", "CallaVel")
        Directory.CreateDirectory(store)
        Try
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bppRule.nbs"), Path.Combine(store, "bppRule.nbs"), True)
            Receive.Rx.Rows(Path.Combine(store, "bppRule.nbs"), "INSERT INTO ConnectRule (SettingName) VALUES ('旧')")
            App.Start()
            Assert.Equal("旧", Receive.Rx.Rows(Path.Combine(App.UserData, "bppRule.nbs"), "SELECT SettingName FROM ConnectRule"))
        Finally
            Directory.Delete(store, True)
        End Try
    End Sub
End Class
