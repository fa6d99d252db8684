' Tests whether a string contains an email-shaped substring; the pattern is unanchored, so
' surrounding text still matches.
Imports System.Text.RegularExpressions

Friend Class RegularExpressionHelper
    Friend Shared Function IsEmail(ByVal email As String) As Boolean
        Dim Regex As New Regex("\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*", RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace Or RegexOptions.Compiled)

        Return Regex.IsMatch(email)
    End Function
End Class
