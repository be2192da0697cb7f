Option Strict Off
Option Explicit On

Imports System.Text

''' <summary>
''' Keeps passwords and the customer code unreadable in the rule file and the registry. The caller
''' sets CryptFlag ("Pass" or "Code") first; Encrypt leaves its result in CryptPasswd or CryptCode,
''' Decrypt in OrgPasswd or OrgCode.
''' </summary>
Module Cryptogram

    Private ReadOnly CryptKey As Byte() = Encoding.ASCII.GetBytes("Pelvolor")

    Public Sub Encrypt(ByRef strText As String)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(If(strText, ""))
        Dim sb As New StringBuilder
        For i As Integer = 0 To bytes.Length - 1
            sb.Append((bytes(i) Xor CryptKey(i Mod CryptKey.Length) Xor CByte(i And &HFF)).ToString("X2"))
        Next
        If CryptFlag = "Code" Then
            CryptCode = sb.ToString
        Else
            CryptPasswd = sb.ToString
        End If
    End Sub

    Public Sub Decrypt(ByRef strText As String)
        Dim hex As String = If(strText, "")
        Dim bytes(hex.Length \ 2 - 1) As Byte
        Dim result As String
        Try
            For i As Integer = 0 To bytes.Length - 1
                bytes(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16) Xor CryptKey(i Mod CryptKey.Length) Xor CByte(i And &HFF)
            Next
            result = Encoding.UTF8.GetString(bytes)
        Catch ex As FormatException
            result = ""
        End Try
        If CryptFlag = "Code" Then
            OrgCode = result
        Else
            OrgPasswd = result
        End If
    End Sub

End Module
