''' <summary>
''' ICacheManager interface.
''' </summary>
Friend Interface ICacheManager
    Function [Get](Of T)(ByVal key As String) As T
    Sub [Set](ByVal key As String, ByVal data As Object, ByVal cacheTime As Integer)
    Function IsSet(ByVal key As String) As Boolean
    Sub Remove(ByVal key As String)
    ''' <summary>
    ''' Removes every entry whose key matches the pattern; the pattern syntax belongs to the
    ''' implementation.
    ''' </summary>
    Sub RemoveByPattern(ByVal pattern As String)
    Sub Clear()
End Interface
