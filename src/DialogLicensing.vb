''' <summary>
''' The licence agreement, shown at start while the registry value Licensing is not 1. It opens
''' before the paths, the registry state and the system files are set up, so it touches nothing
''' but the Licensing value.
''' </summary>
Partial Public Class DialogLicensing

    ' 同意する
    Private Sub Agree_Button_Click(sender As Object, e As EventArgs) Handles Agree_Button.Click
        ClassRegistry.setLicensingValue()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ' 同意しない (or the window closed): the program ends, as DialogTrialEnd's キャンセル does.
    Private Sub DialogLicensing_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Me.DialogResult <> DialogResult.OK Then
            End
        End If
    End Sub

End Class
