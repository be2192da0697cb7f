Imports System.IO
Imports Microsoft.Win32

' Starts the program's main form as My.Application does, for a user whose registry and folders the
' test prepares.
Friend Module App
    Public ReadOnly UserData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Pelvolor", "CallaVel")
    Public ReadOnly SharedData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvolor", "CallaVel")

    ''' <summary>Closes the main form and forgets the user: no registry values, no files in the user's folders.</summary>
    Public Sub NewUser()
        Close()
        For Each hive In {Registry.CurrentUser, Registry.LocalMachine}
            Try
                hive.DeleteSubKeyTree("Software\Pelvolor")
            Catch ex As ArgumentException
            End Try
        Next
        For Each folder In {UserData, SharedData}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Next
    End Sub

    ''' <summary>Closes the main form, if one is open, as the user closes it.</summary>
    Public Sub Close()
        Ui.Run(Sub()
                   For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Name <> "").ToList()
                       f.Close()
                   Next
                   CallaVel.My.MyProject.Forms.F_Calvibex = Nothing
               End Sub)
    End Sub

    ''' <summary>
    ''' Starts the main form; the licence agreement, when it shows, is agreed to, and the modal boxes
    ''' queued before are answered in order.
    ''' </summary>
    Public Function Start() As CallaVel.F_Calvibex
        If ClassRegistry.getLicensingValue() <> 1 Then
            Ui.OnModalFirst(Sub(f) Ui.Click(f, "Agree_Button"))
        End If
        Dim main As CallaVel.F_Calvibex = Nothing
        Ui.Run(Sub()
                   main = CallaVel.My.MyProject.Forms.F_Calvibex
                   main.Show()
               End Sub)
        Return main
    End Function
End Module
