Imports System.IO

' LSPro's jobs, called as a caller calls them, on the test database with the link-server stand-in running.
<Collection("LSPro")>
Public Class LSProJobTests
    ''' <summary>
    ''' The administrator's token comes from the single login the fixture makes at start-up, so
    ''' every test reuses it.
    ''' </summary>
    Private ReadOnly f As LSProFixture, admin As String

    Public Sub New(fixture As LSProFixture)
        f = fixture : admin = fixture.Admin.AccessToken
    End Sub

    <Fact>
    Public Sub ValidateUser()
        ' NewUser users have password "pw", group "Others", gender Female and display name "Name
        ' val1".
        f.NewUser("val1")
        Dim ok = LSPro.ValidateUser("val1", "pw")
        Assert.Equal({"Success", "Name val1", "Others", "Female"}, {ok.Status.ToString(), ok.DisplayName, ok.GroupName, ok.Gender.ToString()})
        ' A token from ValidateUser is enough for GetAllUsers.
        Assert.NotNull(LSPro.GetAllUsers(ok.AccessToken))
        Assert.Equal(LoginStatus.InvalidLogin, LSPro.ValidateUser("val1", "wrong").Status)
        Assert.Equal(LoginStatus.InvalidLogin, LSPro.ValidateUser("nobody", "pw").Status)
    End Sub

    <Fact>
    Public Sub LoginAndLogoutThroughTheLinkServer()
        Dim u = f.NewUser("log1")
        ' Login goes through the link server and returns the same UserKey that CreateUser gave.
        Dim login = LSPro.Login("log1", "pw")
        Assert.Equal({"Success", "Name log1", "Others", "Female", u.UserKey}, {login.Status.ToString(), login.DisplayName, login.GroupName, login.Gender.ToString(), login.UserKey})
        Assert.Contains(LSPro.GetOnlineUsers(login.AccessToken), Function(x) x.UserKey = u.UserKey)
        Assert.True(LSPro.Logout(login.AccessToken))
        ' After logout the same token may give Nothing instead of a list, so If(...) turns that
        ' into an empty array before checking.
        Assert.DoesNotContain(If(LSPro.GetOnlineUsers(login.AccessToken), {}), Function(x) x.UserKey = u.UserKey)
    End Sub

    <Fact>
    Public Sub CreateUserAndItsRefusals()
        f.NewUser("cu1") : f.NewUser("cu2", manager:=True)
        ' A manager's token may create users; the token of a plain user is refused below.
        Assert.Equal("cu3", f.NewUser("cu3", token:=LSPro.ValidateUser("cu2", "pw").AccessToken).UserName)
        Assert.Equal("Username already exists. Please enter a different user name.", f.Refusal(Sub() f.NewUser("cu1")))
        Assert.Equal("The e-mail address provided is invalid. Please check the value and try again.", f.Refusal(Sub() f.NewUser("cu4", mail:="bad")))
        Assert.Equal("Invalid Group Name.", f.Refusal(Sub() f.NewUser("cu4", "NoSuchGroup")))
        Assert.Equal("Invalid Authentication", f.Refusal(Sub() f.NewUser("cu4", token:=LSPro.ValidateUser("cu1", "pw").AccessToken)))
    End Sub

    <Fact>
    Public Sub UpdateChangePasswordGetAndDeleteUser()
        Dim key = f.NewUser("ud1").UserKey
        ' Only some fields are set; GetUser then shows them and never returns a password.
        LSPro.UpdateUser(admin, key, New User With {.DisplayName = "Renamed", .Email = "r@example.com", .IsManager = True})
        Dim got = LSPro.GetUser(admin, key)
        Assert.Equal({"Renamed", "r@example.com", "ud1", "Others", "True", Nothing}, {got.DisplayName, got.Email, got.UserName, got.GroupName, got.IsManager.ToString(), got.Password})
        Assert.True(LSPro.ChangePassword(admin, key, "new"))
        Assert.Equal(LoginStatus.Success, LSPro.ValidateUser("ud1", "new").Status)
        ' The administrator cannot delete its own account: this returns False.
        Assert.False(LSPro.DeleteUser(admin, f.Admin.UserKey))
        Assert.True(LSPro.DeleteUser(admin, key))
        Assert.Null(LSPro.GetUser(admin, key))
    End Sub

    <Fact>
    Public Sub CreateUpdateAndDeleteGroup()
        LSPro.CreateGroup(admin, "grp1", FilterGroupType.GrandGroup, {f.GroupKey("Others")})
        Dim key = f.GroupKey("grp1")
        ' The group key is made from the group id, so it still finds the group after the rename.
        LSPro.UpdateGroup(admin, key, "grp1b", FilterGroupType.None, Nothing)
        Dim u = f.NewUser("gu1", "grp1b")
        Assert.Equal("Group cannot be deleted, because some user(s) still belong to them.", f.Refusal(Sub() LSPro.DeleteGroup(admin, key)))
        LSPro.DeleteUser(admin, u.UserKey)
        Assert.True(LSPro.DeleteGroup(admin, key))
        ' Once deleted, the group name is no longer accepted for new users.
        Assert.Equal("Invalid Group Name.", f.Refusal(Sub() f.NewUser("gu2", "grp1b")))
    End Sub

    <Fact>
    Public Sub PresenceFromLinkServerOrDatabase()
        Dim key = f.NewUser("pr1").UserKey, offline = f.NewUser("pr2").UserKey
        Dim token = LSPro.Login("pr1", "pw").AccessToken
        Dim count = LSPro.GetOnlineUserCount(token)
        Assert.Contains(LSPro.GetOnlineUsers(token), Function(x) x.UserKey = key AndAlso x.DisplayName = "Name pr1")
        ' Page 1 with size 1000 returns all counted users, and size 1 returns exactly one.
        Assert.Equal(count, LSPro.GetOnlineUsers(token, 1, 1000).Length)
        Assert.Single(LSPro.GetOnlineUsers(token, 1, 1))
        Assert.Contains(LSPro.GetOnlineUsers(admin), Function(x) x.UserKey = key)
        Assert.Contains(LSPro.GetOnlineUsers(admin, 1, 1000), Function(x) x.UserKey = key)
        Assert.Equal(count, LSPro.GetOnlineUserCount(admin))
        Assert.Contains(LSPro.GetOfflineUsers(admin), Function(x) x.UserKey = offline)
        LSPro.Logout(token)
        ' One login and one logout leave one "Online" and one "Offline" entry; they are sorted so
        ' the check ignores their order.
        Assert.Equal({"Offline", "Online"}, LSPro.GetUserStatusHistory(admin, key).Select(Function(s) s.Status).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub SendMessageReachesTheLinkServer()
        Dim a = f.NewUser("sm1").UserKey, b = f.NewUser("sm2").UserKey
        Dim token = LSPro.Login("sm1", "pw").AccessToken
        ' Dest(a) is the sender's "serverID_userID", which appears in each packet kept for b.
        Dim from = f.Dest(a)
        Assert.True(LSPro.SendMessage(token, Commands.LS_MODE.Chat, b, "hi;^"))
        Assert.True(LSPro.SendMessage(token, Commands.LS_MODE.Mail, b, "body", "", "Subj"))
        Assert.True(LSPro.SendMessage(token, Commands.LS_MODE.OfflineMessage, b, "later"))
        Assert.True(LSPro.SendMessage(token, Commands.LS_MODE.ChangeStatus, "busy"))
        ' The file kept for b's destination holds one line per message in the order sent: chat,
        ' mail, offline message. The status change is kept under "LinkServer" instead.
        Dim kept = f.Kept(f.Dest(b))
        Assert.StartsWith("12 " & FormatMessage.LSFormat(from, b, Commands.LS_MODE.Chat, "hi;^", "") & ChrW(10) & "12 " & ChrW(52) & "body^", kept)
        Assert.Contains("^" & from & "^Subj^^M^Name sm1^^L;" & ChrW(10) & "17 " & ChrW(60) & "Offline Message from : Name sm1", kept)
        Assert.EndsWith("later^" & from & "^^^Name sm1;" & ChrW(10), kept)
        Assert.Contains("6 " & ChrW(6) & from & "^B;", f.Kept("LinkServer"))
        ' The status sent as "busy" is reported as "Busy".
        Assert.Contains(LSPro.GetOnlineUsers(token), Function(x) x.UserKey = a AndAlso x.UserStatus = "Busy")
    End Sub

    <Fact>
    Public Sub SetAndGetUserPhoto()
        Dim key = f.NewUser("ph1").UserKey
        Dim png As New MemoryStream
        Using bmp As New Drawing.Bitmap(200, 100)
            bmp.Save(png, Drawing.Imaging.ImageFormat.Png)
        End Using
        LSPro.SetUserPhoto(admin, key, png.ToArray())
        ' The saved photo is named by the user-id part of the destination (after "_"), then "_"
        ' and more text. It holds the uploaded bytes unchanged and has a copy under "mini".
        ' GetUserPhoto returns a 50×25 image for the 200×100 upload.
        Dim saved = Directory.GetFiles(Path.Combine(f.Dir, "Profile"), f.Dest(key).Split("_"c)(1) & "_*.jpg").Single()
        Assert.Equal(png.ToArray(), File.ReadAllBytes(saved))
        Assert.True(File.Exists(Path.Combine(f.Dir, "Profile", "mini", Path.GetFileName(saved))))
        Using img = Drawing.Image.FromStream(New MemoryStream(LSPro.GetUserPhoto(admin, key)))
            Assert.Equal({50, 25}, {img.Width, img.Height})
        End Using
    End Sub

    <Fact>
    Public Sub UsersAndGroupsSerializeTheirMembers()
        Dim u = LSPro.GetAllUsers(admin).First(Function(x) x.UserName = "admin")
        ' Serialized users and groups carry their member names and values.
        Assert.Contains("""DisplayName"":""Administrator""", Func.JSonSerializationObject(u))
        Assert.Contains("""GroupName"":""Others""", Func.JSonSerializationObject(New Group With {.GroupName = "Others"}))
    End Sub

    <Fact>
    Public Sub RolesAndCompanyName()
        Dim mgrKey = f.NewUser("ro1", manager:=True).UserKey
        Dim mgr = LSPro.ValidateUser("ro1", "pw").AccessToken
        ' With only a token, IsAdminUser checks the caller; with a key, it checks that user. A
        ' manager is not an administrator, and the administrator is not a manager.
        Assert.Equal({True, False, True, False, True, False}, {LSPro.IsAdminUser(admin), LSPro.IsAdminUser(mgr), LSPro.IsAdminUser(admin, f.Admin.UserKey),
                     LSPro.IsAdminUser(admin, mgrKey), LSPro.IsManagerUser(mgr), LSPro.IsManagerUser(admin)})
        ' The company name matches the value the fixture wrote encrypted into ls.cfg.
        Assert.Equal("Test Company", LSPro.GetCompanyName(admin))
    End Sub
End Class
