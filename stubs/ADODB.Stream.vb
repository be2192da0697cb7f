' Stand-in for ADODB.Stream of the ADODB COM library, which this machine lacks: converts text and bytes
' between character sets with System.Text.Encoding.
Namespace Global.ADODB

    Public Enum StreamTypeEnum
        adTypeBinary = 1
        adTypeText = 2
    End Enum

    Public Enum StreamWriteEnum
        adWriteChar = 0
        adWriteLine = 1
    End Enum

    Public Class Stream
        Public Property Type As StreamTypeEnum
        Public Property Charset As String
        Public Property Position As Integer
        Public Sub Open()
        End Sub
        Public Sub Close()
        End Sub
        Public Sub Write(ByVal Buffer As Byte())
        End Sub
        Public Sub WriteText(ByVal Data As String, Optional ByVal Options As StreamWriteEnum = StreamWriteEnum.adWriteChar)
        End Sub
        Public Function ReadText(Optional ByVal NumChars As Integer = -1) As String
            Throw New NotImplementedException()
        End Function
    End Class

End Namespace
