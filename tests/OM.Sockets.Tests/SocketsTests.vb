' Each test runs a WinListener on its own 127.0.0.1 port; every wait is bounded (5 s).
Public Class TUser
    Inherits User
    ''' <summary>
    ''' A minimal concrete User: received data and disconnects are raised as its events, and Send
    ''' writes straight to its connection.
    ''' </summary>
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

Public Class SocketsTests
    Implements IDisposable
    ''' <summary>
    ''' Refuse is read by the accept filter for each incoming connection, so setting it before
    ''' connecting makes the listener refuse.
    ''' </summary>
    Private L As New WinListener, Port As Integer, Refuse As Boolean
    ''' <summary>
    ''' Collects each (connection, data) pair the listener hands over for connections no user has
    ''' taken.
    ''' </summary>
    Private Anon As New BlockingCollection(Of Object())
    Private Events As New BlockingCollection(Of FileRouter.Transfer_Event)

    Public Sub New()
        ' Binding to port 0 obtains a free port number, which is then released and given to
        ' WinListener.
        Dim t As New TcpListener(IPAddress.Loopback, 0)
        t.Start() : Port = CType(t.LocalEndpoint, IPEndPoint).Port : t.Stop()
        Listen()
    End Sub
    Private Sub Listen()
        L.StartListen(New IPEndPoint(IPAddress.Loopback, Port), Sub(c, b) Anon.Add({c, b}), Function(ep) Not Refuse)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        L.EndListen()
    End Sub

    Private Function Client() As Socket
        ' The 5 s receive timeout turns a missing reply into a SocketException rather than a hang.
        Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp) With {.ReceiveTimeout = 5000}
        s.Connect(IPAddress.Loopback, Port)
        Return s
    End Function
    ' The next anonymous (connection, data) that the listener handed over.
    Private Function Take() As Object()
        Dim x() As Object = Nothing
        Assert.True(Anon.TryTake(x, 5000))
        Return x
    End Function
    ' Connects c, and returns the server side as a logged-in user.
    Private Function Login(key As String, ByRef c As Socket) As TUser
        c = Client()
        ' One byte makes the listener hand the connection over through Anon. That connection is
        ' bound to a new TUser and marked authenticated, and the byte itself is discarded.
        c.Send({0})
        Dim u As New TUser With {.Key = key}, conn As OMConnection = Take()(0)
        u.setConnection(conn) : conn.Authenticated = True
        Return u
    End Function
    ' Reads n bytes, or up to the peer's close when n < 0.
    Private Shared Function Read(s As Socket, n As Integer) As Byte()
        Dim ms As New IO.MemoryStream, b(4095) As Byte, r As Integer
        Do While n < 0 OrElse ms.Length < n
            ' Asks for at most the bytes still missing, so it never reads past n. A return of 0
            ' means the peer closed, which ends the loop early.
            r = s.Receive(b, If(n < 0, b.Length, CInt(Math.Min(b.Length, n - ms.Length))), SocketFlags.None)
            If r = 0 Then Exit Do
            ms.Write(b, 0, r)
        Loop
        Return ms.ToArray
    End Function
    Private Shared Function PeerClosed(s As Socket) As Boolean
        Try
            ' A return of 0 means an orderly close. Any socket error except the 5 s timeout also
            ' counts as closed; a timeout means the peer is still open.
            Return s.Receive(New Byte(0) {}) = 0
        Catch e As SocketException
            Return e.SocketErrorCode <> SocketError.TimedOut
        End Try
    End Function
    Private Shared Function Pkt(seq As Integer, size As Integer) As Byte()
        ' Builds size+5 bytes: a big-endian length of size+1 (payload plus ETX), a big-endian
        ' sequence, size patterned payload bytes, then Func.ETX. Pkt(1, 10) is 15 bytes starting
        ' 0, 11, 0, 1, so a packet's full size is its length field plus 4.
        Dim b(size + 4) As Byte
        b(0) = (size + 1) \ 256 : b(1) = (size + 1) Mod 256 : b(2) = seq \ 256 : b(3) = seq Mod 256
        For i As Integer = 4 To size + 3 : b(i) = (seq * 7 + i) Mod 256 : Next
        b(size + 4) = Func.ETX
        Return b
    End Function
    Private Function Router(s As TUser, count As Integer) As FileRouter
        ' Every router uses key "f", and its callback pushes each transfer event into Events for
        ' Expect.
        Return New FileRouter(s, "f", Function(sn, fu, d, k, e) Events.TryAdd(e)) With {.RecipientCount = count}
    End Function
    Private Sub Expect(e As FileRouter.Transfer_Event)
        Dim got As FileRouter.Transfer_Event
        Assert.True(Events.TryTake(got, 5000))
        Assert.Equal(e, got)
    End Sub

    <Fact> Public Sub RefusedClientIsSentBlockedMessageAndClosed()
        Refuse = True
        Dim b() As Byte = Read(Client(), -1)
        ' The refusal frame starts with 5, then a big-endian length equal to the bytes after the
        ' 3-byte header. Anon stays empty because a refused connection is never handed over.
        Assert.Equal(5, b(0))
        Assert.Equal(b.Length - 3, b(1) * 256 + b(2))
        Assert.EndsWith("Err:101 - Connection Blocked;", Text.Encoding.UTF8.GetString(b, 3, b.Length - 3))
        Assert.Equal(0, Anon.Count)
    End Sub

    <Fact> Public Sub AcceptedClientIsAnonymousAndListeningRestarts()
        Client().Send({1, 2})
        Dim x() As Object = Take()
        Assert.True(x(0).AnonymousConnectionId > 0)
        Assert.Equal(New Byte() {1, 2}, x(1))
        L.EndListen()
        Assert.Throws(Of SocketException)(Function() Client())
        Listen()
        Client().Send({3})
        Assert.Equal(New Byte() {3}, Take()(1))
    End Sub

    <Fact> Public Sub AnonymousDataIsHandedOverInOrder()
        L.EndListen()
        L.StartListen(New IPEndPoint(IPAddress.Loopback, Port), Sub(c, b)
                                                                  ' The first callback sleeps 300 ms while the second
                                                                  ' chunk arrives 100 ms after it. Taking 1 before 2
                                                                  ' shows the handovers for one connection do not
                                                                  ' overtake each other.
                                                                  If b(0) = 1 Then Thread.Sleep(300)
                                                                  Anon.Add({c, b})
                                                              End Sub)
        Dim s As Socket = Client()
        s.Send({1}) : Thread.Sleep(100) : s.Send({2})
        Assert.Equal(New Byte() {1}, Take()(1))
        Assert.Equal(New Byte() {2}, Take()(1))
    End Sub

    <Fact> Public Sub SocketSendsQueuedMessagesInOrder()
        Dim c As Socket = Nothing, u As TUser = Login("K", c), all As New IO.MemoryStream
        For i As Integer = 1 To 300
            ' Sizes vary with i: i = 82 gives 3034 Mod 3000 = 34. All 300 packets must arrive
            ' byte-for-byte in sending order.
            Dim b() As Byte = Pkt(i, i * 37 Mod 3000)
            all.Write(b, 0, b.Length)
            u.Send(b)
        Next
        Assert.Equal(all.ToArray, Read(c, all.Length))
    End Sub

    <Fact> Public Sub UserPassesOnReceivedAndDisconnected()
        Dim c As Socket = Nothing, u As TUser = Login("K", c)
        Dim got As New BlockingCollection(Of Object)
        AddHandler u.Received, Sub(s, b) got.Add(Text.Encoding.UTF8.GetString(b))
        AddHandler u.Received, Sub(s, b) Throw New InvalidOperationException ' a failing handler stops no receiving
        AddHandler u.Disconnected, Sub(s, e) got.Add(s)
        c.Send(Text.Encoding.UTF8.GetBytes("abc"))
        Dim x As Object = Nothing
        Assert.True(got.TryTake(x, 5000)) : Assert.Equal("abc", x)
        c.Send(Text.Encoding.UTF8.GetBytes("de"))
        Assert.True(got.TryTake(x, 5000)) : Assert.Equal("de", x)
        c.Close()
        Assert.True(got.TryTake(x, 5000)) : Assert.Same(u, x)
        Assert.False(got.TryTake(x, 300)) ' once only
    End Sub

    <Fact> Public Sub UserFileQueueAddsReplacesAndClears()
        ' Both routers share key "f", so adding fr2 replaces fr1 and raises fr1's Closed with that
        ' key.
        Dim u As New TUser, fr1 As FileRouter = Router(u, 1), fr2 As FileRouter = Router(u, 1), closed As String = ""
        AddHandler fr1.Closed, Sub(k) closed = k
        u.AddFileSendQueue(fr1)
        Assert.Same(fr1, u.GetFileRouter("f"))
        u.AddFileSendQueue(fr2)
        Assert.Equal("f", closed)
        Assert.Same(fr2, u.GetFileRouter("f"))
        u.ClearFileSendQueue()
        Assert.Null(u.GetFileRouter("f"))
    End Sub

    <Fact> Public Sub RouterRelaysPacketsAcrossSplitAndMergedReads()
        Dim sc As Socket = Nothing, rc As Socket = Nothing, s As TUser = Login("S", sc)
        Dim fr As FileRouter = Router(s, 1)
        fr.AddFromUser(s)
        Assert.True(fr.AddToUser(Login("R", rc)))
        Expect(FileRouter.Transfer_Event.SEND_START)
        Dim p1() As Byte = Pkt(1, 1024), p23() As Byte = Pkt(2, 1024).Concat(Pkt(3, 100)).ToArray
        ' p1's 4-byte header is cut after 3 bytes, and p2 and p3 then go out in one send, giving
        ' one split read and one merged read.
        sc.Send(p1, 3, SocketFlags.None) : Thread.Sleep(200)
        sc.Send(p1, 3, p1.Length - 3, SocketFlags.None) : Thread.Sleep(200)
        sc.Send(p23)
        ' The router sends each packet on a pool thread, so whole packets may come in any order.
        Dim r() As Byte = Read(rc, p1.Length + p23.Length), got As New List(Of String), i As Integer
        Do While i < r.Length
            ' The length field plus 4 is a whole packet's size (see Pkt), so the received stream
            ' is cut back into packets and compared as sorted sets.
            Dim n As Integer = r(i) * 256 + r(i + 1) + 4
            got.Add(Convert.ToBase64String(r, i, n)) : i += n
        Loop
        Assert.Equal({p1, Pkt(2, 1024), Pkt(3, 100)}.Select(Function(b) Convert.ToBase64String(b)).OrderBy(Function(t) t), got.OrderBy(Function(t) t))
    End Sub

    <Theory, InlineData(False), InlineData(True)> Public Sub RouterStartsAfterWaitIntervalAndRelaysToAll(countAfterSender As Boolean)
        Dim sc As Socket = Nothing, r1 As Socket = Nothing, r2 As Socket = Nothing, s As TUser = Login("S", sc)
        ' RecipientCount is either 3 from the start, or 0 and set to 3 after the sender joins.
        ' Only two recipients join, so no event exists until WaitInerval's 300 ms pass.
        Dim fr As FileRouter = Router(s, If(countAfterSender, 0, 3))
        fr.WaitInerval = 300
        fr.AddFromUser(s)
        If countAfterSender Then fr.RecipientCount = 3
        fr.AddToUser(Login("R1", r1))
        fr.AddToUser(Login("R2", r2))
        Assert.Equal(0, Events.Count)
        Expect(FileRouter.Transfer_Event.SEND_START)
        sc.Send(Pkt(1, 10))
        Assert.Equal(Pkt(1, 10), Read(r1, 15))
        Assert.Equal(Pkt(1, 10), Read(r2, 15))
    End Sub

    <Fact> Public Sub RouterPassesRepliesBackForValidPacketTransfer()
        Dim sc As Socket = Nothing, rc As Socket = Nothing, s As TUser = Login("S", sc)
        Dim fr As FileRouter = Router(s, 1)
        ' With IsValidFilePacket set, unframed bytes reach the recipient, and the recipient's
        ' reply travels back to the sender.
        fr.IsValidFilePacket = True
        fr.AddFromUser(s)
        fr.AddToUser(Login("R", rc))
        sc.Send({7, 7})
        Assert.Equal(New Byte() {7, 7}, Read(rc, 2))
        rc.Send({9})
        Assert.Equal(New Byte() {9}, Read(sc, 1))
    End Sub

    <Fact> Public Sub RouterWritesForOfflineRecipientUntilFileLength()
        Dim sc As Socket = Nothing, s As TUser = Login("S", sc), f As String = IO.Path.GetTempFileName
        Dim fr As FileRouter = Router(s, 1), data() As Byte = Pkt(1, 3000)
        ' No recipient joins. The 3005 bytes arrive as 2000 then 1005, and reaching FileLength
        ' closes the transfer and the sender's socket.
        fr.FileName = f : fr.FileLength = data.Length
        fr.AddFromUser(s)
        sc.Send(data, 2000, SocketFlags.None) : Thread.Sleep(100)
        sc.Send(data, 2000, data.Length - 2000, SocketFlags.None)
        Expect(FileRouter.Transfer_Event.CLOSED)
        Assert.True(PeerClosed(sc))
        Thread.Sleep(200) ' the router closes the file just after CloseTransfer
        Assert.Equal(data, IO.File.ReadAllBytes(f))
        IO.File.Delete(f)
    End Sub

    <Fact> Public Sub RouterClosesOfflineTransferWhenWriteFails()
        Dim sc As Socket = Nothing, s As TUser = Login("S", sc), fr As FileRouter = Router(s, 1)
        ' The GUID folder does not exist, so writing the file fails, which must still close the
        ' transfer and the sender.
        fr.FileName = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString, "f") : fr.FileLength = 20
        fr.AddFromUser(s)
        sc.Send(Pkt(1, 10))
        Expect(FileRouter.Transfer_Event.CLOSED)
        Assert.True(PeerClosed(sc))
    End Sub

    <Fact> Public Sub RouterClosesBothSidesWhenSenderDisconnects()
        Dim sc As Socket = Nothing, rc As Socket = Nothing, s As TUser = Login("S", sc), closed As New ManualResetEvent(False)
        Dim fr As FileRouter = Router(s, 1)
        AddHandler fr.Closed, Sub(k) closed.Set()
        fr.AddFromUser(s)
        fr.AddToUser(Login("R", rc))
        ' Closing the sender must raise Closed and close the recipient's socket too.
        sc.Close()
        Assert.True(closed.WaitOne(5000))
        Assert.True(PeerClosed(rc))
    End Sub
End Class
