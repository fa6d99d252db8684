Imports System.Security.Cryptography
Imports System.Text

Friend Class CryptoService

    ''' <summary>
    ''' Hashes the password's bytes, read in the machine's default code page, with MD5; nothing
    ''' beyond the password goes into the hash, so equal inputs give equal results.
    ''' </summary>
    Public Shared Function Md5AddSecret(ByVal originalPassword As String) As String

        Dim original As Byte()

        Dim md5 As MD5 = New MD5CryptoServiceProvider()

        '''Encode password
        Dim originalBytes As Byte() = Encoding.Default.GetBytes(originalPassword)

        ' The 16-byte digest is returned as uppercase hex pairs joined by hyphens, 47 characters
        ' in all.
        original = md5.ComputeHash(originalBytes)

        'Return the hashed passwd.
        Return BitConverter.ToString(original)

    End Function

End Class
