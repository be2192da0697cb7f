Partial Friend Class FRegist
    Private Sub InitializeComponent()
    End Sub
End Class
