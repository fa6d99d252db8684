Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Rijndael in CBC mode with PKCS7 padding, with the key derived once in the constructor and reused
''' by every Pack and UnPack call.
''' </summary>
Public Class Packet
    Private _encryptor As ICryptoTransform
    Private _decryptor As ICryptoTransform
    Private _len As Short
    Private _pi As Short
    ''' <summary>
    ''' Shared by all instances, so Pack and UnPack calls on every Packet run one at a time.
    ''' Pack(String) takes the lock again inside Pack(Byte()), which SyncLock allows on the same
    ''' thread.
    ''' </summary>
    Private Shared ReadOnly _lock As New Object

    Public Sub New(ByVal password As String, ByVal vector As String)
        _len = 16
        _pi = 3
        Try
            Dim ivBytes(_len - 1) As Byte
            ' The vector must encode to exactly 16 ASCII bytes to match Rijndael's default 128-bit
            ' block; any other length makes CreateEncryptor throw, which surfaces as Unable to
            ' create Packet.
            ivBytes = Encoding.ASCII.GetBytes(vector)
            Dim keyBytes As Byte()
            Dim deriveBytes As Rfc2898DeriveBytes
            Dim passwordBytes As Byte()
            Dim salt(_len - 1) As Byte
            passwordBytes = Encoding.GetEncoding("ISO-8859-1").GetBytes(password)
            ' The salt and iteration count are fixed, so the same password and vector always give
            ' the same key and IV, and data packed by one instance unpacks in another built from
            ' the same inputs.
            deriveBytes = New Rfc2898DeriveBytes(password, salt, _pi)
            keyBytes = deriveBytes.GetBytes(_len)
            Dim rijndael As New RijndaelManaged()
            rijndael.Padding = PaddingMode.PKCS7
            rijndael.Mode = CipherMode.CBC
            _encryptor = rijndael.CreateEncryptor(keyBytes, ivBytes)
            _decryptor = rijndael.CreateDecryptor(keyBytes, ivBytes)
        Catch ex As Exception
            Throw New Exception("Unable to create Packet")
        End Try
    End Sub

    Public Function Pack(ByVal text As String) As Byte()
        SyncLock _lock
            Try
                Return Pack(Func.StringToBytes(text))
            Catch ex As Exception
                ' On failure this returns a one-element array, because New Byte(0) has length 1,
                ' not an empty array.
                Return New Byte(0) {}
            End Try
        End SyncLock
    End Function

    Public Function Pack(ByVal data As Byte()) As Byte()
        SyncLock _lock
            Try
                Return _encryptor.TransformFinalBlock(data, 0, data.Length)
            Catch ex As Exception
                Return New Byte(0) {}
            End Try
        End SyncLock
    End Function

    Public Function UnPack(ByVal data As Byte()) As Byte()
        SyncLock _lock
            Try
                Return _decryptor.TransformFinalBlock(data, 0, data.Length)
            Catch ex As Exception
                ' Returns Nothing on failure, such as a wrong key or corrupt padding, unlike Pack,
                ' so callers must check the result before using it.
                Return Nothing
            End Try
        End SyncLock
    End Function
End Class
