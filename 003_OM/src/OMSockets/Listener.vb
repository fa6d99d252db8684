Imports System.Net

Namespace OMSockets
''' <summary>Accepts clients on an end point and hands their data to processAnonymousData until they log in.</summary>
Public MustInherit Class Listener

    ''' <summary>Returns False for a client that must be refused.</summary>
    Public Delegate Function ValidateDeligate(ep As IPEndPoint) As Boolean

    Public MustOverride Sub StartListen(ipEndPt As IPEndPoint, processAnonymousData As OMConnection.ProcessAnonymousDataDeligate, Optional v As ValidateDeligate = Nothing, Optional ForWeb As Boolean = False)
    Public MustOverride Sub EndListen()

End Class
End Namespace
