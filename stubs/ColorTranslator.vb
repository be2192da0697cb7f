' Stands in for System.Drawing.ColorTranslator.FromOle: Mono's copy ignores the OLE system-colour flag
' (&H80000000), so &H80000005 (window) and &H8000000F (button face) come out almost black. The code
' uses these two for every enabled and disabled input box.
Namespace Global.System.Drawing
    Friend NotInheritable Class ColorTranslator
        Public Shared Function FromOle(ByVal oleColor As Integer) As Color
            If oleColor = &H80000005 Then Return SystemColors.Window
            If oleColor = &H8000000F Then Return SystemColors.Control
            Return Color.FromArgb(oleColor And &HFF, (oleColor >> 8) And &HFF, (oleColor >> 16) And &HFF)
        End Function
    End Class
End Namespace
