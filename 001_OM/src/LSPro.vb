Imports System.IO.Compression
Imports System.Runtime.Caching
Imports System.ServiceModel
Imports OM.LinkServerPro
Imports System.Data.Entity

Partial Public Class LSPro

    ''' <summary>
    ''' Validates the new user in a fixed order and stops at the first failure: duplicate login
    ''' name, then email format, then group name. It then stores the row, reads the generated id and
    ''' notifies the link service. The passed-in User is changed and returned, so afterwards its
    ''' Password holds the Md5AddSecret hash rather than the plain text, and its UserKey is set.
    ''' </summary>
    Private Shared Function CreateUser(ByVal user As User, ByVal isActiveDirectoryUser As Boolean) As User
        Using db As New OMLSEntities
            'check duplicate name
            Dim dbUser = (From u In db.om_user_master
                          Where u.login_name = user.UserName).FirstOrDefault()
            ' The duplicate check compares login_name only and does not filter on active, so a
            ' deactivated user's name also blocks creation.
            If dbUser IsNot Nothing Then
                Throw New LSProException(LSProException.CreateUserStatus.DuplicateUserName)
            Else
                'check email address
                If Not String.IsNullOrEmpty(user.Email) Then
                    ' An empty or missing email is accepted; the format is checked only when a
                    ' value is given.
                    If Not RegularExpressionHelper.IsEmail(user.Email) Then
                        Throw New LSProException(LSProException.CreateUserStatus.InvalidEmail)
                    End If
                End If

                'check group name
                Dim groupId As Integer = GetGroupID(user.GroupName)
                ' A non-positive id from GetGroupID is the signal for an unknown group name.
                If groupId <= 0 Then
                    Throw New LSProException(LSProException.CreateUserStatus.InvalidGroupName)
                End If

                'encrypt password
                user.Password = Md5AddSecret(user.Password)

                ' This only fills GroupId on the returned object; the stored row below always uses
                ' the id resolved from GroupName, even when the caller preset a different GroupId.
                If user.GroupId <= 0 Then user.GroupId = groupId

                Dim gender As String = String.Empty
                ' Any gender other than Male or Female is stored as an empty string.
                Select Case user.Gender
                    Case OM.Gender.Male
                        gender = "M"
                    Case OM.Gender.Female
                        gender = "F"
                End Select
                Dim role As String = String.Empty
                If user.IsManager Then
                    role = "M"
                Else
                    role = "U"
                End If
                ' New rows are always created active, with created_date taken from the local
                ' clock.
                Dim newDbUser As New om_user_master With {
                    .display_name = user.DisplayName, .created_date = Now(), .group_id = groupId, .login_name _
                        = user.UserName, .password = user.Password, .gender = gender, .role = role, _
                        .local_time_zone = user.LocalTimeZone, .time_zone_value = user.TimeZoneValue, _
                        .business_phone = user.BusinessPhone, .mobile_phone = user.Phone, .fax = user.Fax, _
                        .notes = user.Notes, .active = True, .last_logged_in = user.LastLoggedIN, _
                        .ml = user.ML, .email = user.Email, .photo = user.Photo, .is_online = user.IsOnline, _
                        .is_activedirectoryuser = isActiveDirectoryUser
                    }

                db.AddToom_user_master(newDbUser)
                ' user_id is read only after SaveChanges, when Entity Framework has filled in the
                ' key assigned on insert.
                db.SaveChanges()
                user.UserKey = LSPro.EncryptUserKey(newDbUser.user_id)
                ' The link service is told about the new user only after the row is committed, so
                ' it can look up the user by that id.
                OLSPROSERVICE.ChangeUser(OM.LinkServerPro.UserState.NewUser, newDbUser.user_id)
            End If
        End Using
        Return user
    End Function

    ''' <summary>
    ''' Create new User
    ''' </summary>
    ''' <param name="accessToken">Access token of admin user</param>
    ''' <returns>New User</returns>
    Public Shared Function CreateUser(ByVal accessToken As String,
                                        ByVal username As String,
                                        ByVal password As String,
                                        ByVal email As String,
                                        ByVal isManager As Boolean,
                                        ByVal groupName As String,
                                        ByVal displayName As String,
                                        ByVal gender As OM.Gender,
                                        ByVal phone As String) As User
        ' Only admin or manager tokens may create users; any other token gets
        ' InvalidAuthentication.
        If IsAdminOrManagerUser(accessToken) Then
            Dim u As New User With {.UserName = username, .Password = password, .Email = email, .DisplayName = displayName, .GroupName = groupName, .Gender = gender, .Phone = phone, .IsManager = isManager}
            ' Users created this way are never flagged as Active Directory users, and fields not
            ' listed above (time zone, notes, fax and so on) keep their defaults.
            Return CreateUser(u, False)
        Else
            Throw New LSProException(LSProException.ErrorCode.InvalidAuthentication)
        End If
    End Function

    ''' <summary>
    ''' On any failure, including a thrown exception, which is logged and swallowed, the caller gets
    ''' a default OMLogin rather than an error.
    ''' </summary>
    Public Shared Function ValidateUser(ByVal userName As String, ByVal password As String) As OMLogin
        Dim accessToken As New OMLogin
        Try

            'check username and password
            If CheckValidation(userName, password) Then
                ' CheckValidation can pass through Active Directory, but this lookup still needs
                ' the stored hash to match. A user whose directory password differs from the
                ' stored one therefore falls through to the default OMLogin.
                Dim newPassword = Md5AddSecret(password)
                Using db As New OMLSEntities
                    'find user and set context user
                    Dim User = (From u In db.om_user_master
                                Select New OM.User With {.UserID = u.user_id, .DisplayName = u.display_name, .GroupId = u.group_id, .GenderName = u.gender, .UserName = u.login_name, .Password = u.password, .RoleName = u.role, .CreatedDate = CType(u.created_date, DateTime)}).Where(Function(u) u.UserName = userName And u.Password = newPassword).FirstOrDefault()
                    If User Is Nothing Then
                        Return accessToken
                    Else
                        AssignGenderAndRole(User)
                        ' The timestamp is built with EncryptUserKey, the same function CreateUser
                        ' uses for UserKey.
                        Dim token As String = GetAccessToken(User.UserID)
                        Dim timestamp As String = EncryptUserKey(User.UserID)

                        ' Group names are looked up only for positive ids; otherwise GroupName
                        ' stays as it came back from the query.
                        If User.GroupId > 0 Then
                            User.GroupName = GetGroupName(User.GroupId)
                        End If

                        accessToken = New OMLogin(LoginStatus.Success, token, User.DisplayName, timestamp, User.GroupName, User.Gender)
                    End If
                End Using
            End If
        Catch ex As Exception
            Func.WriteLog("ValidateLogin: " & ex.Message)
        End Try
        Return accessToken
    End Function


    ''' <summary>
    ''' Unlike ValidateUser, the session token and profile here come from the link service's
    ''' SendLogin reply, not from the database. The local checks only decide whether the request is
    ''' sent at all.
    ''' </summary>
    Public Shared Function Login(ByVal userName As String, ByVal password As String) As OMLogin
        Dim accessToken As New OMLogin
        Dim packetSend As New Commands.DataPacket()
        Dim returnstr = ""
        Dim plainTextPassword = password
        Try
            Dim isValid = CheckValidation(userName, password)

            If isValid Then
                Dim u As User = FindUser(userName, password)
                If u IsNot Nothing Then
                    packetSend.Data1 = "LinkServer"
                    packetSend.Data2 = ""
                    packetSend.Data3 = userName
                    packetSend.Data4 = userName
                    packetSend.Data5 = ""
                    packetSend.Data6 = ""
                    packetSend.Data7 = ""
                    ' Hour and minute are not zero-padded, so 9:05 is sent as "9:5".
                    packetSend.Data8 = Hour(Now()) & ":" & Minute(Now())
                    packetSend.Data9 = "7"
                    packetSend.Data10 = ""
                    packetSend.Data11 = ""
                    packetSend.Data12 = ""
                    packetSend.Data13 = userName
                    ' The unhashed password entered by the caller is forwarded in Data14.
                    packetSend.Data14 = plainTextPassword
                    ' The packet is serialized with 14 fields, matching Data1 through Data14 set
                    ' above.
                    Dim str = Func.ReplaceData(Func.SerializePacket(packetSend, 14))
                    returnstr = OLSPROSERVICE.Process(New Message("", Commands.CommandList.SendLogin, "", str))
                    ' A reply of "0" means the service refused the login, and the default OMLogin
                    ' is returned.
                    If returnstr <> "0" Then
                        Dim packetReceive = Func.DeserializePacketWithoutCmd(returnstr)

                        Dim timestamp As String = EncryptUserKey(u.UserID)
                        ' Token, display name and group come from reply fields 1, 4 and 5. Gender
                        ' is Male only when field 6 is exactly "M"; any other value, including
                        ' empty, maps to Female.
                        accessToken = New OMLogin(LoginStatus.Success, packetReceive.Data1, _
                                                  packetReceive.Data4, timestamp, packetReceive.Data5, IIf(packetReceive.Data6 = "M", OM.Gender.Male, OM.Gender.Female))
                    End If
                End If
            End If
        Catch ex As Exception
            Func.WriteLog("ValidateLogin", ex)
        End Try
        Return accessToken
    End Function


    ''' <summary>
    ''' An active local user whose password hashes to the stored value passes immediately. An active
    ''' user with a different password is retried against Active Directory with the flag False. A
    ''' missing or inactive login goes to Active Directory with the flag True. Any exception yields
    ''' False.
    ''' </summary>
    Private Shared Function CheckValidation(ByVal userName As String, ByVal password As String) As Boolean

        Dim exist As Boolean = False
        Try
            Dim newPassword = Md5AddSecret(password)
            Using db As New OMLSEntities
                Dim userDB = (From u In db.om_user_master
                              Where u.login_name = userName And u.active = True
                              Select New With {.password = CStr(u.password)}).FirstOrDefault()
                'check password
                If userDB IsNot Nothing Then
                    If newPassword = userDB.password Then
                        exist = True
                    Else
                        exist = ValidateActiveDirectory(userName, password, False)
                    End If
                Else
                    '' not lshub user
                    exist = ValidateActiveDirectory(userName, password, True)
                End If
                ' Returning inside Using still disposes the context before the caller receives the
                ' result.
                Return exist
            End Using
        Catch ex As Exception
            Func.WriteLog("ValidateLogin", ex)
            Return False
        End Try

    End Function


End Class
