Imports OM.OMLSDB

' The admin program's data layer (OM.OMLSDB.LSDb) on a MariaDB test database, dropped and made again per run.
Public Class LSDbFixture
    ''' <summary>
    ''' Every LSDbFixture starts from an empty database, because Fresh deletes it first.
    ''' </summary>
    Public ReadOnly Db As LSDb = Fresh("OMLs_lsdb_test")

    ''' <summary>
    ''' Fresh sets the initializer, deletes any database of that name through a short-lived context,
    ''' and returns an LSDb on the same server and credentials; the next use of the database through
    ''' that LSDb is expected to create it again.
    ''' </summary>
    Public Shared Function Fresh(name As String) As LSDb
        ' The initializer is set for the OMLSEntities type as a whole, so it also covers the
        ' contexts that LSDb opens.
        System.Data.Entity.Database.SetInitializer(New AfterCreateDatabaseIfNotExists(Of OMLSEntities))
        Using c As New OMLSEntities(SqlServerConnectionString("localhost", name, "om", "DB_PASSWORD"))
            c.Database.Delete()
        End Using
        Return New LSDb("localhost", name, "om", "DB_PASSWORD")
    End Function

    ''' <summary>
    ''' Stores the password as Md5AddSecret("pw"), so ValidateAdminLogin with "pw" matches it. The
    ''' display name equals the login and the gender is "F". The new user id is returned, and with
    ''' groupID 0 the user reads back in "Others".
    ''' </summary>
    Public Function AddUser(login As String, role As String, Optional groupID As Integer = 0) As Integer
        Return Db.AddUser(New DTO.User With {.LoginName = login, .DisplayName = login, .Password = Db.Md5AddSecret("pw"), .Role = role, .Gender = "F", .GroupId = groupID})
    End Function
End Class

''' <summary>
''' One LSDbFixture, and so one database, serves all five LSDb test classes, so each test uses login
''' and group names that no other test uses.
''' </summary>
<CollectionDefinition("LSDb")>
Public Class LSDbCollection
    Implements ICollectionFixture(Of LSDbFixture)
End Class

<Collection("LSDb")>
Public Class LSDbLoginTests
    Private ReadOnly f As LSDbFixture
    Sub New(f As LSDbFixture)
        Me.f = f
    End Sub

    <Fact>
    Public Sub OnlyAdministratorsAndManagersLogIn()
        f.AddUser("mgr", "M")
        f.AddUser("usr", "U")
        ' On a fresh database "admin"/"admin" logs in, so creating the database includes that
        ' account. Role "M" logs in with its own password, role "U" does not, and "admin" is not a
        ' manager's password.
        Assert.True(f.Db.ValidateAdminLogin("admin", "admin"))
        Assert.True(f.Db.ValidateAdminLogin("mgr", "pw"))
        Assert.False(f.Db.ValidateAdminLogin("usr", "pw"))
        Assert.False(f.Db.ValidateAdminLogin("mgr", "admin"))
    End Sub

    <Fact>
    Public Sub EachLSDbKeepsToItsOwnDatabase()
        ' A group added to a second fresh database is not seen through f.Db, so each LSDb keeps
        ' its own connection settings.
        Dim other = LSDbFixture.Fresh("OMLs_lsdb_test2")
        other.AddGroup(New DTO.Group With {.GroupName = "OnlyInOther"})
        Assert.NotNull(other.GetGroup("OnlyInOther"))
        Assert.Null(f.Db.GetGroup("OnlyInOther"))
    End Sub
End Class

<Collection("LSDb")>
Public Class LSDbGroupTests
    Private ReadOnly f As LSDbFixture
    Sub New(f As LSDbFixture)
        Me.f = f
    End Sub

    <Fact>
    Public Sub GroupRestrictionsRoundTrip()
        Dim others = f.Db.GetGroup("Others")
        ' FilterType "DG" with one restriction reads back as Deny True, with the restricted
        ' group's name as DisplayName. The update below passes an empty FilterType and no
        ' restriction list, which leaves none.
        Dim id = f.Db.AddGroup(New DTO.Group With {.GroupName = "Sales", .FilterType = "DG",
            .RestrictionGroups = New List(Of DTO.GroupRestriction) From {New DTO.GroupRestriction With {.RestrictionGroupID = others.GroupID}}})
        Dim g = f.Db.GetGroup(id)
        Assert.Equal("Others", g.RestrictionGroups.Single().DisplayName)
        Assert.True(g.RestrictionGroups.Single().Deny)
        f.Db.UpdateGroup(New DTO.Group With {.GroupID = id, .GroupName = "Sales2", .FilterType = ""})
        g = f.Db.GetGroupList().Single(Function(x) x.GroupID = id)
        Assert.Equal("Sales2", g.GroupName)
        Assert.Empty(g.RestrictionGroups)
    End Sub

    <Fact>
    Public Sub GroupWithUsersIsNotDeleted()
        Dim id = f.Db.AddGroup(New DTO.Group With {.GroupName = "Busy"})
        Dim userID = f.AddUser("busyuser", "U", id)
        ' DeleteGroup throws while a user still belongs to the group; once that user is deleted,
        ' it returns True and GetGroup gives Nothing.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() f.Db.DeleteGroup(id))
        Assert.Equal("Group cannot be deleted, because some user(s) still belong to them.", ex.Message)
        f.Db.DeleteUser({userID})
        Assert.True(f.Db.DeleteGroup(id))
        Assert.Null(f.Db.GetGroup(id))
    End Sub
End Class

<Collection("LSDb")>
Public Class LSDbUserTests
    Private ReadOnly f As LSDbFixture
    Sub New(f As LSDbFixture)
        Me.f = f
    End Sub

    <Fact>
    Public Sub UserAddUpdateDelete()
        Dim id = f.AddUser("ann", "U")
        Dim u = f.Db.GetUser("ann")
        Assert.True(u.IsActive)
        Assert.Equal("Others", u.GroupName)
        ' Adding a second "ann" throws.
        Assert.ThrowsAny(Of Exception)(Sub() f.AddUser("ann", "U"))
        u.DisplayName = "Ann B" : u.MobilePhone = "555"
        f.Db.UpdateUser(u, False)
        Assert.Equal("555", f.Db.GetUserList().Single(Function(x) x.UserID = id).MobilePhone)
        Dim adminID = f.Db.GetUser("admin").UserID
        ' The list includes the administrator's id, but only "ann" is removed and "admin" remains.
        f.Db.DeleteUser(New List(Of Integer) From {id, adminID})
        Assert.False(f.Db.CheckUserNameExists("ann"))
        Assert.True(f.Db.CheckUserNameExists("admin"))
    End Sub

    <Fact>
    Public Sub ImportKeepsAnAdministratorsRole()
        f.AddUser("boss", "A")
        Dim u = f.Db.GetUser("boss")
        u.Role = "U"
        ' With True, an administrator's stored "A" role is kept despite u.Role = "U"; with False,
        ' the new role is written.
        f.Db.UpdateUser(u, True)
        Assert.Equal("A", f.Db.GetUser("boss").Role)
        f.Db.UpdateUser(u, False)
        Assert.Equal("U", f.Db.GetUser("boss").Role)
    End Sub
End Class

<Collection("LSDb")>
Public Class LSDbSettingsTests
    Private ReadOnly f As LSDbFixture
    Sub New(f As LSDbFixture)
        Me.f = f
    End Sub

    <Fact>
    Public Sub HideOfflineHidesExactlyTheChosen()
        Dim a = f.AddUser("hideA", "U"), b = f.AddUser("hideB", "U")
        Dim g = f.Db.GetGroup("Others").GroupID
        ' The first argument holds group ids and the second comma-separated user ids; "0" matches
        ' no user, so the count is 2 (the group plus user a). The next call passes an empty group
        ' list and only b, and the count falls to 1, so each call replaces the earlier choice.
        f.Db.HideOfflineUsersOrGroups(CStr(g), a & ",0")
        Assert.Equal(2, f.Db.GetHideOfflineCount())
        f.Db.HideOfflineUsersOrGroups("", CStr(b))
        Assert.Equal(1, f.Db.GetHideOfflineCount())
        Assert.True(f.Db.GetUser(b).HideOffline)
        f.Db.RemoveAllHideOffline()
        Assert.Equal(0, f.Db.GetHideOfflineCount())
    End Sub

    <Fact>
    Public Sub ClientSettingsAreTheRowWithIdOne()
        ' Both saves use id 1, so the second overwrites the first and the values read back are
        ' those of the second.
        f.Db.SaveClientSettings(New DTO.ClientSettings With {.CilentSettingId = 1, .VoiceServerIp = "10.0.0.1", .Idle = True, .IdleMinutes = 15})
        f.Db.SaveClientSettings(New DTO.ClientSettings With {.CilentSettingId = 1, .VoiceServerIp = "10.0.0.2", .Idle = True, .IdleMinutes = 10, .ChangePassword = True})
        Dim s = f.Db.GetClientSettings()
        Assert.Equal("10.0.0.2", s.VoiceServerIp)
        Assert.Equal(10, s.IdleMinutes)
        Assert.True(s.ChangePassword)
    End Sub
End Class

<Collection("LSDb")>
Public Class LSDbClusterTests
    Private ReadOnly f As LSDbFixture
    Sub New(f As LSDbFixture)
        Me.f = f
    End Sub

    <Fact>
    Public Sub ClusterLinkServerWithItsSharedAndRemoteUsers()
        Dim a = f.AddUser("shareA", "U"), b = f.AddUser("shareB", "U")
        Dim id = f.Db.AddClusterLinkserver(New DTO.ClusterLinkServer With {.LinkserverIP = "10.1.1.1:8012", .UniqueIdentificationName = "east", .UserType = "S",
            .ShareUser = New List(Of DTO.ShareUser) From {New DTO.ShareUser With {.UserID = a, .IsAccepted = True}, New DTO.ShareUser With {.UserID = b}}})
        Dim ls = f.Db.GetClusterLinkserver(id)
        ' Shared users read back in the order they were added, named by display name.
        Assert.Equal({"shareA", "shareB"}, ls.ShareUser.Select(Function(s) s.DisplayName).ToArray())
        Assert.True(ls.ShareUser(0).IsAccepted)
        ls.ShareUser.RemoveAt(0) : ls.UserType = "A"
        ' After removing shareA and changing the user type, only shareB remains; the IP is changed
        ' by its own call and read back through the list.
        f.Db.UpdateClusterLinkserver(ls)
        f.Db.UpdateClusterLinkserverIP(id, "10.1.1.2")
        ls = f.Db.GetClusterLinkserverList().Single(Function(x) x.ClusterLinkserverID = id)
        Assert.Equal("10.1.1.2|A|shareB", ls.LinkserverIP & "|" & ls.UserType & "|" & ls.ShareUser.Single().DisplayName)

        ' A remote user, as the service stores it, accepted into a local group.
        Dim remote As New om_user_master With {.login_name = "east.bob", .display_name = "Bob", .group_id = 0, .cluster_linkserver_id = id, .cluster_user_id = 9, .cluster_group_name = "Ops"}
        ' The connection must name the fixture's database so that f.Db sees these rows.
        Using c As New OMLSEntities(SqlServerConnectionString("localhost", "OMLs_lsdb_test", "om", "DB_PASSWORD"))
            c.om_user_master.Add(remote) : c.om_cluster_linkserver.Single(Function(o) o.cluster_linkserver_id = id).available_new_user = True
            c.SaveChanges()
        End Using
        Dim others = f.Db.GetGroup("Others").GroupID
        ' Passing the remote user in the last list with IsAccept and a group id puts it into
        ' "Others" and clears the link server's AvailableNewUser flag.
        f.Db.UpdateClusterUser(id, New List(Of DTO.User), New List(Of DTO.User), New List(Of DTO.User),
                               New List(Of DTO.User) From {New DTO.User With {.UserID = remote.user_id, .GroupId = others, .IsAccept = True}})
        Dim cu = f.Db.GetClusterUserList().Single(Function(x) x.ClusterLinkserverID = id)
        Assert.Equal("9|Ops|True", cu.ClusterUserID & "|" & cu.GroupName & "|" & cu.IsMemberUser)
        Assert.Equal(others, cu.GroupID)
        Assert.False(f.Db.GetClusterLinkserver(id).AvailableNewUser)

        ' Deleting the link server also removes its remote user "east.bob".
        Assert.True(f.Db.DeleteClusterLinkserver(id))
        Assert.Null(f.Db.GetClusterLinkserver(id))
        Assert.False(f.Db.CheckUserNameExists("east.bob"))
    End Sub
End Class
