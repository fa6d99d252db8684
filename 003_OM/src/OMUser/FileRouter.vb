Imports System.IO, System.Threading, System.Reflection
Imports OM.OMCommon
Namespace OMUser
    ''' <summary>
    ''' Relays bytes from one sender User to one or several receiving Users, or appends them to a
    ''' file on disk when FileName is set. The sender's Received handler is chosen when FromUser is
    ''' assigned, and CloseTransfer closes every connection and raises Closed.
    ''' </summary>
    Public Class FileRouter
        Private _fileKey As String
        Protected _fromUser As User
        ''' <summary>
        ''' Receivers keyed by User.Key. A duplicate key is ignored in AddToUser. CloseTransfer sets
        ''' this to Nothing, and sendtoAll and RemoveToConnection handle that case.
        ''' </summary>
        Protected _toUsers As New SafeDictionary(Of String, User)
        ''' <summary>
        ''' Holds the last receiver added while RecipientCount was exactly 1; sendtoSingleUser
        ''' forwards only to this user.
        ''' </summary>
        Protected _toSingleUser As User
        ''' <summary>
        ''' Passed as the first argument to the MessageToSender callback; it is separate from
        ''' _fromUser, which supplies the data.
        ''' </summary>
        Protected _sender As User
        Protected _recipientCount As Integer = 0
        ''' <summary>
        ''' Created only when several recipients are expected but not all have joined; when it
        ''' elapses, SEND_START is sent with whoever has joined so far.
        ''' </summary>
        Private _timer As System.Timers.Timer
        Private _transferStarted As Boolean = False
        Public Event Closed(ByVal filekey As String)
        Private _requestSender As MessageToSender
        Private _lsUserFrom As String = ""
        ''' <summary>
        ''' Milliseconds assigned to the timer's Interval; as an Int16 it can hold at most 32767.
        ''' </summary>
        Private _waitInterval As Int16 = 12000
        ''' <summary>
        ''' Invoked with SEND_START once, when recipients are ready or the wait expires, and with
        ''' CLOSED from CloseTransfer, where the "from" user is passed as Nothing.
        ''' </summary>
        Delegate Function MessageToSender(ByVal sender As User, ByVal from As User, ByVal dest As String, ByVal fileKey As String, ByVal e As Transfer_Event) As Boolean
        Enum Transfer_Event
            SEND_START = 0
            CLOSED = 1
        End Enum
        Public ReadOnly Property FileKey As String
            Get
                Return _fileKey
            End Get
        End Property
        Private _fileName As String
        Public Property FileName As String
            Get
                Return _fileName
            End Get
            Set(value As String)
                _fileName = value
            End Set
        End Property
        Private _tempFileName As String
        Public Property TempFileName As String
            Get
                Return _tempFileName
            End Get
            Set(value As String)
                _tempFileName = value
            End Set
        End Property
        Private _tempToUserKey As String
        Public Property TempToUserKey As String
            Get
                Return _tempToUserKey
            End Get
            Set(value As String)
                _tempToUserKey = value
            End Set
        End Property
        Private _fileLength As Long
        Public Property FileLength As Long
            Get
                Return _fileLength
            End Get
            Set(value As Long)
                _fileLength = value
            End Set
        End Property
        Public Property FromUser As User
            Get
                Return _fromUser
            End Get
            Set(value As User)
                ' Exactly one Received handler is chosen. With a FileName the data goes to disk,
                ' with zero or one expected recipient it goes to _toSingleUser, otherwise to every
                ' receiver. IsValidFilePacket selects direct forwarding over reassembly. The
                ' handler is added, not swapped, so a second assignment adds another subscription.
                _fromUser = value
                If _fileName <> "" Then
                    'offline
                    AddHandler _fromUser.Received, AddressOf SenderOnReceivedtoOffline
                ElseIf _recipientCount <= 1 Then
                    'single
                    If IsValidFilePacket Then
                        AddHandler _fromUser.Received, AddressOf ValidPacketSenderOnReceived
                    Else
                        AddHandler _fromUser.Received, AddressOf SenderOnReceived
                    End If
                Else
                    'multiple
                    If IsValidFilePacket Then
                        AddHandler _fromUser.Received, AddressOf ValidPacketSenderOnReceivedtoALL
                    Else
                        AddHandler _fromUser.Received, AddressOf SenderOnReceivedtoALL
                    End If
                End If
                AddHandler _fromUser.Disconnected, AddressOf SenderOnDisconnected
                ' When the key ends in "1" and SEND_START has not been sent, the readiness check
                ' also runs here, so the start can fire when the sender arrives after the
                ' receivers.
                If Right(_fileKey, 1) = "1" And Not requestSent Then
                    InvokeCheck()
                End If
            End Set
        End Property
        Public Property RecipientCount As Integer
            Get
                Return _recipientCount
            End Get
            Set(ByVal value As Integer)
                _recipientCount = value
                ' When the count rises past 1 after the sender is attached, the single-recipient
                ' handlers are removed and the to-all handler is reattached. Removing before
                ' adding keeps one subscription of it. An offline transfer (FileName set) keeps
                ' its disk handler.
                If _recipientCount > 1 And Not _fromUser Is Nothing Then
                    RemoveHandler _fromUser.Received, AddressOf SenderOnReceived
                    RemoveHandler _fromUser.Received, AddressOf ValidPacketSenderOnReceived
                    If _fileName = "" Then
                        'multiple, as FromUser attaches it (once)
                        RemoveHandler _fromUser.Received, AddressOf ValidPacketSenderOnReceivedtoALL
                        RemoveHandler _fromUser.Received, AddressOf SenderOnReceivedtoALL
                        If IsValidFilePacket Then
                            AddHandler _fromUser.Received, AddressOf ValidPacketSenderOnReceivedtoALL
                        Else
                            AddHandler _fromUser.Received, AddressOf SenderOnReceivedtoALL
                        End If
                    End If
                End If
            End Set
        End Property
        Public Property TransferStarted As Boolean
            Get
                Return _transferStarted
            End Get
            Set(ByVal value As Boolean)
                _transferStarted = value
            End Set
        End Property
        Public Property LSUserFrom As String
            Get
                Return _lsUserFrom
            End Get
            Set(ByVal value As String)
                _lsUserFrom = value
            End Set
        End Property
        Public Property WaitInerval As Int16
            Get
                Return _waitInterval
            End Get
            Set(value As Int16)
                _waitInterval = value
            End Set
        End Property
        Private _isValidFilePacket As Boolean = False
        Public Property IsValidFilePacket As Boolean
            Get
                Return _isValidFilePacket
            End Get
            Set(value As Boolean)
                _isValidFilePacket = value
            End Set
        End Property
        ''' <summary>
        ''' The delegate is stored and later invoked without a check, so callers must supply one.
        ''' </summary>
        Public Sub New(ByVal sender As User, ByVal fileKey As String, ByVal MessageToSenderDelegate As MessageToSender)
            _sender = sender
            _fileKey = fileKey
            _requestSender = MessageToSenderDelegate
        End Sub
        Public Overridable Sub AddFromUser(ByVal fUser As User)
            FromUser = fUser
        End Sub
        ''' <summary>
        ''' Once TransferStarted is set, late receivers are closed and rejected with False. A
        ''' receiver's replies are relayed back to the sender only when IsValidFilePacket is set and
        ''' its key is not "CS".
        ''' </summary>
        Public Overridable Function AddToUser(ByVal tUser As User) As Boolean
            If _transferStarted Then
                tUser.CloseConnection()
                Return False
            Else
                AddHandler tUser.Disconnected, AddressOf ReceiverOnDisconnected
                If IsValidFilePacket And tUser.Key <> "CS" Then
                    AddHandler tUser.Received, AddressOf ReceiverOnReceived
                End If

                If Not _toUsers.ContainsKey(tUser.Key) Then
                    _toUsers.Add(tUser.Key, tUser)
                End If
                ' _toSingleUser is set only when exactly one recipient is expected; with a count
                ' of 0 it stays Nothing.
                If _recipientCount = 1 Then
                    _toSingleUser = tUser
                End If
                ' Each join reruns the readiness check. For example, with RecipientCount 3 the
                ' first join starts the timer, and the third join sends SEND_START directly.
                InvokeCheck()
                Return True
            End If
        End Function
        Private Sub InvokeCheck()
            ' All expected receivers have joined, so start now instead of waiting.
            If _recipientCount = _toUsers.Count Then
                InvokeRequestSender()
            Else : If _timer Is Nothing And _recipientCount > 1 And _toUsers.Count > 0 Then
                    _timer = New Timers.Timer
                    _timer.Enabled = True
                    _timer.Interval = _waitInterval
                    ' Elapsed supplies a sender and ElapsedEventArgs; relaxed delegate conversion
                    ' lets the parameterless InvokeRequestSender subscribe.
                    AddHandler _timer.Elapsed, AddressOf InvokeRequestSender
                End If
            End If
        End Sub
        ''' <summary>
        ''' Set once under SyncLock Me, so the timer thread and the AddToUser or FromUser paths
        ''' cannot both send SEND_START.
        ''' </summary>
        Dim requestSent As Boolean
        ''' <summary>
        ''' Reassembly buffer used only by FUnPack.
        ''' </summary>
        Private received As Byte()
        Private Sub InvokeRequestSender()
            ' The test-and-set under the lock lets the callback run at most once per router.
            SyncLock Me
                If requestSent Then Return
                requestSent = True
            End SyncLock
            ' Stopping the timer prevents further Elapsed calls; a call already in flight returns
            ' at the flag.
            If _timer IsNot Nothing Then
                _timer.Stop()
                _timer.Enabled = False
            End If
            _requestSender(_sender, _fromUser, _lsUserFrom, _fileKey, Transfer_Event.SEND_START)
        End Sub
        ''' <summary>
        ''' RecipientCount is decremented in the Finally block, even when the key is unknown or
        ''' closing the receiver throws. When no receivers remain, the whole transfer closes. After
        ''' CloseTransfer, _toUsers is Nothing, so cDict stays -1 and nothing closes again.
        ''' </summary>
        Public Sub RemoveToConnection(ByVal userKey As String)
            Dim cDict As Integer = -1
            Try
                If _toUsers.ContainsKey(userKey) Then
                    _toUsers(userKey).CloseConnection()
                    _toUsers.Remove(userKey)
                End If
            Catch ex As Exception
            Finally
                _recipientCount -= 1
                If Not IsNothing(_toUsers) Then cDict = _toUsers.Count
            End Try
            If cDict = 0 Then CloseTransfer()
        End Sub
        Private Sub ValidPacketSenderOnReceived(ByVal s As User, ByVal b As Byte())
            sendtoSingleUser(b)
        End Sub
        ''' <summary>
        ''' Reassembles arbitrary chunks in s.ReceivedBuffer, which lives on the sender User so it
        ''' persists between events. Each complete packet goes to a thread-pool worker that sends it
        ''' to _toSingleUser.
        ''' </summary>
        Private Sub SenderOnReceived(ByVal s As User, ByVal b As Byte())
            ' A chunk that validates on its own, arriving with nothing pending, is forwarded
            ' without copying.
            If Func.validFilePacket(b) And IsNothing(s.ReceivedBuffer) Then
                ThreadPool.QueueUserWorkItem(AddressOf sendtoSingleUser, b)
                Return
            End If
            If IsNothing(s.ReceivedBuffer) Then
                s.ReceivedBuffer = b
            Else
                Dim PreBufferLen As Long = s.ReceivedBuffer.Length
                ' Grows the buffer and appends the chunk. For example, 900 pending bytes plus a
                ' 300-byte chunk gives indices 0..1199, with the chunk copied at offset 900.
                ReDim Preserve s.ReceivedBuffer(0 To s.ReceivedBuffer.Length + b.Length - 1)
                Buffer.BlockCopy(b, 0, s.ReceivedBuffer, PreBufferLen, b.Length)
            End If
            If Func.validFilePacket(s.ReceivedBuffer) Then
                ThreadPool.QueueUserWorkItem(AddressOf sendtoSingleUser, s.ReceivedBuffer)
                s.ReceivedBuffer = Nothing
            Else
                ' Below 1024 pending bytes the handler waits for more data; from 1024 up it tries
                ' to split off leading frames.
                If s.ReceivedBuffer.Length >= 1024 Then
                    Do Until 1 = 2
                        ' The frame length is Func.packetLength of the buffer's start plus 5. If
                        ' that exceeds what is buffered, the handler returns and waits for more
                        ' data.
                        Dim aLen As Long = Func.packetLength(s.ReceivedBuffer) + 5
                        If aLen > s.ReceivedBuffer.Length Then Return
                        Dim sb(0 To aLen - 1) As Byte
                        Buffer.BlockCopy(s.ReceivedBuffer, 0, sb, 0, aLen)
                        ' Example: with 1500 bytes buffered and aLen 1000, the first 1000 bytes
                        ' are queued if valid and the other 500 become the buffer. Since 500 <=
                        ' 1024 the loop ends, and those 500 bytes are queued too if they validate
                        ' alone.
                        If Func.validFilePacket(sb) Then
                            ThreadPool.QueueUserWorkItem(AddressOf sendtoSingleUser, sb)

                            Dim asb(0 To s.ReceivedBuffer.Length - aLen - 1) As Byte
                            Buffer.BlockCopy(s.ReceivedBuffer, aLen, asb, 0, s.ReceivedBuffer.Length - aLen)
                            s.ReceivedBuffer = asb
                            ' While the remainder is above 1024 bytes the loop keeps splitting. A
                            ' leading frame that fails validation stops the loop and leaves the
                            ' data buffered.
                            If s.ReceivedBuffer.Length <= 1024 Then
                                If Func.validFilePacket(s.ReceivedBuffer) Then
                                    s.ReceivedBuffer = Nothing
                                    ThreadPool.QueueUserWorkItem(AddressOf sendtoSingleUser, asb)
                                Else
                                    Exit Do
                                End If
                                Exit Do
                            End If
                        Else
                            Exit Do
                        End If
                    Loop
                End If
            End If
        End Sub
        Private Sub ValidPacketSenderOnReceivedtoALL(ByVal s As User, ByVal b As Byte())
            sendtoAll(b)
        End Sub
        ''' <summary>
        ''' Same reassembly as SenderOnReceived, except that each packet is queued for sendtoAll so
        ''' every receiver gets it.
        ''' </summary>
        Private Sub SenderOnReceivedtoALL(ByVal s As User, ByVal b As Byte())
            If Func.validFilePacket(b) And IsNothing(s.ReceivedBuffer) Then
                ThreadPool.QueueUserWorkItem(AddressOf sendtoAll, b)
                Return
            End If
            If IsNothing(s.ReceivedBuffer) Then
                s.ReceivedBuffer = b
            Else
                Dim PreBufferLen As Long = s.ReceivedBuffer.Length
                ReDim Preserve s.ReceivedBuffer(0 To s.ReceivedBuffer.Length + b.Length - 1)
                Buffer.BlockCopy(b, 0, s.ReceivedBuffer, PreBufferLen, b.Length)
            End If
            If Func.validFilePacket(s.ReceivedBuffer) Then
                ThreadPool.QueueUserWorkItem(AddressOf sendtoAll, s.ReceivedBuffer)
                s.ReceivedBuffer = Nothing
            Else
                If s.ReceivedBuffer.Length >= 1024 Then
                    Do Until 1 = 2
                        Dim aLen As Long = Func.packetLength(s.ReceivedBuffer) + 5
                        If aLen > s.ReceivedBuffer.Length Then Return
                        Dim sb(0 To aLen - 1) As Byte
                        Buffer.BlockCopy(s.ReceivedBuffer, 0, sb, 0, aLen)
                        If Func.validFilePacket(sb) Then
                            ThreadPool.QueueUserWorkItem(AddressOf sendtoAll, sb)
                            Dim asb(0 To s.ReceivedBuffer.Length - aLen - 1) As Byte
                            Buffer.BlockCopy(s.ReceivedBuffer, aLen, asb, 0, s.ReceivedBuffer.Length - aLen)
                            s.ReceivedBuffer = asb
                            If s.ReceivedBuffer.Length <= 1024 Then
                                If Func.validFilePacket(s.ReceivedBuffer) Then
                                    s.ReceivedBuffer = Nothing
                                    ThreadPool.QueueUserWorkItem(AddressOf sendtoAll, asb)
                                Else
                                    Exit Do
                                End If
                                Exit Do
                            End If
                        Else
                            Exit Do
                        End If
                    Loop
                End If
            End If
        End Sub
        ''' <summary>
        ''' Offline path: each chunk is appended to FileName, opening and closing the file per
        ''' chunk. When the file reaches FileLength, or on any I/O error, which is logged, the
        ''' transfer closes.
        ''' </summary>
        Private Sub SenderOnReceivedtoOffline(ByVal s As User, ByVal b As Byte())
            Try
                Using fs As FileStream = File.OpenWrite(_fileName)
                    ' OpenWrite starts at position 0 without truncating, so moving to the end is
                    ' what makes this an append.
                    fs.Position = fs.Length
                    fs.Write(b, 0, b.Length)
                    ' CloseTransfer runs inside the Using block, while the file is still open.
                    If _fileLength <= fs.Length Then
                        CloseTransfer()
                    End If
                End Using
            Catch ex As Exception
                Func.AppendFile("SenderOnReceivedtoOffline: " & ex.Message)
                CloseTransfer()
            Finally

            End Try
        End Sub
        ''' <summary>
        ''' A failed Send to one receiver is swallowed so the others still get the packet. When
        ''' _toUsers is Nothing after a close, nothing is sent.
        ''' </summary>
        Private Sub sendtoAll(ByVal b() As Byte)
            Try
                If _toUsers Is Nothing Then Return

                For Each a As User In _toUsers.Values
                    Try
                        a.Send(b)
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Queued on the ThreadPool through relaxed conversion from the Object state of
        ''' WaitCallback. If _toSingleUser is Nothing, the exception is swallowed and the packet
        ''' dropped.
        ''' </summary>
        Public Sub sendtoSingleUser(ByVal b() As Byte)
            Try
                _toSingleUser.Send(b)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Splits accumulated data into frames with a 4-byte header of two big-endian 16-bit
        ''' values, the first being the payload length. Example: header 00 03 00 02 followed by 3
        ''' bytes gives aLen 3, sr (2-1)*512+1 = 513, and a payload copied from offset 4.
        ''' </summary>
        Private Sub FUnPack(ByVal bData As Byte())

            Try
                If IsNothing(received) Then
                    received = bData
                Else
                    Dim nLen As Long = UBound(bData) - LBound(bData) + 1
                    Dim len As Long = UBound(received) - LBound(received) + 1
                    ReDim Preserve received(0 To len + nLen - 1)
                    Buffer.BlockCopy(bData, LBound(bData), received, len, nLen)
                End If
                Do Until 1 = 2

                    Dim ip As Long = LBound(received)
                    Dim aLen As Long = (received(ip) * &H100 + received(ip + 1))
                    ip += 2
                    Dim sr = (received(ip) * &H100 + received(ip + 1))
                    ip += 2
                    sr = (sr - 1) * 512 + 1
                    ' Returns until at least aLen bytes follow the header, keeping the partial
                    ' data in received.
                    If aLen > UBound(received) + 1 - 4 Then Return
                    Dim bytesData(0 To aLen - 1) As Byte
                    If aLen > 0 Then Buffer.BlockCopy(received, ip, bytesData, 0, aLen)

                    ip += aLen

                    If received(0) >= 70 And received(0) <= 76 Then
                        Dim i As Integer
                        For i = 0 To received.Length - 1
                            If (received(i) = Func.ETX) And (received(i + 1) > 200) Then
                                Dim j As Integer = i
                            End If
                        Next
                    End If

                    ' A frame ending exactly at the buffer end clears the buffer. Otherwise the
                    ' tail after ip becomes the new buffer, and the loop parses the next frame.
                    If ip = UBound(received) + 1 Then
                        received = Nothing
                        Return
                    Else
                        If UBound(received) > ip Then
                            Dim len As Long = UBound(received) - LBound(received) + 1
                            Dim bData1(0 To UBound(received) - ip) As Byte
                            Buffer.BlockCopy(received, ip, bData1, 0, len - ip)
                            received = bData1
                        End If
                    End If
                Loop

            Catch ex As Exception
                ' Exceptions, including an index error from fewer than 4 buffered bytes, are
                ' logged, and the pending data is kept.
                Func.AppendFile("FUnPack End: " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Losing the sender ends the transfer for every receiver.
        ''' </summary>
        Private Sub SenderOnDisconnected(ByVal s As User, ByVal e As EventArgs)
            CloseTransfer()
        End Sub
        ''' <summary>
        ''' For an offline transfer any receiver drop closes everything. Otherwise the receiver is
        ''' removed only while the sender is still connected.
        ''' </summary>
        Private Sub ReceiverOnDisconnected(ByVal s As User, ByVal e As EventArgs)
            If _fileName <> Nothing Then
                CloseTransfer()
            Else
                If _fromUser Is Nothing Then Return
                If _fromUser.isConnected Then RemoveToConnection(s.Key)
            End If
        End Sub
        ''' <summary>
        ''' Attached only for valid-packet transfers; relays receiver replies back to the sender.
        ''' </summary>
        Private Sub ReceiverOnReceived(ByVal s As User, ByVal b As Byte())
            sendtoSenderUser(b)
        End Sub
        Public Sub sendtoSenderUser(ByVal b() As Byte)
            Try
                _fromUser.Send(b)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Callers that manage closure themselves, such as User's file queue, pass False to skip
        ''' the CLOSED callback. Once both users are Nothing the guard returns early, so a repeated
        ''' call does nothing and does not raise Closed again.
        ''' </summary>
        Public Overridable Sub CloseTransfer(Optional ByVal requestSender As Boolean = True)
            If _fromUser Is Nothing And _toUsers Is Nothing Then Return
            Try
                ' Disposing the timer stops further Elapsed callbacks before the sender is
                ' notified.
                If _timer IsNot Nothing Then _timer.Dispose()
                If requestSender Then
                    _requestSender(_sender, Nothing, _lsUserFrom, _fileKey, Transfer_Event.CLOSED)
                End If
                ' Every Received handler FromUser could have attached is removed; RemoveHandler on
                ' one that was never attached has no effect.
                If Not _fromUser Is Nothing Then
                    RemoveHandler _fromUser.Received, AddressOf SenderOnReceived
                    RemoveHandler _fromUser.Received, AddressOf ValidPacketSenderOnReceived
                    RemoveHandler _fromUser.Received, AddressOf SenderOnReceivedtoALL
                    RemoveHandler _fromUser.Received, AddressOf ValidPacketSenderOnReceivedtoALL
                    RemoveHandler _fromUser.Received, AddressOf SenderOnReceivedtoOffline
                    RemoveHandler _fromUser.Disconnected, AddressOf SenderOnDisconnected
                    _fromUser.CloseConnection()
                    _fromUser = Nothing
                End If
                If Not _toUsers Is Nothing Then
                    For Each tUser As User In _toUsers.Values
                        RemoveHandler tUser.Received, AddressOf ReceiverOnReceived
                        RemoveHandler tUser.Disconnected, AddressOf ReceiverOnDisconnected
                        tUser.CloseConnection()
                        ' Assigning Nothing clears only the loop variable; the dictionary itself
                        ' is cleared and released after the loop.
                        tUser = Nothing
                    Next
                    _toUsers.Clear()
                    _toUsers = Nothing
                End If
            Catch ex As Exception

            End Try
            ' Raised even if teardown threw. User.RemoveFileSendQueue handles this event and calls
            ' CloseTransfer(False) again, which returns at the guard once both users are cleared.
            RaiseEvent Closed(_fileKey)

        End Sub

    End Class
End Namespace
