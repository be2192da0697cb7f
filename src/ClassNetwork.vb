Option Strict Off
Option Explicit On

''' <summary>
''' The names of the signed-in user and of this computer, as the licence note records them.
''' </summary>
Public Class ClassNetwork

    Public Shared Function getUserName() As String
        Return Environment.UserName
    End Function

    Public Shared Function getComputerName() As String
        Return Environment.MachineName
    End Function

End Class
