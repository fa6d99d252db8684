' Wraps one accepted TCP socket as an OMConnection. It keeps one receive pending into a pooled
' 1024-byte buffer and sends messages from the base class's write queue one at a time. Each
' completed receive copies its bytes out and hands them to the Received event once authenticated,
' or to the anonymous-data delegate before that. Only then does it start the next receive, so data
' is handled in order, one piece at a time. A zero-byte or failed receive closes the connection
' and raises Disconnected. Partial sends are resumed from the message's offset, and a finished
' message pulls the next from the queue.
Imports OM.OMCommon
Imports System.Net
Imports System.Net.Sockets

Imports OM.BufferManagement

Namespace OMSockets
Public Class WinSocket
    Inherits OMConnection

    ''' <summary>
    ''' Nothing once CloseConnection has run; the callbacks check it to stop working.
    ''' </summary>
    Protected _connection As Socket

    Private _processAnonymousData As ProcessAnonymousDataDeligate

    ''' <summary>
    ''' Taken from the shared pool and reused across receives; disposed on close or when larger than
    ''' 1024, then replaced on the next ReceiveBegin.
    ''' </summary>
    Private recvBuffer As IBuffer

    Private _pool As BufferPool

    Public Sub New(ClientConnection As Socket, processAnonymousData As ProcessAnonymousDataDeligate, pool As BufferPool)
        MyBase.New()
        _connection = ClientConnection

        _processAnonymousData = processAnonymousData
        _pool = pool

        ' With no socket, the WinSocket never receives.
        If (Not ClientConnection Is Nothing) Then Call ReceiveBegin()
    End Sub

    Private Sub ReceiveBegin()
        Try

            Dim iMessageSize As Integer = 1024
            ' Carried to the callback as state; its buffer is later replaced by an array sized to
            ' the bytes read.
            Dim m As Message = New Message(iMessageSize)

            If (recvBuffer Is Nothing OrElse recvBuffer.IsDisposed) Then
                recvBuffer = _pool.GetBuffer(1024)
            Else
                If (recvBuffer.Size < 1024) Then
                    recvBuffer.Dispose()
                    recvBuffer = _pool.GetBuffer(1024)
                End If
            End If

            _connection.BeginReceive(recvBuffer.GetSegments, SocketFlags.None, AddressOf ReceiveCallBack, m)

        Catch e As Exception
            AppendFile("*** Error on ReceiveBegin: " & e.Message)
            ' A connection closed here (not already closed by its owner) is reported as Disconnected.
            Dim wasOpen As Boolean = Not _connection Is Nothing
            CloseConnection()
            If (wasOpen) Then RaiseEvent_Disconnected(Nothing)
        End Try
    End Sub

    Private Sub ReceiveCallBack(asyn As IAsyncResult)
        Dim m As Message
        Dim intCount As Integer

        Try

            ' A receive still pending at close completes here; with the socket gone, nothing more
            ' is done.
            If (_connection Is Nothing) Then Exit Sub

            m = asyn.AsyncState
            intCount = _connection.EndReceive(asyn)

            ' Sized to the bytes read: 300 bytes give b(299), a 300-byte array; 0 gives b(-1), an
            ' empty array.
            Dim b(If(intCount > 0, intCount, 0) - 1) As Byte

            If (Not recvBuffer Is Nothing AndAlso Not recvBuffer.IsDisposed) Then
                If (intCount > 0) Then
                    ' Copying out lets the pooled buffer take the next receive while handlers keep
                    ' their own array.
                    recvBuffer.CopyTo(b, 0, intCount)
                    m.Buffer = b
                    m.Length = intCount
                    Call ReceiveCallBackProcessing(m)
                End If
                ' A buffer above 1024, e.g. 2048, is disposed here, so ReceiveBegin finds it
                ' disposed and takes a fresh 1024-byte one.
                If (recvBuffer.Size > 1024) Then recvBuffer.Dispose()
                If (intCount > 0) Then Call ReceiveBegin()
            End If

        Catch ex As Exception
            ' A Received handler failed: the data was read, so receiving goes on. ReceiveBegin is the
            ' last step of the Try, so it has not run yet.
            AppendFile("*** Error on ReceiveCallBack: " & ex.Message)
            If (intCount > 0) Then Call ReceiveBegin()
        End Try

        ' Also reached when EndReceive threw, since intCount then stays 0.
        If (intCount = 0) Then
            Call CloseConnection()
            Call RaiseEvent_Disconnected(Nothing)
        End If

    End Sub

    Private Sub ReceiveCallBackProcessing(m As Message)

        If (Authenticated) Then
            Call RaiseEvent_Received(m.Buffer)
        Else
            ' Anonymous data is processed on this thread too, before the next receive starts, so the
            ' pieces of a login come in order, one at a time.
            Call ProcessAnonymous(m.Buffer)
        End If

    End Sub

    ''' <summary>
    ''' Exceptions from the delegate are swallowed, so a failing handler neither closes the
    ''' connection nor stops receiving.
    ''' </summary>
    Private Sub ProcessAnonymous(b() As Byte)
        Try
            Call _processAnonymousData(Me, b)
        Catch e As Exception
        End Try
    End Sub

    Public Overrides Function RemoteEndPoint() As IPEndPoint
        Return _connection.RemoteEndPoint
    End Function

    Public Overrides Sub CloseConnection()

        ' Unauthenticated connections are removed from AnonymousConnections by their id.
        If (Not Authenticated) Then

            Call AnonymousConnections.Remove(AnonymousConnectionId)
        End If
        Authenticated = False

        Try
            If (Not recvBuffer Is Nothing) Then recvBuffer.Dispose()

        Catch ex As Exception
        End Try

        ' Later calls stop here after disposing the buffer.
        If (_connection Is Nothing) Then Exit Sub

        Try
            ' Each step has its own Try, so a failed Shutdown still leads to Close.
            _connection.Shutdown(SocketShutdown.Both)
        Catch e As Exception
        End Try

        Try
            _connection.Close()
        Catch ex As Exception
        End Try

        _connection = Nothing

    End Sub

    Public Overrides Function isConnected() As Boolean

        If (_connection Is Nothing) Then Return False

        Return _connection.Connected
    End Function

    Public Overrides Sub Send(b() As Byte)
        Call Send(New Message(b))
    End Sub

    Public Overrides Sub Send(s As String)
        Call Send(New Message(s))
    End Sub

    Public Overrides Sub Send(m As Message)

        Dim queued As Integer = 0

        Try
            ' After close, _connection is Nothing; the exception this causes is swallowed and the
            ' message is dropped.
            If _connection.Connected Then

                ' The count is read before the add, so only a caller that finds the queue empty
                ' starts sending. Otherwise SendCallBackProcessing drains the queue. Both are done
                ' under the queue's lock, so no other Send or WriteQueuePull comes between them.
                SyncLock Me
                    queued = WriteQueueCount()

                    WriteQueueAdd(m, 1024)
                End SyncLock

                If (queued = 0) Then
                    SendFromQueue()
                End If

            End If
        Catch e As Exception
        End Try

    End Sub

    Private Sub SendBegin(m As Message)

        Try
            ' Sends only the part not yet sent, from Offset on.
            _connection.BeginSend(m.Buffer, m.Offset, m.Remaining, SocketFlags.None, AddressOf SendCallBack, m)

        Catch e As Exception
            CloseConnection()
            RaiseEvent_Disconnected(Nothing)
        End Try

    End Sub

    Private Sub SendCallBack(asyn As IAsyncResult)
        ' The completion is handled on a thread-pool thread, not in the callback itself.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf SendCallBackProcessing, asyn)
    End Sub

    Private Sub SendCallBackProcessing(asyn As IAsyncResult)

        Dim iSendLen As Integer
        Dim m As Message

        Try
            If _connection Is Nothing Then Exit Sub

            m = asyn.AsyncState
            iSendLen = _connection.EndSend(asyn)

            ' E.g. with 1000 bytes remaining and 600 sent, Offset advances by 600 and the other
            ' 400 are sent again.
            If (iSendLen < m.Remaining) Then
                m.Offset += iSendLen
                SendBegin(m)
            Else
                ' When the queue is empty, nothing is sent, and the next Send, finding a count of
                ' 0, starts sending again.
                SendFromQueue()
            End If

        Catch e As Exception
            Try
                CloseConnection()
                RaiseEvent_Disconnected(Nothing)
            Catch ex As Exception
            End Try
        End Try

    End Sub

    Private Sub SendFromQueue()

        Try
            Dim m As Message = WriteQueuePull()

            If (Not m Is Nothing) Then
                SendBegin(m)
            End If
        Catch e As Exception
            AppendFile("*** Error in SendFromQueue: " & e.Message)
        End Try

    End Sub

End Class
End Namespace
