Namespace OMCommon
''' <summary>A dictionary that many threads may use at once. Values is a copy, so it may be walked while others change the dictionary.</summary>
Public Class SafeDictionary(Of TKey, TValue)

    ''' <summary>
    ''' Every member locks this inner dictionary, so each call is atomic by itself; two calls in a
    ''' row (ContainsKey, then Add) are not, and another thread may change the dictionary between
    ''' them.
    ''' </summary>
    Private ReadOnly _d As New Dictionary(Of TKey, TValue)

    Default Public Property Item(key As TKey) As TValue
        Get
            SyncLock _d
                ' A key that is not present throws KeyNotFoundException here, while the setter
                ' adds or overwrites.
                Return _d(key)
            End SyncLock
        End Get
        Set(value As TValue)
            SyncLock _d
                _d(key) = value
            End SyncLock
        End Set
    End Property

    Public Sub Add(key As TKey, value As TValue)
        SyncLock _d
            ' A duplicate key throws ArgumentException, unlike the Item setter.
            _d.Add(key, value)
        End SyncLock
    End Sub

    Public Function Remove(key As TKey) As Boolean
        SyncLock _d
            ' A missing key gives False instead of throwing.
            Return _d.Remove(key)
        End SyncLock
    End Function

    Public Function ContainsKey(key As TKey) As Boolean
        SyncLock _d
            Return _d.ContainsKey(key)
        End SyncLock
    End Function

    Public Sub Clear()
        SyncLock _d
            _d.Clear()
        End SyncLock
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            SyncLock _d
                Return _d.Count
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property Values As List(Of TValue)
        Get
            SyncLock _d
                ' The copy is made while the lock is held, so later changes don't show in the
                ' returned list.
                Return New List(Of TValue)(_d.Values)
            End SyncLock
        End Get
    End Property

End Class
End Namespace
