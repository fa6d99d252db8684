''' <summary>
''' Wraps a LinkServerPro.WebActionClient built from ProxyHelper's binding and endpoint, and
''' forwards each call to it. The constructor also asks the client for the link server ID and stores
''' it in LINKSERVERID. Process and ProcessMessage pass on a Message's key, flag, destination and
''' data. The ChangeUser overloads narrow into the array form.
''' </summary>
Friend Class LSProService

    Dim _lsProAction As LinkServerPro.WebActionClient


    Sub New()
        _lsProAction = New LinkServerPro.WebActionClient(ProxyHelper.GetBinding(), ProxyHelper.GetEndpoint())
        Try
            If _lsProAction IsNot Nothing Then
                ' If this call throws, LINKSERVERID keeps its earlier value and construction still
                ' completes.
                LINKSERVERID = _lsProAction.GetLinkserverID()
            End If
        Catch ex As Exception
            'Silence
        End Try
    End Sub

    Public Function Process(ByVal m As Message) As String
        Return _lsProAction.Process(m.key, m.flag, m.destination, m.data)
    End Function

    Public Sub ProcessMessage(ByVal m As Message)
        _lsProAction.ProcessMessage(m.key, m.flag, m.destination, m.data)
    End Sub

    Public Function ValidatePluginToken(ByVal pluginToken As String, ByRef userKey As String, ByRef accessToken As String) As Boolean
        Return _lsProAction.ValidatePluginToken(pluginToken, userKey, accessToken)
    End Function

    Public Function GetCompanyname() As String
        Return _lsProAction.GetCompanyName()
    End Function

    Public Sub ChangeUser()
        Try
            ' The no-argument form sends UserState.Other for user ID 0 as a one-element array.
            ChangeUser(LinkServerPro.UserState.Other, 0)
        Catch
        End Try

    End Sub

    Public Sub ChangeUser(ByVal userState As LinkServerPro.UserState, ByVal userID As Integer)
        Try
            ChangeUser(userState, New Integer() {userID})
        Catch
        End Try
    End Sub

    Public Sub ChangeUser(ByVal userState As LinkServerPro.UserState, ByVal aUserID As Integer())
        Try
            ' Any exception from the client is discarded here, so callers get no failure signal.
            _lsProAction.ChangeUser(userState, aUserID)
        Catch
        End Try
    End Sub

End Class
