Imports OM.OMSockets

Namespace OMCommon
''' <summary>The connections that are not logged in yet, by AnonymousConnectionId.</summary>
Public NotInheritable Class AnonymousConnections

    Private Shared ReadOnly _list As New SafeDictionary(Of Integer, OMConnection)
    Private Shared _lastId As Integer

    ''' <summary>Gives c a new AnonymousConnectionId and keeps it.</summary>
    Public Shared Sub Add(c As OMConnection)
        c.AnonymousConnectionId = Threading.Interlocked.Increment(_lastId)
        _list.Add(c.AnonymousConnectionId, c)
    End Sub

    Public Shared Sub Remove(id As Integer)
        _list.Remove(id)
    End Sub

End Class
End Namespace
