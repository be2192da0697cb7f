''' <summary>
''' String helpers. FinedString scans string1 from startPos and returns the first 1-based position
''' where the trimmed slice matches trimmed string2, or string1's length if there is none.
''' StripTerminator removes every Chr(0).
''' </summary>
Module pelvera
	Function FinedString(ByRef startPos As Integer, ByRef string1 As String, ByRef string2 As String) As Integer
		Dim work1 As String
		Dim len1, j, len2 As Integer
		FinedString = string1.Length
		len1 = string1.Length
		len2 = string2.Length
		For j = startPos To len1 - 1
			work1 = Mid(string1, j, len2)
			If Trim(string2) = Trim(work1) Then
				FinedString = j
				Exit For
			End If
		Next
	End Function


    Function StripTerminator(ByVal strString As String) As String
        If InStr(strString, Chr(0)) > 0 Then
            StripTerminator = Replace(strString, Chr(0), "")
        Else
            StripTerminator = strString
        End If
    End Function
End Module
