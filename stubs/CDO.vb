' Stand-in for the CDO.Message COM class (Collaboration Data Objects), which this machine lacks: its
' BodyPart encodes and decodes quoted-printable content through ADODB.Stream. CreateObject("CDO.Message")
' finds it by its ProgId.
Imports System.Text

Namespace Global.CDO

    <System.Runtime.InteropServices.ProgId("CDO.Message")>
    Public Class Message
        Public ReadOnly Property BodyPart As New BodyPart
    End Class

    Public Class BodyPart
        Public Property Charset As String = "us-ascii"
        Public Property ContentTransferEncoding As String = "7bit"
        ' The decoded bytes of the part; the encoded form is made from them on demand.
        Private content As Byte() = {}

        Public Function GetDecodedContentStream() As ADODB.Stream
            Dim strm As New ADODB.Stream With {.Charset = Charset}
            strm.Write(content)
            strm.Position = 0
            strm.Flushed = Sub(s) content = s.ToArray()
            Return strm
        End Function

        Public Function GetEncodedContentStream() As ADODB.Stream
            Dim strm As New ADODB.Stream With {.Charset = "us-ascii"}
            ' Only quoted-printable is encoded in this stub; any other ContentTransferEncoding,
            ' base64 included, passes the bytes through as ASCII text, unlike CDO, which also
            ' encodes and decodes base64.
            strm.WriteText(If(IsQP(), EncodeQP(content), Encoding.ASCII.GetString(content)))
            strm.Position = 0
            strm.Flushed = Sub(s) content = If(IsQP(), DecodeQP(Encoding.ASCII.GetString(s.ToArray())), s.ToArray())
            Return strm
        End Function

        Private Function IsQP() As Boolean
            Return String.Equals(ContentTransferEncoding, "quoted-printable", StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function DecodeQP(ByVal text As String) As Byte()
            Dim bytes As New IO.MemoryStream
            Dim i As Integer = 0
            Do While i < text.Length
                Dim c As Char = text(i)
                If c = "="c AndAlso i + 2 < text.Length AndAlso Uri.IsHexDigit(text(i + 1)) AndAlso Uri.IsHexDigit(text(i + 2)) Then
                    bytes.WriteByte(Convert.ToByte(text.Substring(i + 1, 2), 16))
                    i += 3
                ElseIf c = "="c AndAlso (text.Substring(i + 1).StartsWith(vbCrLf) OrElse text.Substring(i + 1).StartsWith(vbLf)) Then
                    i += If(text(i + 1) = vbCr, 3, 2)
                Else
                    bytes.WriteByte(CByte(AscW(c) And &HFF))
                    i += 1
                End If
            Loop
            Return bytes.ToArray()
        End Function

        Private Shared Function EncodeQP(ByVal bytes As Byte()) As String
            Dim sb As New StringBuilder
            Dim lineLength As Integer = 0
            For i As Integer = 0 To bytes.Length - 1
                Dim b As Byte = bytes(i)
                Dim piece As String
                If b = 13 AndAlso i + 1 < bytes.Length AndAlso bytes(i + 1) = 10 Then
                    sb.Append(vbCrLf)
                    lineLength = 0
                    i += 1
                    Continue For
                ElseIf (b >= 33 AndAlso b <= 126 AndAlso b <> 61) OrElse (b = 32 AndAlso i + 1 < bytes.Length AndAlso bytes(i + 1) <> 13) Then
                    piece = ChrW(b)
                Else
                    piece = "=" & b.ToString("X2")
                End If
                If lineLength + piece.Length > 75 Then
                    sb.Append("=" & vbCrLf)
                    lineLength = 0
                End If
                sb.Append(piece)
                lineLength += piece.Length
            Next
            Return sb.ToString()
        End Function
    End Class

End Namespace
