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
End Class
