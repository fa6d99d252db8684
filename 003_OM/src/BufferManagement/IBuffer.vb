Namespace BufferManagement
''' <summary>A piece of pooled memory. Dispose gives it back to its pool.</summary>
Public Interface IBuffer
    Inherits IDisposable

    ReadOnly Property Size As Integer
    ReadOnly Property IsDisposed As Boolean
    ''' <summary>The memory as segments, for Socket.BeginReceive.</summary>
    Function GetSegments() As IList(Of ArraySegment(Of Byte))
    ''' <summary>Copies the first count bytes into destination at destinationOffset.</summary>
    Sub CopyTo(destination As Byte(), destinationOffset As Integer, count As Integer)

End Interface
End Namespace
