' Stand-in for the RandomKeyGenerator class (random password generator) that frmUserImportExport uses.
Namespace Global
    Public Class RandomKeyGenerator
        Private Shared ReadOnly Rnd As New Random()
        Public Property KeyLetters As String = ""
        Public Property KeyNumbers As String = ""
        Public Property KeyChars As Integer

        Public Function Generate() As String
            Dim pool As String = KeyLetters & KeyNumbers
            Dim sb As New System.Text.StringBuilder()
            SyncLock Rnd
                For i As Integer = 1 To KeyChars
                    sb.Append(pool(Rnd.Next(pool.Length)))
                Next
            End SyncLock
            Return sb.ToString()
        End Function
    End Class
End Namespace
