Imports System.Net

Namespace OMSockets
''' <summary>
''' A client connection as the rest of the library sees it: raises Received and Disconnected and
''' keeps the queue of messages waiting to be sent. The queue counts the message being sent until
''' the next WriteQueuePull, so a sender that finds it empty knows nothing is in flight.
''' </summary>
Public MustInherit Class OMConnection

    Public Delegate Sub ProcessAnonymousDataDeligate(c As OMConnection, b As Byte())

    Public Event Received(c As OMConnection, b As Byte())
    Public Event Disconnected(c As OMConnection, e As EventArgs)

    ''' <summary>True once the connection is logged in; until then its data goes to processAnonymousData.</summary>
    Public Property Authenticated As Boolean
    ''' <summary>Given by AnonymousConnections.Add; 0 when the connection was never added.</summary>
    Public Property AnonymousConnectionId As Integer
    ''' <summary>Last time ExtendTimeOut was called (or the connection was made).</summary>
    Public Property LastActivity As DateTime = Now

    Private _queue As New Queue(Of Message)
    Private _sending As Boolean

    Protected Sub RaiseEvent_Received(b As Byte())
        RaiseEvent Received(Me, b)
    End Sub

    Protected Sub RaiseEvent_Disconnected(e As EventArgs)
        RaiseEvent Disconnected(Me, e)
    End Sub

    ''' <summary>Messages waiting, including the one being sent.</summary>
    Public Function WriteQueueCount() As Integer
        SyncLock Me
            Return _queue.Count
        End SyncLock
    End Function

    ''' <summary>Queues m in pieces of at most size bytes, in order.</summary>
    Public Sub WriteQueueAdd(m As Message, size As Integer)
        Dim o As Integer = m.Offset
        SyncLock Me
            Do
                Dim n As Integer = Math.Min(size, m.Length - o)
                Dim b(n - 1) As Byte
                Buffer.BlockCopy(m.Buffer, o, b, 0, n)
                _queue.Enqueue(New Message(b))
                o += n
            Loop While o < m.Length
        End SyncLock
    End Sub

    ''' <summary>Drops the message that was being sent and returns the next one, or Nothing when the queue is empty.</summary>
    Public Function WriteQueuePull() As Message
        SyncLock Me
            If _sending AndAlso _queue.Count > 0 Then _queue.Dequeue()
            _sending = _queue.Count > 0
            Return If(_sending, _queue.Peek, Nothing)
        End SyncLock
    End Function

    ''' <summary>Marks the connection as active now. SendFreetoLs is kept for callers; nothing is sent here.</summary>
    Public Function ExtendTimeOut(Optional SendFreetoLs As Boolean = False) As Boolean
        LastActivity = Now
        Return isConnected()
    End Function

    Public MustOverride Function RemoteEndPoint() As IPEndPoint
    Public MustOverride Sub CloseConnection()
    Public MustOverride Function isConnected() As Boolean
    Public MustOverride Sub Send(b() As Byte)
    Public MustOverride Sub Send(s As String)
    Public MustOverride Sub Send(m As Message)

End Class
End Namespace
