' Stand-in for the link server's web-action service: LinkServerPro.IWebAction at the address that ProxyHelper names
' (http://localhost:8012/LinkServer/service/), which the OM library (LSPro) calls. A Mono WCF ServiceHost with the
' binding that ProxyHelper builds. It keeps a session for each user who logs in through it, keeps the packets sent to
' each destination (Messages/<destination>.txt beside ls.cfg), works on the database of the ls.cfg in its working
' directory and prints one line per request. Members that LSPro never calls answer that they are not supported.

''' <summary>
''' The program's setting of the database initializer: the database and its tables are made on first use.
''' </summary>
Class DatabaseSetup
    Implements OM.IDatabaseInitializer

    Public Sub SetDatabaseInitializer() Implements OM.IDatabaseInitializer.SetDatabaseInitializer
        Data.Entity.Database.SetInitializer(New AfterCreateDatabaseIfNotExists(Of OMLSEntities))
        Using db As New OMLSEntities
            db.Database.Initialize(False)
        End Using
    End Sub
End Class

Class Session
    Public UserID As Integer
    Public Token, DisplayName, GenderCode, GroupName As String
    Public Status As String = "O"
    Public Personal As String = ""
End Class

Module Program
    Friend ServerID As Long
    Friend Sessions As New Dictionary(Of Integer, Session)

    Sub Main()
        Dim setup As OM.IDatabaseInitializer = New DatabaseSetup
        setup.SetDatabaseInitializer()
        ServerID = CLng(Val(ConfigOpt.GetOption("LinkServerID", "1")))
        modCommon.LINKSERVERID = ServerID
        Dim host As New ServiceHost(GetType(WebActionService))
        host.AddServiceEndpoint(GetType(IWebAction), ProxyHelper.GetBinding(), ProxyHelper.GetEndpoint().Uri)
        host.Open()
        Console.WriteLine("LinkServerService {0} listening at {1}, ls.cfg in {2}", ServerID, ProxyHelper.GetEndpoint().Uri, modCommon.CURDIRPATH)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Public Class WebActionService
    Implements IWebAction

    Public Function GetLinkserverID() As Long Implements IWebAction.GetLinkserverID
        Console.WriteLine("GetLinkserverID: {0}", ServerID)
        Return ServerID
    End Function

    Public Function GetCompanyName() As String Implements IWebAction.GetCompanyName
        Dim name = DecryptStr(ConfigOpt.GetOption("CompanyName", ""), "OM")
        Console.WriteLine("GetCompanyName: {0}", name)
        Return name
    End Function

    Public Function Process(key As String, flag As UShort, dest As String, data As String) As String Implements IWebAction.Process
        Dim answer As String
        SyncLock Sessions
            Select Case flag
                Case Commands.CommandList.SendLogin : answer = SendLogin(data.Split("^"c))
                Case ServicePackage.GetSystemUsers : answer = String.Join(vbLf, Lines())
                Case Commands.LS_MODE.GetOnlineUsers
                    Dim page = data.Split("^"c)
                    answer = String.Join(vbLf, Lines().Skip((CInt(page(0)) - 1) * CInt(page(1))).Take(CInt(page(1))))
                Case Commands.LS_MODE.GetOnlineUserCount : answer = Sessions.Count.ToString()
                Case Commands.LS_MODE.Logout : answer = Logout(key)
                Case Else : answer = "Not supported"
            End Select
        End SyncLock
        Console.WriteLine("Process {0}: {1}", flag, answer.Replace(vbLf, " | "))
        Return answer
    End Function

    ''' <summary>
    ''' The login packet: Data13 user name, Data14 password (escaped by ReplaceData). Answers
    ''' token^serverID_userID^user name^display name^group^gender, or "0".
    ''' </summary>
    Private Function SendLogin(f As String()) As String
        Dim userName = f(12).Replace(">Z>", "^").Replace(">H>", ";")
        Dim login = LSPro.ValidateUser(userName, f(13).Replace(">Z>", "^").Replace(">H>", ";"))
        If login.Status <> LoginStatus.Success Then Return "0"
        Dim userID = CInt(MobiFunc.Decrypt(login.UserKey, "KEY_SECRET_PLACEHOLDER").Split("_"c)(1))
        Dim s As New Session With {.UserID = userID, .DisplayName = login.DisplayName, .GroupName = login.GroupName,
            .GenderCode = If(login.Gender = Gender.Female, "F", "M"),
            .Token = MobiFunc.Encrypt(String.Format("OM^{0}^{1}^{2}^0", ServerID, userID, Now.ToString("hhmmss")), "TOKEN_SECRET_PLACEHOLDER")}
        Sessions(userID) = s
        SaveStatus(userID, "Online", True)
        Return String.Join("^", s.Token, ServerID & "_" & userID, userName, s.DisplayName, s.GroupName, s.GenderCode)
    End Function

    Private Function Logout(token As String) As String
        Dim s = Sessions.Values.FirstOrDefault(Function(x) x.Token = token)
        If s Is Nothing Then Return "0"
        Sessions.Remove(s.UserID)
        SaveStatus(s.UserID, "Offline", False)
        Return "1"
    End Function

    ''' <summary>One line per user with a session: serverID_userID^display name^gender^group^status^personal status.</summary>
    Private Function Lines() As IEnumerable(Of String)
        Return Sessions.Values.OrderBy(Function(s) s.DisplayName).Select(Function(s) String.Join("^", ServerID & "_" & s.UserID, s.DisplayName, s.GenderCode, s.GroupName, s.Status, s.Personal)).ToArray()
    End Function

    Private Sub SaveStatus(userID As Integer, status As String, Optional online As Boolean? = Nothing)
        Using db As New OMLSEntities
            If online.HasValue Then db.om_user_master.Find(userID).is_online = online
            db.AddToom_user_status(New om_user_status With {.user_id = userID, .status = status, .status_date = Now})
            db.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Keeps the packet for its destination; a status change (command 6: sender^status, or sender^text^C) also
    ''' changes the sender's session.
    ''' </summary>
    Public Function ProcessMessage(key As String, flag As UShort, dest As String, data As String) As String Implements IWebAction.ProcessMessage
        Console.WriteLine("ProcessMessage flag {0} to '{1}': {2}", flag, dest, data)
        Dim f = data.TrimEnd(";"c).Split("^"c)
        SyncLock Sessions
            Dim file = Path.Combine(modCommon.CURDIRPATH, "Messages", If(String.IsNullOrEmpty(dest), "LinkServer", dest) & ".txt")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            IO.File.AppendAllText(file, flag & " " & data & vbLf)
            Dim s As Session = Nothing
            If data.StartsWith(ChrW(6)) AndAlso Sessions.TryGetValue(CInt(Val(f(0).Split("_"c)(1))), s) Then
                If f.Length > 2 AndAlso f(2) = "C" Then
                    s.Personal = f(1)
                Else
                    s.Status = If(f(1) = "", "O", f(1))
                    Dim i = "IMLBSE".IndexOf(s.Status)
                    SaveStatus(s.UserID, If(i < 0, "Online", {"Idle", "Meeting", "Lunch", "Busy", "Away", "Mobile"}(i)))
                End If
            End If
        End SyncLock
        Return ""
    End Function

    Public Sub ChangeUser(uState As UserState, userID() As Integer) Implements IWebAction.ChangeUser
        Console.WriteLine("ChangeUser {0}: {1}", uState, String.Join(",", userID))
    End Sub

    Public Function ProcessB(key As String, flag As UShort, dest As String, data() As Byte) As String Implements IWebAction.ProcessB
        Throw New NotSupportedException("ProcessB is not supported by the stand-in")
    End Function

    Public Function Refresh(key As String, data As String, details As String) As Boolean Implements IWebAction.Refresh
        Throw New NotSupportedException("Refresh is not supported by the stand-in")
    End Function

    Public Function CSStatus(key As String, flag As String, data As String) As String Implements IWebAction.CSStatus
        Throw New NotSupportedException("CSStatus is not supported by the stand-in")
    End Function

    Public Function ValidatePluginToken(pluginToken As String, ByRef userkey As String, ByRef accessToken As String) As Boolean Implements IWebAction.ValidatePluginToken
        Throw New NotSupportedException("ValidatePluginToken is not supported by the stand-in")
    End Function

    Public Sub RefreshClusterLinkserver(clusterLinkserverID As Integer, linkserverUniqueID As Integer, cLinkserverState As ClusterLinkserverState) Implements IWebAction.RefreshClusterLinkserver
        Throw New NotSupportedException("RefreshClusterLinkserver is not supported by the stand-in")
    End Sub
End Class
