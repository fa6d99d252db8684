' The rules LSPro's jobs rest on: group restrictions, token validation and key decryption.
<Collection("LSPro")>
Public Class LSProRuleTests
    Private ReadOnly f As LSProFixture, admin As String

    Public Sub New(fixture As LSProFixture)
        f = fixture : admin = fixture.Admin.AccessToken
    End Sub

    <Fact>
    Public Sub GrantAndDenyGroupsFilterGetAllUsers()
        LSPro.CreateGroup(admin, "seen", FilterGroupType.None, Nothing)
        ' A grant group restricted to "seen" lists only users of "seen". A deny group lists
        ' everyone outside "seen", its own members included.
        LSPro.CreateGroup(admin, "grant", FilterGroupType.GrandGroup, {f.GroupKey("seen")})
        LSPro.CreateGroup(admin, "deny", FilterGroupType.DeniedGroup, {f.GroupKey("seen")})
        f.NewUser("fs1", "seen") : f.NewUser("fg1", "grant") : f.NewUser("fd1", "deny")
        Dim granted = LSPro.GetAllUsers(LSPro.ValidateUser("fg1", "pw").AccessToken)
        Assert.Contains(granted, Function(u) u.UserName = "fs1")
        Assert.All(granted, Sub(u) Assert.Equal("seen", u.GroupName))
        Dim denied = LSPro.GetAllUsers(LSPro.ValidateUser("fd1", "pw").AccessToken)
        Assert.Contains(denied, Function(u) u.UserName = "fd1")
        Assert.DoesNotContain(denied, Function(u) u.GroupName = "seen")
    End Sub

    <Fact>
    Public Sub BadTokensAreRefused()
        Dim gone = f.NewUser("tv1")
        Dim token = LSPro.ValidateUser("tv1", "pw").AccessToken
        LSPro.DeleteUser(admin, gone.UserKey)
        ' Two bad tokens are tried: one of a user deleted after login, and one encrypted with
        ' another key. Each is refused by returning Nothing or False, or by throwing "Invalid
        ' Authentication".
        For Each bad In {token, MobiFunc.Encrypt("OM^7^1^000000^1", "OTHERKEY")}
            Assert.Null(LSPro.GetAllUsers(bad))
            Assert.False(LSPro.SendMessage(bad, Commands.LS_MODE.ChangeStatus, "busy"))
            Assert.Equal("Invalid Authentication", f.Refusal(Sub() LSPro.CreateGroup(bad, "tv", FilterGroupType.None, Nothing)))
        Next
    End Sub

    <Fact>
    Public Sub ForeignUserKeyReachesNoUser()
        ' The key holds a valid destination but is encrypted with another key, so every call finds
        ' no user.
        Dim foreign = MobiFunc.Encrypt(f.Dest(f.Admin.UserKey), "OTHERKEY")
        Assert.Null(LSPro.GetUser(admin, foreign))
        Assert.False(LSPro.IsAdminUser(admin, foreign))
        Assert.False(LSPro.SendMessage(admin, Commands.LS_MODE.Chat, foreign, "x"))
        Assert.False(LSPro.DeleteUser(admin, foreign))
    End Sub
End Class
