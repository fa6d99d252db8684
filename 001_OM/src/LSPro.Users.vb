Imports System.Data.Entity

Imports OM.LinkServerPro

Partial Public Class LSPro
#Region "User"
    Shared Function GetAllUsers(ByVal accessToken As String) As User()
        Dim requester As Integer
        Dim msg As String = requester
        If ValidateAccessToken(accessToken, msg, False) = False Then Return Nothing
        requester = msg
        Dim requestUser As User = GetUser(requester)
        Dim dbSystemUsers As User()
        Using db As New OMLSEntities
            Dim u = From uu In db.om_user_master
                    Join g In db.om_group_master On uu.group_id Equals g.group_id
                    Where (uu.group_id > 0)
                    Select New User With
                           {
                               .UserID = uu.user_id,
                               .DisplayName = uu.display_name,
                               .GroupId = uu.group_id,
                               .GroupName = g.name, 'temp this time. Event two or more record
                               .UserName = uu.login_name,
                               .GenderName = uu.gender,
                               .Email = uu.email,
                               .Phone = uu.mobile_phone,
                               .TempFilterType = g.filter_type, 'temp. should run manual to update value
                               .RoleName = uu.role,
                               .CreatedDate = uu.created_date,
                               .ClusterLinkserverID = If(uu.cluster_linkserver_id.HasValue = True, uu.cluster_linkserver_id, 0)
                           }

            Dim ungroupedUsers = From uu In db.om_user_master
                           Where (uu.group_id = 0) 'Trường hợp admin có group_id = 0 nhưng cần lấy để nhắn tin thảo luận
                           Select New User With
                            {
                                .UserID = uu.user_id,
                                .DisplayName = uu.display_name,
                                .GroupId = uu.group_id,
                                .GroupName = "", 'temp this time. Event two or more record
                                .UserName = uu.login_name,
                                .GenderName = uu.gender,
                                .Email = uu.email,
                                .Phone = uu.mobile_phone,
                                .TempFilterType = "",
                                .RoleName = uu.role,
                                .CreatedDate = uu.created_date,
                                .ClusterLinkserverID = If(uu.cluster_linkserver_id.HasValue = True, uu.cluster_linkserver_id, 0)
                            }

            dbSystemUsers = u.Union(ungroupedUsers).OrderBy(Function(m) m.DisplayName).ToArray()

            GetAllUsers = GetFilterUsers(requestUser, dbSystemUsers)
        End Using
    End Function
    Shared Sub UpdateUser(ByVal accessToken As String, ByVal userKey As String, ByVal user As User)
        If IsAdminOrManagerUser(accessToken) = False Then
            Throw New LSProException("Invalid Authentication")
        Else
            UpdateUser(userKey, user)
        End If
    End Sub
    Shared Function ChangePassword(ByVal accessToken As String, ByVal userKey As String, ByVal password As String) As Boolean
        If IsAdminOrManagerUser(accessToken) = False Then
            Throw New LSProException("Invalid Authentication")
        Else
            ChangePassword = ChangePassword(userKey, password)
        End If
    End Function
    Shared Function DeleteUser(ByVal accessToken As String, ByVal userKey As String) As Boolean
        Dim userID As Integer
        Try
            If IsAdminOrManagerUser(accessToken) = False Then Throw New LSProException("Invalid Authentication")
            userID = GetUserID(userKey)
            Using db As New OMLSEntities
                Dim userDb As om_user_master = db.om_user_master.Where(Function(u) u.user_id = userID).FirstOrDefault
                If Not userDb Is Nothing Then
                    If userDb.role = "A" Then Throw New LSProException("Admin role user can not be deleted.")

                    db.om_user_master.Remove(userDb)
                    db.SaveChanges()

                    OLSPROSERVICE.ChangeUser(OM.LinkServerPro.UserState.DeleteUser, userDb.user_id)

                    Return True

                End If
            End Using
        Catch ex As Exception
            WriteLog("DeleteUser: " & ex.Message)
        End Try

    End Function
    Shared Function GetUser(ByVal accessToken As String, ByVal userKey As String) As User
        Try
            Dim msg As String = ""
            If ValidateAccessToken(accessToken, msg, False) = False Then Return Nothing
            Return GetUser(GetUserID(userKey))
        Catch ex As Exception
            WriteLog("GetUser: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Note: Why i use this func is use to online status on device.
    '''       Do not use this func for other
    ''' </summary>
    ''' <remarks>Note: Do not edit this func</remarks>
    Shared Function GetOnlineUsers(ByVal accessToken As String) As User()
        Dim requester As Integer
        Dim users As User() = Nothing
        Dim onlineStatus As String = Nothing
        Dim isOnlineMobile = True
        Try
            If ValidateAccessToken(accessToken, requester, isOnlineMobile) = False Then Return Nothing

            If isOnlineMobile = True Then
                onlineStatus = OLSPROSERVICE.Process(New Message(accessToken, ServicePackage.GetSystemUsers, "", ""))

                If String.IsNullOrEmpty(onlineStatus) Then Return Nothing

                Dim loggedUsers = Split(onlineStatus, vbLf)
                users = New User(loggedUsers.Length - 1) {}
                Dim strOnline As String()
                Dim userkey As String
                For index As Int16 = 0 To loggedUsers.Length - 1
                    Try
                        If String.IsNullOrEmpty(loggedUsers(index)) Then Continue For
                        strOnline = Split(loggedUsers(index), "^")
                        userkey = EncryptUserKey(strOnline(0).ToString)
                        users(index) = New User With
                                                {
                                                        .UserKey = userkey,
                                                        .DisplayName = strOnline(1),
                                                        .Gender = CType(IIf(strOnline(2) = "M", Gender.Male, Gender.Female), Gender),
                                                        .GroupName = strOnline(3),
                                                        .UserStatus = GetStatus(strOnline(4)),
                                                        .PersonalStatus = strOnline(5)
                                                }
                    Catch ex As Exception
                        WriteLog("GetOnlineUsers For: " & ex.Message & " :: " & loggedUsers(index))
                        Continue For
                    End Try

                Next
                users = users.Where(Function(u) u IsNot Nothing).ToArray()

            Else
                Dim requestUser = GetUser(requester)
                Dim dbUsers = GetUsers(True)
                users = GetFilterUsers(requestUser, dbUsers)
            End If
        Catch ex As Exception
            WriteLog("GetOnlineUsers: " & ex.Message)
        End Try
        Return users
    End Function


    Private Shared Function GetUserID(ByVal userKey As String) As Integer
        Dim uid = DecrptUserKey(userKey)
        If String.IsNullOrEmpty(uid) Then Return 0
        Return CInt(Val(uid.Split("_"c)(1)))
    End Function
    Private Shared Function GetUser(ByVal userID As Integer) As User
        Return GetUser(Function(u) u.user_id = userID)
    End Function
    Private Shared Function GetUser(ByVal userName As String) As User
        Return GetUser(Function(u) u.login_name = userName)
    End Function
    Private Shared Function GetUser(ByVal where As Linq.Expressions.Expression(Of Func(Of om_user_master, Boolean))) As User
        Using db As New OMLSEntities
            Dim foundUser = (From u In db.om_user_master.Where(where)
                             Group Join g In db.om_group_master On u.group_id Equals g.group_id Into gg = Group
                             From g In gg.DefaultIfEmpty()
                             Select New User With {.UserID = u.user_id, .DisplayName = u.display_name, .GroupId = u.group_id, .GroupName = g.name, .TempFilterType = g.filter_type, .GenderName = u.gender, .UserName = u.login_name, .RoleName = u.role, .Email = u.email, .Phone = u.mobile_phone, .CreatedDate = u.created_date}).FirstOrDefault()
            If foundUser Is Nothing Then Return Nothing
            AssignGenderAndRole(foundUser)
            foundUser.FilterType = GetGroupFilterType(foundUser.TempFilterType)
            foundUser.UserKey = EncryptUserKey(foundUser.UserID)
            Return foundUser
        End Using
    End Function
    Private Shared Sub UpdateUser(ByVal userKey As String, ByVal user As User)
        Dim userID = GetUserID(userKey)
        Using db As New OMLSEntities
            Dim userDb = db.om_user_master.Where(Function(u) u.user_id = userID).FirstOrDefault()
            If userDb Is Nothing Then Throw New LSProException("Invalid User")
            If Not String.IsNullOrEmpty(user.Email) AndAlso Not RegularExpressionHelper.IsEmail(user.Email) Then Throw New LSProException(LSProException.CreateUserStatus.InvalidEmail)
            If Not String.IsNullOrEmpty(user.GroupName) Then
                userDb.group_id = GetGroupID(user.GroupName)
                If userDb.group_id <= 0 Then Throw New LSProException(LSProException.CreateUserStatus.InvalidGroupName)
            End If
            If Not String.IsNullOrEmpty(user.DisplayName) Then userDb.display_name = user.DisplayName
            userDb.email = user.Email
            userDb.mobile_phone = user.Phone
            userDb.gender = If(user.Gender = Gender.Female, "F", "M")
            If userDb.role <> "A" Then userDb.role = If(user.IsManager, "M", "U")
            db.SaveChanges()
        End Using
        OLSPROSERVICE.ChangeUser(OM.LinkServerPro.UserState.UpdateUser, userID)
    End Sub
    Private Shared Function ChangePassword(ByVal userKey As String, ByVal password As String) As Boolean
        Dim userID = GetUserID(userKey)
        Using db As New OMLSEntities
            Dim userDb = db.om_user_master.Where(Function(u) u.user_id = userID).FirstOrDefault()
            If userDb Is Nothing Then Return False
            userDb.password = Md5AddSecret(password)
            db.SaveChanges()
            Return True
        End Using
    End Function

#End Region
End Class
