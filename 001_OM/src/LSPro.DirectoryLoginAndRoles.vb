Imports System
Imports System.Net.Mail
Imports System.Data.SqlClient

Partial Public Class LSPro

    ''' <summary>
    ''' Tries each semicolon-separated host from the LDAPHOSTNAME option in turn. For one host it
    ''' binds over the LDAP scheme first, then the GC scheme, through several path and login layouts
    ''' until one bind succeeds or the server rejects the credentials. It then looks the account up
    ''' by SAMAccountName. With isNewUser it builds a local User, and a group from the department
    ''' attribute, and creates it. Otherwise it stores the given password on the existing local
    ''' user.
    ''' </summary>
    Private Shared Function ValidateActiveDirectory(userName As String, password As String, isNewUser As Boolean) As Boolean
        Try
            ' A missing or empty option returns False before any directory is contacted.
            Dim adList = ConfigOpt.GetOption("LDAPHOSTNAME", "")
            If (String.IsNullOrEmpty(adList)) Then Return False

            Dim adArray As String() = Split(adList, ";")
            For Each item As String In adArray
                item = item.Trim()
                Dim domainName As String = String.Empty
                ' Splits the host name on dots. For example "dc1.example.com" gives {"dc1",
                ' "example", "com"}, which the index loop below turns into DC= components.
                Dim domainArray As String() = Split(item, ".")
                Dim count As Short = 0
                Dim ldapPath As String = String.Empty
                Dim Login As String = userName
                ' Declared outside the attempt loops. After a successful bind it still holds the
                ' bound entry, which the searcher below runs against.
                Dim ldapConnection As DirectoryServices.DirectoryEntry = Nothing
                Dim searcher As DirectoryServices.DirectorySearcher = Nothing
                Dim ldapProt As String = String.Empty
                Dim authen As Boolean = False
                Dim logonFailed As Boolean = False
                Dim adUser As User = Nothing
                Dim port As Short
                'Auth: Connection
                For port = 1 To 2
                    If port = 1 Then 'LDAP
                        ldapProt = "LDAP"
                    Else ' AD
                        ldapProt = "GC"
                    End If

                    ' Index -2 and -1 are special layouts and use every label. From 0 upward the
                    ' DN starts at that label. With "dc1.example.com", index 0 gives
                    ' "DC=dc1,DC=example,DC=com" and index 1 gives "DC=example,DC=com".
                    For index As Short = -2 To domainArray.Length() - 1
                        count = 0
                        domainName = String.Empty
                        For Each part As String In domainArray
                            If (count >= index) Then
                                If (domainArray(domainArray.Length() - 1).Equals(part)) Then
                                    domainName = domainName & "DC=" & part
                                Else
                                    domainName = domainName & "DC=" & part & ","
                                End If
                            End If
                            count += 1
                        Next
                        ' Three variants per layout: the bare base, the base under cn=Users, and
                        ' the bare base with the login rewritten as a distinguished name under
                        ' CN=Users,DC=local.
                        For i = 1 To 3
                            ' Reset on every attempt because variant 3 overwrites Login with a DN.
                            Login = userName
                            Select Case index
                                Case -2 'Domain
                                    If (i = 1) Then
                                        'LDAP://ldap.forumsys.com
                                        ldapPath = String.Format("{0}://{1}", ldapProt, item)
                                    ElseIf i = 2 Then
                                        'LDAP://ldap.forumsys.com/cn=Users
                                        ldapPath = String.Format("{0}://{1}/cn=Users", ldapProt, item)
                                    ElseIf i = 3 Then
                                        'CN=administrator,CN=Users,DC=local
                                        ldapPath = String.Format("{0}://{1}", ldapProt, item)
                                        Login = String.Format("CN={0},CN=Users,DC=local", userName)
                                    End If
                                Case -1
                                    If (i = 1) Then
                                        'LDAP://dc=example,dc=com
                                        ldapPath = String.Format("{0}://{1}", ldapProt, domainName)
                                    ElseIf i = 2 Then
                                        'LDAP://cn=Users,dc=example,dc=com
                                        ldapPath = String.Format("{0}://cn=Users,{1}", ldapProt, domainName)
                                    ElseIf i = 3 Then
                                        'CN=administrator,CN=Users,DC=local
                                        ldapPath = String.Format("{0}://{1}", ldapProt, domainName)
                                        Login = String.Format("CN={0},CN=Users,DC=local", userName)
                                    End If
                                Case Else 'Misc
                                    If (i = 1) Then
                                        'LDAP://ldap.forumsys.com/dc=example,dc=com
                                        ldapPath = String.Format("{0}://{1}/{2}", ldapProt, item, domainName)
                                    ElseIf i = 2 Then
                                        'LDAP://ldap.forumsys.com/cn=Users,dc=example,dc=com
                                        ldapPath = String.Format("{0}://{1}/cn=Users,{2}", ldapProt, item, domainName)
                                    ElseIf i = 3 Then
                                        'CN=administrator,CN=Users,DC=local,dc=example,dc=com
                                        ldapPath = String.Format("{0}://{1}", ldapProt, item)
                                        Login = String.Format("CN={0},CN=Users,DC=local,{1}", userName, domainName)
                                    End If
                            End Select

                            ' Constructing the entry does not contact the server. RefreshCache
                            ' forces the bind, so it is the call that succeeds or throws for this
                            ' path and login.
                            ldapConnection = New DirectoryServices.DirectoryEntry(ldapPath, Login, password, DirectoryServices.AuthenticationTypes.Secure)
                            Try
                                ldapConnection.RefreshCache()
                                ' Leaving here skips the Dispose in the Catch, so the bound entry
                                ' stays open for the search. The checks after the loops then
                                ' cascade out of the index and protocol loops.
                                authen = True
                                Exit For
                            Catch ex As Exception
                                Console.WriteLine(String.Format("*** Error in ValidateAD: {0} - {1}", ldapPath, ex.Message))
                                ldapConnection.Dispose()
                                ' "Logon failure:" means the server answered and rejected the
                                ' credentials, so no further layouts are tried for this host. Any
                                ' other error just moves on to the next combination.
                                If InStr(ex.Message, "Logon failure:") > 0 Then
                                    logonFailed = True
                                    Exit For
                                End If
                            End Try
                        Next
                        If authen Then Exit For
                        If logonFailed Then Exit For
                    Next
                    If authen Then Exit For
                    If logonFailed Then Exit For
                Next

                ' A host that never bound, including one that reported a logon failure, passes
                ' control to the next host. Only after every host has failed does the method
                ' return False.
                If Not authen Then Continue For

                searcher = New DirectoryServices.DirectorySearcher(ldapConnection)
                ' Escapes filter special characters, backslash first so the backslashes added by
                ' later replacements are not escaped again. "a*b" becomes "(SAMAccountName=a\2ab)"
                ' and Nothing becomes "(SAMAccountName=)".
                searcher.Filter = "(SAMAccountName=" & If(userName, "").Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00") & ")"
                searcher.PropertiesToLoad.Add("samaccountname")
                searcher.PropertiesToLoad.Add("displayname")
                searcher.PropertiesToLoad.Add("department") 'Group
                searcher.PropertiesToLoad.Add("mail")
                searcher.PropertiesToLoad.Add("mobile")
                searcher.PropertiesToLoad.Add("telephonenumber")
                searcher.PropertiesToLoad.Add("gender")
                searcher.PropertiesToLoad.Add("description")
                Dim result = searcher.FindOne()
                ' No account on the first host that bound returns False at once; later hosts are
                ' not searched.
                If result Is Nothing Then Return False

                If isNewUser Then
                    'Create
                    adUser = New User()
                    ' Male is kept when the attribute is missing or holds anything other than M,
                    ' MALE, F or FEMALE, compared case-insensitively.
                    Dim userGender = Gender.Male
                    If result.GetDirectoryEntry().Properties("gender").Value IsNot Nothing Then
                        Select Case result.GetDirectoryEntry().Properties("gender").Value.ToString().ToUpper()
                            Case "M", "MALE"
                                userGender = Gender.Male
                            Case "F", "FEMALE"
                                userGender = Gender.Female
                        End Select
                    End If
                    adUser.UserName = userName
                    adUser.DisplayName = result.GetDirectoryEntry().Properties("displayname").Value
                    adUser.Email = result.GetDirectoryEntry().Properties("mail").Value
                    adUser.Gender = userGender
                    adUser.IsManager = False
                    adUser.Phone = result.GetDirectoryEntry().Properties("telephonenumber").Value
                    ' The telephone number is preferred; the mobile number is used only when it is
                    ' empty.
                    If String.IsNullOrEmpty(adUser.Phone) Then
                        adUser.Phone = result.GetDirectoryEntry().Properties("mobile").Value
                    End If
                    adUser.Notes = result.GetDirectoryEntry().Properties("description").Value
                    adUser.GroupName = result.GetDirectoryEntry().Properties("department").Value
                    adUser.Password = password

                    ' An account with no display name shows its login name instead.
                    If Not String.IsNullOrEmpty(adUser.UserName) AndAlso String.IsNullOrEmpty(adUser.DisplayName) Then
                        adUser.DisplayName = adUser.UserName
                    End If

                    ' The department names a local group. GetGroupID matches names
                    ' case-insensitively and returns 0 on no match, in which case a new group with
                    ' filter type None is created. Exceptions from CreateGroup reach the outer
                    ' Catch and yield False.
                    If Not String.IsNullOrEmpty(adUser.GroupName) Then
                        Dim groupID = GetGroupID(adUser.GroupName)
                        Dim userGroup As Group = Nothing
                        If groupID > 0 Then
                            userGroup = GetGroup(groupID)
                        End If
                        If userGroup IsNot Nothing Then
                            adUser.GroupId = userGroup.GroupID
                        Else
                            userGroup = New Group()
                            userGroup.GroupID = 0
                            userGroup.GroupName = adUser.GroupName
                            userGroup.FilterGroupType = FilterGroupType.None
                            adUser.GroupId = CreateGroup(userGroup)
                        End If
                    End If

                    ' Success is judged only by CreateUser returning an object.
                    Dim createdUser = CreateUser(adUser, True)
                    Return createdUser IsNot Nothing
                Else
                    'Login
                    adUser = GetUser(userName)
                    ' If GetUser returns Nothing, reading UserKey throws and the outer Catch
                    ' returns False.
                    Return ChangePassword(adUser.UserKey, password)
                End If
                Return True
            Next
            Return False
        Catch ex As Exception
            ' Any failure, including bind-unrelated errors from user or group creation, becomes
            ' False with nothing logged.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Matches the exact login name and the hashed password against om_user_master. It returns
    ''' Nothing when no row matches.
    ''' </summary>
    Private Shared Function FindUser(userName As String, password As String) As User
        ' The stored password column must hold the same hyphenated hex form that Md5AddSecret
        ' produces, or no row can match.
        password = Md5AddSecret(password)
        Dim foundUser As User = Nothing
        Using db = New OMLSEntities
            foundUser = (From u In db.om_user_master
                    Where u.login_name = userName AndAlso u.password = password
                    Select New User With {.UserID = u.user_id, .DisplayName = u.display_name, .GroupId = u.group_id, .GenderName = u.gender, .UserName = u.login_name, .Password = u.password, .RoleName = u.role, .CreatedDate = u.created_date}).FirstOrDefault()
            If foundUser IsNot Nothing Then AssignGenderAndRole(foundUser)
        End Using
        Return foundUser
    End Function

    ''' <summary>
    ''' IsAdminOrManagerUser
    ''' </summary>
    ''' <param name="accessToken"></param>
    Private Shared Function IsAdminOrManagerUser(accessToken As String) As Boolean
        Dim userID As Integer
        ' userID is passed to a ByRef String parameter, so VB copies the token's user-id field
        ' back into it with conversion. A token carrying "42" sets userID to 42.
        If ValidateAccessToken(accessToken, userID) Then
            Using db As New OMLSEntities
                Try
                    ' Counts rows for this user whose role is "A" or "M".
                    Dim countUsers = db.om_user_master.Where(Function(u) u.user_id = userID AndAlso (u.role = "A" Or u.role = "M")).Count()
                    Return countUsers > 0
                Catch ex As Exception
                End Try
            End Using
        End If
        ' Returning Nothing from a Boolean function yields False. This line is reached for an
        ' invalid token and also after a swallowed query exception.
        Return Nothing
    End Function

    ''' <summary>
    ''' IsAdminUser
    ''' </summary>
    ''' <param name="accessToken"></param>
    Public Shared Function IsAdminUser(accessToken As String) As Boolean
        Dim userID As Integer
        If ValidateAccessToken(accessToken, userID) Then
            Using db As New OMLSEntities
                Try
                    ' Only role "A" counts here.
                    Dim countUsers = db.om_user_master.Where(Function(u) u.user_id = userID AndAlso u.role = "A").Count()
                    Return countUsers > 0
                Catch ex As Exception
                End Try
            End Using
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' IsManagerUser
    ''' </summary>
    ''' <param name="accessToken"></param>
    Public Shared Function IsManagerUser(accessToken As String) As Boolean
        Dim userID As Integer
        If ValidateAccessToken(accessToken, userID) Then
            Using db As New OMLSEntities
                Try
                    ' Only role "M" counts here.
                    Dim countUsers = db.om_user_master.Where(Function(u) u.user_id = userID AndAlso u.role = "M").Count()
                    Return countUsers > 0
                Catch ex As Exception
                End Try
            End Using
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' IsAdminUser
    ''' </summary>
    ''' <param name="accessToken"></param>
    ''' <param name="userkey"></param>
    Public Shared Function IsAdminUser(accessToken As String, userkey As String) As Boolean
        Dim userID As Integer
        ' The user key decrypts to "<server>_<id>", as EncryptUserKey(Integer) builds it, so
        ' element 1 is the id: "3_42" gives 42. An empty result leaves userID at 0. A value
        ' without an underscore throws, and with no Try here that exception reaches the caller.
        Dim uid = DecrptUserKey(userkey)
        If (Not String.IsNullOrEmpty(uid)) Then userID = Val(uid.Split("_"c)(1))
        Dim tokenUserID As Integer
        ' The token's user must be the same user the key names.
        If ValidateAccessToken(accessToken, tokenUserID) AndAlso tokenUserID = userID Then
            Using db As New OMLSEntities
                Dim countUsers As Short = db.om_user_master.Where(Function(u) u.user_id = userID And u.role = "A").Count()
                Return countUsers > 0
            End Using
        End If
        Return Nothing
    End Function

    Public Shared Function GetCompanyName(accessToken As String) As String
        Try
            Dim chkToken = ""
            Dim isadmin As Boolean = False
            ' isadmin receives the connectedToLS flag from the token, not a role, and is not used
            ' afterwards.
            If Not (ValidateAccessToken(accessToken, chkToken, isadmin)) Then
                Return ""
            End If
            Return OLSPROSERVICE.GetCompanyname()
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Private Shared Function GetChatLogPath() As String
        ' Returns "" when the ChatLogPath option is not configured.
        Return ConfigOpt.GetOption("ChatLogPath", "")
    End Function

End Class
