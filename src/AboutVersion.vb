''' <summary>
''' バージョン情報: the product, its version and the registration held in the globals RegUserName,
''' RegGroupName and RegSerialKey1-3. OK closes it.
''' </summary>
Partial Public Class AboutVersion

    Private Sub AboutVersion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LabelProductName.Text = _AssemblyName
        LabelVersion.Text = "バージョン " & My.Application.Info.Version.ToString
        LabelUser.Text = "ユーザー名 : " & RegUserName
        LabelGroup.Text = "所属 : " & RegGroupName
        LabelSerial.Text = "シリアルコード : " & RegSerialKey1 & "-" & RegSerialKey2 & "-" & RegSerialKey3
    End Sub

End Class
