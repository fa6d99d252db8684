' Accepts TCP connections on an IPv4 endpoint and wraps each accepted socket in a WinSocket that
' shares this listener's buffer pool and anonymous-data handler. StartListen stores the handlers,
' closes any earlier listening socket, binds, and starts one asynchronous accept. Each accept
' callback finishes its accept and starts the next one, so one accept stays pending. Non-web
' connections are first checked by the optional validator and then kept in AnonymousConnections
' until they authenticate. EndListen closes the socket and sets a flag, so the accept that then
' fails returns quietly instead of logging and accepting again.
Imports System.Net
Imports System.Net.Sockets
Imports OM.OMCommon
Imports OM.BufferManagement

Namespace OMSockets
Public Class WinListener
    Inherits Listener


    ''' <summary>
    ''' The listening socket; Nothing while not listening, and replaced on each StartListen.
    ''' </summary>
    Private _socket As Socket

    Private _processAnonymousData As OMConnection.ProcessAnonymousDataDeligate
    ''' <summary>
    ''' Fixes which accept callback runs for this listen; web connections are neither validated nor
    ''' added to AnonymousConnections.
    ''' </summary>
    Private _forWeb As Boolean = False
    ''' <summary>
    ''' Optional; when Nothing, every connection is accepted.
    ''' </summary>
    Private _validate As Listener.ValidateDeligate

    Private _ipEndPt As IPEndPoint

    ''' <summary>
    ''' Created anew on each StartListen and handed to every WinSocket accepted, which take their
    ''' 1024-byte receive buffers from it.
    ''' </summary>
    Private _pool As BufferPool

    Public Overrides Sub StartListen(ipEndPt As IPEndPoint, processAnonymousData As OMConnection.ProcessAnonymousDataDeligate, Optional v As Listener.ValidateDeligate = Nothing, Optional ForWeb As Boolean = False)

        Dim exceptMessage As String = String.Empty

        Try
            _ipEndPt = ipEndPt

            _processAnonymousData = processAnonymousData
            _validate = v
            _forWeb = ForWeb

            ' A repeated StartListen first closes the old socket; EndListen sets _selfStop, so the
            ' old socket's pending accept, which fails on close, is dropped quietly.
            If (Not _socket Is Nothing) Then Call EndListen()

            _pool = New BufferPool(1024 * 1024, 1, 1)

            _socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

            _socket.Bind(ipEndPt)
            ' Up to 50 connections can wait in the system queue between accepts.
            _socket.Listen(50)

            If (Not _forWeb) Then
                _socket.BeginAccept(AddressOf WinSocketClientConnect, _socket)
            Else
                _socket.BeginAccept(AddressOf WinSocketWebClientConnect, _socket)
            End If

        Catch e As Exception
            ' Errors are logged, not rethrown, so the caller cannot tell from the call itself that
            ' listening failed.
            exceptMessage = e.Message
            If (Not e.InnerException Is Nothing) Then exceptMessage = exceptMessage & vbNewLine & e.InnerException.ToString
            If (Not e.StackTrace Is Nothing) Then exceptMessage = exceptMessage & vbNewLine & e.StackTrace.ToString
            AppendFile("*** Error on StartListen: " & exceptMessage)
        End Try

    End Sub

    ''' <summary>
    ''' Set by EndListen and cleared by the first accept callback that fails after it, so the
    ''' failure caused by closing is neither logged nor followed by a new accept.
    ''' </summary>
    Private _selfStop As Boolean

    Private Sub WinSocketClientConnect(ar As IAsyncResult)

        Dim exceptMessage As String = String.Empty

        Dim sock As WinSocket = Nothing
        Dim accepting As Boolean = False

        Try

            ' Constructing the WinSocket already starts its first receive.
            sock = New WinSocket(_socket.EndAccept(ar), _processAnonymousData, _pool)

            ' Accepting restarts before validation, so a slow validator or the wait of up to 2 s
            ' for a blocked client does not hold up other clients.
            _socket.BeginAccept(AddressOf WinSocketClientConnect, _socket)
            accepting = True

            If (Not _validate Is Nothing) Then

                ' The validator judges only the remote endpoint; False blocks the connection.
                If (Not _validate(sock.RemoteEndPoint) = True) Then

                    Try
                        AppendFile("*** Err:101 - Connection Blocked")
                        sock.Send(SUPack(5, Convert.ToChar(&H10) & "Err:101 - Connection Blocked;"))
                    Catch exVal As Exception
                        AppendFile("*** Error in validate connection: " & exVal.Message)
                    End Try

                    ' Sends are asynchronous (under Mono they start later), so the close waits up to 2 s for the message to go out.
                    Dim waitUntil As Date = Now.AddSeconds(2)
                    Do While sock.WriteQueueCount() > 0 AndAlso Now < waitUntil : Threading.Thread.Sleep(10) : Loop
                    Try
                        sock.CloseConnection()
                    Catch exClose As Exception
                        AppendFile("*** Error closing blocked connection: " & exClose.Message)
                    End Try

                    Exit Sub

                End If

            End If

            Try
                ' The connection stays registered until it authenticates; an unauthenticated
                ' CloseConnection removes it again.
                AnonymousConnections.Add(sock)
            Catch e As Exception
                AppendFile("*** Error on AnonymousConnections Add: " & e.Message)
            End Try

        Catch e As Exception

            If (_selfStop) Then
                _selfStop = False
                Exit Sub
            End If

            exceptMessage = e.Message

            'SocketException.ErrorCode property

            If (e.GetType.Equals(GetType(SocketException))) Then
                AppendFile("Its SocketException")
                exceptMessage = exceptMessage & vbNewLine & String.Format("ErrorCode: {0}", CType(e, SocketException).ErrorCode)
            Else
                AppendFile("Its not SocketException")
            End If

            If Not e.InnerException Is Nothing Then exceptMessage = exceptMessage & vbNewLine & e.InnerException.ToString
            If Not e.StackTrace Is Nothing Then exceptMessage = exceptMessage & vbNewLine & e.StackTrace.ToString

            AppendFile(String.Format("*** Error on WinSocketClientConnect: {0}", exceptMessage))

            Try

                If (Not sock Is Nothing) Then
                    AppendFile("Connection isnot nothing")
                    If (Not sock.RemoteEndPoint Is Nothing) Then
                        If (Not sock.RemoteEndPoint.Address Is Nothing) Then
                            AppendFile("ConnectionIP: " & sock.RemoteEndPoint.Address.ToString)
                        End If
                    End If
                    sock.CloseConnection()
                    AppendFile("Connection is closed")
                End If

                ' Accepting restarts after a failure that came before it was restarted above, so one
                ' bad connection does not stop the listener and no second accept is started.
                If (Not accepting) Then
                    _socket.BeginAccept(AddressOf WinSocketClientConnect, _socket)
                    AppendFile("Socket Re-BeginAccept")
                End If

            Catch e2 As Exception
                AppendFile("*** Error on WinSocketClientConnect2: " & e2.Message)
            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Web connections get no validation or registration; apart from a self-stop, accepting
    ''' restarts whether or not this accept failed.
    ''' </summary>
    Private Sub WinSocketWebClientConnect(ar As IAsyncResult)

        Try
            Dim sock As WinSocket = New WinSocket(_socket.EndAccept(ar), _processAnonymousData, _pool)

        Catch e As Exception
            If (_selfStop) Then
                _selfStop = False
                Exit Sub
            End If
            AppendFile("*** Error on WinSocketWebClientConnect: " & e.Message)
        End Try

        _socket.BeginAccept(AddressOf WinSocketWebClientConnect, _socket)

    End Sub

    Public Overrides Sub EndListen()

        Try

            If (_socket Is Nothing) Then Exit Sub

            ' Set before Close, because closing completes the pending accept and its EndAccept
            ' then throws in the callback.
            _selfStop = True

            _socket.Close()
            _socket = Nothing

        Catch e As Exception
            AppendFile("*** Error on EndListen: " & e.Message)
        End Try

    End Sub

End Class
End Namespace
