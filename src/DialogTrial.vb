' Shows how many whole days remain before the trial limit held by ClassRegistry, and opens the
' order page in the default browser from either the button or the link.
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Security.Cryptography

Public Class DialogTrial
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub DialogTrial_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim limit As DateTime = ClassRegistry.getTrialLimitValue()
        ' Days truncates toward zero, so 2 days 23 hours shows 2, and a limit already passed gives
        ' 0 or a negative count.
        Dim dif As TimeSpan = limit.Subtract(Now())
        Dim strlimit As String = CStr(dif.Days)
        Label1.Text = "試用期限は、あと" + strlimit + "日です。"
    End Sub

    Private Sub OrderButton_Click(sender As Object, e As EventArgs) Handles OrderButton.Click
        System.Diagnostics.Process.Start("http://www.vendor.example/software/order.html")
    End Sub

    Private Sub OrderURL_Click(sender As Object, e As EventArgs) Handles OrderURL.Click
        System.Diagnostics.Process.Start("http://www.vendor.example/software/order.html")
    End Sub

End Class
