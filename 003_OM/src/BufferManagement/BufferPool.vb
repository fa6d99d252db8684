Namespace BufferManagement
''' <summary>
''' Hands out buffers cut from large slabs, so many sockets share a few big arrays. A disposed buffer
''' goes to a free list for its size and is handed out again before new slab space is cut.
''' </summary>
Public Class BufferPool

    ''' <summary>
    ''' Requests larger than this get an array of their own instead of slab space.
    ''' </summary>
    Private ReadOnly _slabSize As Integer
    Private ReadOnly _growSlabs As Integer
    Private ReadOnly _slabs As New List(Of Byte())
    ''' <summary>
    ''' _slab indexes the slab being cut and _used counts the bytes already cut from it. Slab space
    ''' is never cut again; returned segments are reused only through _free.
    ''' </summary>
    Private _slab As Integer
    Private _used As Integer
    ''' <summary>
    ''' Free lists are keyed by exact length, so a returned 64-byte segment serves only a later
    ''' 64-byte request.
    ''' </summary>
    Private ReadOnly _free As New Dictionary(Of Integer, Stack(Of ArraySegment(Of Byte)))

    ''' <param name="slabSize">bytes in one slab</param>
    ''' <param name="initialSlabs">slabs made at once</param>
    ''' <param name="growSlabs">slabs added each time the pool runs out</param>
    Public Sub New(slabSize As Integer, initialSlabs As Integer, growSlabs As Integer)
        _slabSize = slabSize
        _growSlabs = Math.Max(1, growSlabs)
        For i As Integer = 1 To initialSlabs
            _slabs.Add(New Byte(slabSize - 1) {})
        Next
    End Sub

    Public Function GetBuffer(size As Integer) As IBuffer
        SyncLock _slabs
            Dim st As Stack(Of ArraySegment(Of Byte)) = Nothing
            If _free.TryGetValue(size, st) AndAlso st.Count > 0 Then Return New PooledBuffer(Me, st.Pop)
            ' An oversize buffer does not come from a slab, yet on Dispose it still joins the free
            ' list for its size.
            If size > _slabSize Then Return New PooledBuffer(Me, New ArraySegment(Of Byte)(New Byte(size - 1) {}))
            ' The rest of the current slab is skipped when a request does not fit. With 1024-byte
            ' slabs, _used at 1000 and size 100, cutting starts at offset 0 of the next slab.
            If _used + size > _slabSize Then
                _slab += 1
                _used = 0
            End If
            ' _slab moves forward one slab at a time, so adding _growSlabs slabs (at least 1) is
            ' always enough.
            If _slab >= _slabs.Count Then
                For i As Integer = 1 To _growSlabs
                    _slabs.Add(New Byte(_slabSize - 1) {})
                Next
            End If
            Dim seg As New ArraySegment(Of Byte)(_slabs(_slab), _used, size)
            _used += size
            Return New PooledBuffer(Me, seg)
        End SyncLock
    End Function

    Private Sub GiveBack(seg As ArraySegment(Of Byte))
        SyncLock _slabs
            If Not _free.ContainsKey(seg.Count) Then _free(seg.Count) = New Stack(Of ArraySegment(Of Byte))
            _free(seg.Count).Push(seg)
        End SyncLock
    End Sub

    Private Class PooledBuffer
        Implements IBuffer

        Private ReadOnly _pool As BufferPool
        Private ReadOnly _seg As ArraySegment(Of Byte)
        Private _disposed As Boolean

        Public Sub New(pool As BufferPool, seg As ArraySegment(Of Byte))
            _pool = pool
            _seg = seg
        End Sub

        Public ReadOnly Property Size As Integer Implements IBuffer.Size
            Get
                Return _seg.Count
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean Implements IBuffer.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        Public Function GetSegments() As IList(Of ArraySegment(Of Byte)) Implements IBuffer.GetSegments
            Return New List(Of ArraySegment(Of Byte)) From {_seg}
        End Function

        Public Sub CopyTo(destination As Byte(), destinationOffset As Integer, count As Integer) Implements IBuffer.CopyTo
            Buffer.BlockCopy(_seg.Array, _seg.Offset, destination, destinationOffset, count)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' A second Dispose does nothing, so the same segment is never pushed onto a free list
            ' twice.
            If _disposed Then Return
            _disposed = True
            _pool.GiveBack(_seg)
        End Sub

    End Class

End Class
End Namespace
