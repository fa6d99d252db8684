Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Public Module modSettingEnc

    Public Function EncryptStr(vstrTextToBeEncrypted As String, vstrEncryptionKey As String) As String
        Dim byKey() As Byte
        Dim IV() As Byte = {&H79, &HF1, &HA, &H1, &H84, &H4A, &HB, &H27, &HFF, &H5B, &H2D, &H4E, &HE, _
         &HD3, &H16, &H3E}
        Dim inputByteArray() As Byte
        Dim byEncrypted() As Byte
        Dim intLength As Integer
        Dim intRemaining As Integer
        Dim objMemoryStream As MemoryStream
        Dim objCryptoStream As CryptoStream
        Dim objRijndaelManaged As RijndaelManaged

        ' Convert the input text to an array of bytes
        objMemoryStream = New MemoryStream()
        Try
            vstrTextToBeEncrypted = StripNullCharacters(vstrTextToBeEncrypted)
            inputByteArray = Encoding.ASCII.GetBytes(vstrTextToBeEncrypted.ToCharArray)

            'Make sure the key has a length of exactly 32 characters
            intLength = Len(vstrEncryptionKey)
            If intLength >= 32 Then
                vstrEncryptionKey = Left(vstrEncryptionKey, 32)
            Else
                intLength = Len(vstrEncryptionKey)
                intRemaining = 32 - intLength
                vstrEncryptionKey = vstrEncryptionKey & StrDup(intRemaining, "X")
            End If

            byKey = Encoding.ASCII.GetBytes(vstrEncryptionKey.ToCharArray)

            'Set up a Rijndael Crypto object
            objRijndaelManaged = New RijndaelManaged()

            'Create a crypto stream object which encrypts a stream of bytes
            objCryptoStream = New CryptoStream(objMemoryStream, _
                                objRijndaelManaged.CreateEncryptor(byKey, IV), _
                                CryptoStreamMode.Write)
            objCryptoStream.Write(inputByteArray, 0, inputByteArray.Length)
            objCryptoStream.FlushFinalBlock()
            'Convert the encrypted stream to an array of bytes
            byEncrypted = objMemoryStream.ToArray()
            'Close the streams.
            objMemoryStream.Close()
            objCryptoStream.Close()
            'Return the encrypted stream as a string
            Return Convert.ToBase64String(byEncrypted)

        Catch
            Return ""

        End Try
    End Function

    Public Function DecryptStr(vstrStringToBeDecrypted As String, vstrDecryptionKey As String) As String
        Dim byKey() As Byte
        Dim IV() As Byte = {&H79, &HF1, &HA, &H1, &H84, &H4A, &HB, &H27, &HFF, &H5B, &H2D, &H4E, &HE, _
         &HD3, &H16, &H3E}
        Dim intLength As Integer
        Dim intRemaining As Integer
        Dim inputByteArray() As Byte
        Dim byDecrypted() As Byte
        Dim objMemoryStream As MemoryStream
        Dim objCryptoStream As CryptoStream
        Dim objRijndaelManaged As RijndaelManaged
        Dim vstrResult As String = String.Empty
        'Convert the encrypted text string to a byte array
        objRijndaelManaged = New RijndaelManaged()

        Try
            inputByteArray = Convert.FromBase64String(vstrStringToBeDecrypted)

            'Make sure the key has a length of exactly 32 characters
            intLength = Len(vstrDecryptionKey)
            If intLength >= 32 Then
                vstrDecryptionKey = Left(vstrDecryptionKey, 32)
            Else
                intLength = Len(vstrDecryptionKey)
                intRemaining = 32 - intLength
                vstrDecryptionKey = vstrDecryptionKey & StrDup(intRemaining, "X")
            End If
            byKey = Encoding.ASCII.GetBytes(vstrDecryptionKey.ToCharArray)

            ReDim byDecrypted(inputByteArray.Length)
            objMemoryStream = New MemoryStream(inputByteArray)
            'Create a crypto stream object which decrypts a stream of bytes
            objCryptoStream = New CryptoStream(objMemoryStream, _
                                objRijndaelManaged.CreateDecryptor(byKey, IV), _
                                CryptoStreamMode.Read)
            objCryptoStream.Read(byDecrypted, 0, byDecrypted.Length)
            'Close the streams.
            objMemoryStream.Close()
            objCryptoStream.Close()
            vstrResult = Encoding.ASCII.GetString(byDecrypted)
            'Remove any Null characters that may have found their way into
            'the encrypted string as padding. This is often the case if the
            'length of the encrypted string does not fall on a 16 byte boundary.
            vstrResult = StripNullCharacters(vstrResult)

            Return vstrResult

        Catch
            Return ""

        End Try
    End Function

    Public Function StripNullCharacters(vstrStringWithNulls As String) As String
        Dim intPos As Integer
        Dim vstrStringWithoutNulls As String
        intPos = 1
        vstrStringWithoutNulls = vstrStringWithNulls
        Do While intPos > 0
            intPos = InStr(intPos, vstrStringWithNulls, vbNullChar)
            If intPos > 0 Then
                vstrStringWithoutNulls = Left(vstrStringWithoutNulls, _
                                        intPos - 1) & _
                                        Right(vstrStringWithoutNulls, _
                                        Len(vstrStringWithoutNulls) - intPos)
            End If
            If intPos > vstrStringWithoutNulls.Length Then
                Exit Do
            End If
        Loop
        Return vstrStringWithoutNulls
    End Function
End Module
