Module CacheExtensions
    ''' <summary>
    ''' Get a cached item. If it's not in the cache yet, then load and cache it
    ''' </summary>
    ''' <typeparam name="T">Type of cached item</typeparam>
    ''' <param name="cacheManager">Cache manager</param>
    ''' <param name="key">Cache key</param>
    ''' <param name="acquire">Function to load item if it's not in the cache yet</param>
    ''' <returns>Cached item</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function [Get](Of T)(cacheManager As ICacheManager, key As String, acquire As Func(Of T)) As T
        Return [Get](Of T)(cacheManager, key, 60, acquire)
    End Function

    ''' <summary>
    ''' Get a cached item. If it's not in the cache yet, then load and cache it
    ''' </summary>
    ''' <typeparam name="T">Type of cached item</typeparam>
    ''' <param name="cacheManager">Cache manager</param>
    ''' <param name="key">Cache key</param>
    ''' <param name="cacheTime">Cache time in minutes</param>
    ''' <param name="acquire">Function to load item if it's not in the cache yet</param>
    ''' <returns>Cached item</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function [Get](Of T)(cacheManager As ICacheManager, key As String, cacheTime As Integer, acquire As Func(Of T)) As T
        If cacheManager.IsSet(key) Then
            Return cacheManager.[Get](Of T)(key)
        End If

        Dim result As T = acquire()
        cacheManager.[Set](key, result, cacheTime)
        Return result
    End Function
End Module
