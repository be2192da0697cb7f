' Stand-in for ADODB.Stream of the ADODB COM library, which this machine lacks: a buffer of bytes that
' is written and read as binary or as text in a character set, converted with System.Text.Encoding.
Imports System.Text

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
        Private ReadOnly buffer As New IO.MemoryStream
        Public Property Type As StreamTypeEnum = StreamTypeEnum.adTypeText
        Public Property Charset As String = "Unicode"
        ' Called by Flush, so that a CDO body part takes what was written into its content stream.
        Friend Flushed As Action(Of Stream)
        ' Text decoded past a partial ReadText, returned first by the next one, so that a stateful
        ' charset (iso-2022-jp) keeps its shift state.
        Private pending As String = ""

        Public Property Position As Integer
            Get
                Return CInt(buffer.Position)
            End Get
            Set(value As Integer)
                buffer.Position = value
                pending = ""
            End Set
        End Property

        Public Sub Open()
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Flush()
            If Flushed IsNot Nothing Then Flushed(Me)
        End Sub

        Public Sub Write(ByVal Buffer As Byte())
            Me.buffer.Write(Buffer, 0, Buffer.Length)
        End Sub

        Public Sub WriteText(ByVal Data As String, Optional ByVal Options As StreamWriteEnum = StreamWriteEnum.adWriteChar)
            If Options = StreamWriteEnum.adWriteLine Then Data &= vbCrLf
            Write(Encoding.GetEncoding(Charset).GetBytes(Data))
        End Sub

        ' NumChars -1 reads the rest; otherwise at most that many characters, the rest being kept for the next read.
        Public Function ReadText(Optional ByVal NumChars As Integer = -1) As String
            Dim enc As Encoding = Encoding.GetEncoding(Charset)
            Dim rest(CInt(buffer.Length - buffer.Position) - 1) As Byte
            buffer.Read(rest, 0, rest.Length)
            Dim text As String = pending & enc.GetString(rest)
            pending = ""
            If NumChars >= 0 AndAlso NumChars < text.Length Then
                pending = text.Substring(NumChars)
                text = text.Substring(0, NumChars)
            End If
            Return text
        End Function

        Friend Function ToArray() As Byte()
            Return buffer.ToArray()
        End Function
    End Class

End Namespace
