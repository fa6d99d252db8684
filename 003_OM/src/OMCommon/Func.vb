Namespace OMCommon
''' <summary>
''' The log writer, the packing of replies to clients, and the file-packet framing.
''' A file packet is: two bytes (high, low) counting the bytes after the four-byte head, that is the
''' data and the closing ETX; two bytes (high, low) with the sequence number (1 for the first piece);
''' the data; ETX (3). So a whole packet is packetLength + 5 bytes.
''' </summary>
Public Module Func

    Public Const ETX As Byte = 3

    Private ReadOnly _logLock As New Object

    ''' <summary>Adds a dated line to OM.Sockets.log beside the program.</summary>
    Public Sub AppendFile(s As String)
        Try
            SyncLock _logLock
                IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OM.Sockets.log"), Now.ToString("yyyy-MM-dd HH:mm:ss ") & s & vbNewLine)
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>What a client reads: the flag byte, the text length in two bytes (high, low), the text in UTF-8.</summary>
    Public Function SUPack(flag As Byte, s As String) As Byte()
        Dim t() As Byte = Text.Encoding.UTF8.GetBytes(s)
        Dim b(t.Length + 2) As Byte
        b(0) = flag
        b(1) = t.Length \ &H100
        b(2) = t.Length Mod &H100
        Buffer.BlockCopy(t, 0, b, 3, t.Length)
        Return b
    End Function

    ''' <summary>The data length of the packet that b starts with (0 when b is too short to tell).</summary>
    Public Function packetLength(b As Byte()) As Integer
        If b Is Nothing OrElse b.Length < 2 Then Return 0
        Return b(0) * &H100 + b(1) - 1
    End Function

    ''' <summary>True when b is exactly one whole file packet.</summary>
    Public Function validFilePacket(b As Byte()) As Boolean
        Return b IsNot Nothing AndAlso b.Length >= 5 AndAlso b.Length = packetLength(b) + 5 AndAlso b(b.Length - 1) = ETX
    End Function

End Module
End Namespace
