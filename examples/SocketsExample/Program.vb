' Relays a small file from a sender to a recipient through a FileRouter on 127.0.0.1 and prints what arrived.
' Peer: a logged-in user, as a caller of the library writes it.
Class Peer
    Inherits User
    Protected Overrides Sub OnReceived(s As OMConnection, b() As Byte)
        RaiseEvent_Received(Me, b)
    End Sub
    Protected Overrides Sub onDisconnected(s As OMConnection, e As EventArgs)
        RaiseEvent_Disconnected(Me, e)
    End Sub
    Public Overrides Sub Send(b() As Byte)
        _userConnection.Send(b)
    End Sub
End Class

Module Program
    Private router As FileRouter, ready As New AutoResetEvent(False), closed As New ManualResetEvent(False)

    ' A client's first bytes name it: "S" the sender, "R" the recipient. Then it is logged in.
    Sub Login(c As OMConnection, b() As Byte)
        Dim p As New Peer With {.Key = Encoding.ASCII.GetString(b)}
        p.setConnection(c) : c.Authenticated = True : AnonymousConnections.Remove(c.AnonymousConnectionId)
        If p.Key = "S" Then
            router = New FileRouter(p, "demo", AddressOf RouterEvent) With {.RecipientCount = 1}
            AddHandler router.Closed, Sub(k) closed.Set()
            router.AddFromUser(p)
        Else
            router.AddToUser(p)
        End If
        ready.Set()
    End Sub

    ' The router asks the host to tell the sender to start, and says when it closed.
    Function RouterEvent(sender As User, from As User, dest As String, key As String, e As FileRouter.Transfer_Event) As Boolean
        Console.WriteLine("router: " & e.ToString)
        If e = FileRouter.Transfer_Event.SEND_START Then sender.Send(Encoding.ASCII.GetBytes("GO"))
        Return True
    End Function

    Function Connect(port As Integer, name As String) As Socket
        Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp) With {.ReceiveTimeout = 5000}
        s.Connect(IPAddress.Loopback, port)
        s.Send(Encoding.ASCII.GetBytes(name))
        ready.WaitOne(5000)
        Return s
    End Function

    Sub Main()
        Dim t As New TcpListener(IPAddress.Loopback, 0)
        t.Start() : Dim port As Integer = CType(t.LocalEndpoint, IPEndPoint).Port : t.Stop()
        Dim l As New WinListener
        l.StartListen(New IPEndPoint(IPAddress.Loopback, port), AddressOf Login)
        Console.WriteLine("listening on 127.0.0.1:" & port)

        Dim file() As Byte = Encoding.ASCII.GetBytes(String.Join(" ", Enumerable.Range(1, 1000)))
        Dim sender As Socket = Connect(port, "S"), recipient As Socket = Connect(port, "R"), b(15) As Byte
        sender.Receive(b) ' "GO"
        ' Packets: 2 bytes (data + ETX) count, 2 bytes sequence, data (1024 bytes at most), ETX.
        For seq As Integer = 1 To (file.Length + 1023) \ 1024
            Dim n As Integer = Math.Min(1024, file.Length - (seq - 1) * 1024)
            Dim p() As Byte = {(n + 1) \ 256, (n + 1) Mod 256, seq \ 256, seq Mod 256}
            sender.Send(p.Concat(file.Skip((seq - 1) * 1024).Take(n)).Concat({Func.ETX}).ToArray)
        Next
        Console.WriteLine("sender: sent {0} bytes", file.Length)

        ' The recipient reads all packets (the router may pass them in any order) and puts each at its sequence's place.
        Dim a(file.Length + 5 * ((file.Length + 1023) \ 1024) - 1) As Byte, got(file.Length - 1) As Byte, r, k, i As Integer
        Do
            k = recipient.Receive(a, r, a.Length - r, SocketFlags.None)
            r += k
        Loop While k > 0 AndAlso r < a.Length
        Do While i < r
            Dim n As Integer = a(i) * 256 + a(i + 1) - 1
            Buffer.BlockCopy(a, i + 4, got, (a(i + 2) * 256 + a(i + 3) - 1) * 1024, n)
            i += n + 5
        Loop
        Console.WriteLine("recipient: got {0} bytes in packets, file same as sent: {1}, ending ""{2}""", r, got.SequenceEqual(file), Encoding.ASCII.GetString(got, got.Length - 14, 14))
        recipient.Close() ' the router then closes the sender too
        Console.WriteLine("router closed: {0}, sender closed: {1}", closed.WaitOne(5000), sender.Receive(b) = 0)
        l.EndListen()
    End Sub
End Module
