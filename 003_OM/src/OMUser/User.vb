Imports System.Net.Sockets
Imports OM.OMCommon
Imports OM.OMSockets
Namespace OMUser
    ''' <summary>
    ''' Base for a connected participant. Wraps an OMConnection whose traffic subclasses re-raise as
    ''' Received and Disconnected. Holds the reassembly buffer FileRouter uses, and keeps this
    ''' user's FileRouters keyed by file key.
    ''' </summary>
    Public MustInherit Class User
        Private mC_Id As Integer
        Private mL_Id As Integer
        Private mUser_Id As Integer
        Private _received As Byte()
        Private _pooling As Boolean
        Protected mFiles As SafeDictionary(Of String, FileRouter)
        Protected _userConnection As OMConnection
        ''' <summary>
        ''' Derived from whichever of L_Id or User_Id was last set to a positive value, or set
        ''' directly; FileRouter uses it as the receiver dictionary key.
        ''' </summary>
        Private _key As String
        Public Property C_Id As Integer
            Get
                Return mC_Id
            End Get
            Set(value As Integer)
                mC_Id = value
            End Set
        End Property
        Public Property L_Id As Integer
            Get
                Return mL_Id
            End Get
            Set(value As Integer)
                mL_Id = value
                ' Example: L_Id = 7 gives the key "L7"; zero or a negative value leaves the key
                ' unchanged.
                If mL_Id > 0 Then _key = "L" & mL_Id
            End Set
        End Property
        Public Property User_Id As Integer
            Get
                Return mUser_Id
            End Get
            Set(value As Integer)
                mUser_Id = value
                If mUser_Id > 0 Then _key = "K" & mUser_Id
            End Set
        End Property
        Public Property Key As String
            Get
                Return _key
            End Get
            Set(value As String)
                _key = value
            End Set
        End Property
        ''' <summary>
        ''' Any exception, including the Nothing connection left by CloseConnection, reads as not
        ''' connected.
        ''' </summary>
        Public Overridable ReadOnly Property isConnected As Boolean
            Get
                Try
                    Return _userConnection.isConnected()
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property
        Public Property Pooling As Boolean
            Get
                Return _pooling
            End Get
            Set(value As Boolean)
                _pooling = value
            End Set
        End Property
        ''' <summary>
        ''' Used by FileRouter's reassembly handlers, which append chunks here and clear it once a
        ''' packet is sent, so partial data survives between Received events.
        ''' </summary>
        Public Property ReceivedBuffer As Byte()
            Get
                Return _received
            End Get
            Set(value As Byte())
                _received = value
            End Set
        End Property
        Public Event Received(ByVal u As User, ByVal b As Byte())
        Public Event Disconnected(ByVal u As User, ByVal e As EventArgs)
        ''' <summary>
        ''' Subscribes the subclass handlers; calling this again with another connection leaves the
        ''' earlier subscriptions in place.
        ''' </summary>
        Public Sub setConnection(ByVal c As OMConnection)
            _userConnection = c
            AddHandler _userConnection.Received, AddressOf OnReceived
            AddHandler _userConnection.Disconnected, AddressOf onDisconnected
        End Sub
        Protected MustOverride Sub OnReceived(ByVal s As OMConnection, ByVal b As Byte())
        Protected MustOverride Sub onDisconnected(ByVal s As OMConnection, ByVal e As EventArgs)
        ''' <summary>
        ''' An existing router with the same key is first closed without its CLOSED callback, then
        ''' removed. The new router's Closed event is wired to RemoveFileSendQueue, so it removes
        ''' itself once closed.
        ''' </summary>
        Public Sub AddFileSendQueue(ByVal fr As FileRouter)
            If mFiles Is Nothing Then mFiles = New SafeDictionary(Of String, FileRouter)
            Try
                If mFiles.ContainsKey(fr.FileKey) Then
                    Try
                        Dim oldRouter As FileRouter = mFiles(fr.FileKey)
                        If Not oldRouter Is Nothing Then
                            oldRouter.CloseTransfer(False)
                        End If
                    Catch ex As Exception

                    Finally
                        mFiles.Remove(fr.FileKey)
                    End Try
                End If
                AddHandler fr.Closed, AddressOf RemoveFileSendQueue
                mFiles.Add(fr.FileKey, fr)
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Serves both as the Closed handler and as a direct call. When called directly, closing
        ''' the router raises Closed, and the nested call closes again, which the guard turns into a
        ''' no-op. It then removes the key before the outer call continues.
        ''' </summary>
        Public Sub RemoveFileSendQueue(ByVal fileKey As String)
            Try
                If mFiles.ContainsKey(fileKey) Then
                    Dim fr As FileRouter = mFiles(fileKey)
                    If Not fr Is Nothing Then
                        fr.CloseTransfer(False)
                        fr = Nothing
                    End If
                    mFiles.Remove(fileKey)
                End If
            Catch ex As Exception

            End Try
        End Sub
        Public Function GetFileRouter(ByVal fileKey As String) As FileRouter
            If Not mFiles Is Nothing AndAlso mFiles.ContainsKey(fileKey) Then Return mFiles(fileKey)
            Return Nothing
        End Function
        ''' <summary>
        ''' Each router is closed without its CLOSED callback; the Clear in the Finally block
        ''' empties the map even if a close throws.
        ''' </summary>
        Public Sub ClearFileSendQueue()
            If mFiles Is Nothing Then Return
            Try
                For Each fr As FileRouter In mFiles.Values
                    fr.CloseTransfer(False)
                    fr = Nothing
                Next
            Catch ex As Exception

            Finally
                mFiles.Clear()
            End Try

        End Sub
        ''' <summary>
        ''' Passed straight to the connection, so it throws once CloseConnection has set the
        ''' connection to Nothing.
        ''' </summary>
        Public Function ExtendTimeOut(Optional SendFreetoLs As Boolean = False) As Boolean
            Return _userConnection.ExtendTimeOut(SendFreetoLs)
        End Function
        ''' <summary>
        ''' Closes and unhooks the connection, drops it, then runs Dispose. Because the connection
        ''' is already Nothing, Dispose skips its unhook step and only closes the file routers.
        ''' Errors are swallowed.
        ''' </summary>
        Public Overridable Sub CloseConnection()
            Try
                _userConnection.CloseConnection()
                RemoveHandler _userConnection.Received, AddressOf OnReceived
                RemoveHandler _userConnection.Disconnected, AddressOf onDisconnected
                _userConnection = Nothing
                Me.Dispose()
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Only the declaring class can raise its events, so subclasses raise Received and
        ''' Disconnected through these two methods.
        ''' </summary>
        Protected Sub RaiseEvent_Received(ByVal s As User, ByVal b As Byte())
            RaiseEvent Received(s, b)
        End Sub
        Protected Sub RaiseEvent_Disconnected(ByVal s As User, ByVal e As EventArgs)
            RaiseEvent Disconnected(s, e)
        End Sub
        ''' <summary>
        ''' Marks the connection unauthenticated, unhooks it, and closes every router this user
        ''' holds without CLOSED callbacks. mFiles is left as Nothing, and AddFileSendQueue
        ''' recreates it on next use.
        ''' </summary>
        Public Overridable Sub Dispose()
            Try
                If Not _userConnection Is Nothing Then
                    _userConnection.Authenticated = False
                    RemoveHandler _userConnection.Received, AddressOf OnReceived
                    RemoveHandler _userConnection.Disconnected, AddressOf onDisconnected
                End If
                Console.WriteLine(String.Format("Dispose: {0}", mUser_Id))
                Me.ClearFileSendQueue()
                mFiles = Nothing
            Catch ex As Exception

            End Try

        End Sub
        Public MustOverride Sub Send(ByVal b As Byte())
    End Class
End Namespace
