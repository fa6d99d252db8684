Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' DES helpers in which Encrypt turns text into Base64 ciphertext and Decrypt reverses it, both
''' using one fixed IV and a key cut from the caller's string.
''' </summary>
Class MobiFunc
    ' Shared key used by both VB(encryption) and ASP(decryption)
    ' (must be 8 chars long)
    Private Shared key As Byte() = {}
    ' Initialization Vector
    Private Shared IV As Byte() = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

    ''' <summary>
    ''' Any failure returns String.Empty, such as input that is not Base64, a key string under 8
    ''' characters or bad padding; callers cannot tell that apart from a decrypted empty plaintext.
    ''' </summary>
    Public Shared Function Decrypt(ByVal stringToDecrypt As String, ByVal sEncryptionKey As String) As String

        Dim inputByteArray As Byte() = New Byte(stringToDecrypt.Length) {}

        Try
            ' ISO-8859-1 maps each character to one byte, so a key string of abcdefghij yields the
            ' 8-byte DES key abcdefgh.
            key = System.Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(Left(sEncryptionKey, 8))
            Dim des As New DESCryptoServiceProvider()
            inputByteArray = Convert.FromBase64String(stringToDecrypt)

            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)

            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("ISO-8859-1")
            Return encoding.GetString(ms.ToArray())

        Catch e As Exception
            Return String.Empty

        End Try

    End Function


    Public Shared Function Encrypt(ByVal stringToEncrypt As String, ByVal SEncryptionKey As String) As String
        Try
            key = System.Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(Left(SEncryptionKey, 8))

            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray() As Byte = System.Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(stringToEncrypt)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()

            ' DES pads to 8-byte blocks, so a 5-character input becomes 8 bytes and 12 Base64
            ' characters, and an 8-character input becomes 16 bytes and 24 characters.
            Return Convert.ToBase64String(ms.ToArray())

        Catch e As Exception
            Return String.Empty

        End Try

    End Function
End Class
