' Reports whether text, or an object's string form, parses as a Double under current-culture
' rules.
Imports System.Globalization

Public Class ClassValidation
    Public Shared Function IsNumeric(stTarget As String) As Boolean
        ' Any style admits currency symbols, separators and exponents; the parsed number is
        ' discarded.
        Return Double.TryParse(stTarget, NumberStyles.Any, Nothing, 0)
    End Function

    Public Shared Function IsNumeric(oTarget As Object) As Boolean
        Return IsNumeric(oTarget.ToString)
    End Function

End Class
