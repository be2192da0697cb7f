' Trial-end dialog where OK closes with an OK result, Cancel quits the program, and both order
' controls pass the same order page to Process.Start.
Partial Public Class DialogTrialEnd

    ' OK ボタン
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ' キャンセル ボタン
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        ' The End statement after Close terminates the whole application, so code waiting on this
        ' dialog never resumes after Cancel.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        End
    End Sub

    ' オーダーフォーム
    Private Sub OrderButton_Click(sender As Object, e As EventArgs) Handles OrderButton.Click
        Process.Start("http://www.order-shop.example/software/order.html")
    End Sub

    ' オーダーフォーム
    Private Sub OrderURL_Click(sender As Object, e As EventArgs) Handles OrderURL.Click
        ' Same target as OrderButton; change both together.
        Process.Start("http://www.order-shop.example/software/order.html")
    End Sub

End Class
