Imports System.Runtime.Caching
Imports System.Text.RegularExpressions

''' <summary>
''' Represents a manager for caching between HTTP requests (long term caching)
''' </summary>
Friend Class MemoryCacheManager
    Implements ICacheManager
    ''' <summary>
    ''' Gets the value associated with the specified key.
    ''' </summary>
    ''' <typeparam name="T">Type</typeparam>
    ''' <param name="key">The key of the value to get.</param>
    ''' <returns>The value associated with the specified key.</returns>
    Public Function [Get](Of T)(key As String) As T Implements ICacheManager.Get
        Return DirectCast(Cache(key), T)
    End Function

    ''' <summary>
    ''' Adds the specified key and object to the cache.
    ''' </summary>
    ''' <param name="key">key</param>
    ''' <param name="data">Data</param>
    ''' <param name="cacheTime">Cache time</param>
    Public Sub [Set](key As String, data As Object, cacheTime As Integer) Implements ICacheManager.Set
        If data Is Nothing Then
            Return
        End If

        Dim policy As New CacheItemPolicy()
        policy.AbsoluteExpiration = DateTime.Now + TimeSpan.FromMinutes(cacheTime)
        Cache.Set(New CacheItem(key, data), policy)
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the value associated with the specified key is cached
    ''' </summary>
    ''' <param name="key">key</param>
    ''' <returns>Result</returns>
    Public Function IsSet(key As String) As Boolean Implements ICacheManager.IsSet
        Return (Cache.Contains(key))
    End Function

    ''' <summary>
    ''' Removes the value with the specified key from the cache
    ''' </summary>
    ''' <param name="key">/key</param>
    Public Sub Remove(key As String) Implements ICacheManager.Remove
        Cache.Remove(key)
    End Sub

    ''' <summary>
    ''' Removes items by pattern
    ''' </summary>
    ''' <param name="pattern">pattern</param>
    Public Sub RemoveByPattern(pattern As String) Implements ICacheManager.RemoveByPattern
        Dim regex As New Regex(pattern, RegexOptions.Singleline Or RegexOptions.Compiled Or RegexOptions.IgnoreCase)

        Dim keysToRemove As New List(Of String)()

        For Each item As KeyValuePair(Of String, Object) In Cache
            If regex.IsMatch(item.Key) Then
                keysToRemove.Add(item.Key)
            End If
        Next

        For Each key As String In keysToRemove
            Remove(key)
        Next
    End Sub

    ''' <summary>
    ''' Clear all cache data
    ''' </summary>
    Public Sub Clear() Implements ICacheManager.Clear
        For Each item As KeyValuePair(Of String, Object) In Cache
            Remove(item.Key)
        Next
    End Sub

    ''' <summary>
    ''' Gets the current cache being accessed
    ''' </summary>
    Protected ReadOnly Property Cache() As ObjectCache
        Get
            Return MemoryCache.[Default]
        End Get
    End Property
End Class
