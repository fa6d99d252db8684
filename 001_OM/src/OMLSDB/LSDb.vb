Namespace OMLSDB

    ''' <summary>
    ''' The admin program's data layer: the om_* tables of one database, chosen when it is made.
    ''' </summary>
    Public Class LSDb
        ''' <summary>
        ''' Reads and writes the om_* tables for the admin program, turning entity rows into the DTO
        ''' classes and back. The only state kept between calls is this connection string: each
        ''' public method opens its own OMLSEntities through Db() and disposes it when it finishes,
        ''' so one call never sees another's unsaved changes. Child rows (group restrictions, users
        ''' shared with a link server) are never edited in place; each save deletes them all and
        ''' inserts the DTO's list again. Queries that end in a conversion method first materialize
        ''' with ToList, because LINQ to Entities cannot translate those methods to SQL.
        ''' </summary>
        Private ReadOnly _connectionString As String

        ''' <summary>
        ''' The built-in database ("D"): database OMLs of the MariaDB server on this machine, whatever the path.
        ''' </summary>
        Public Sub New(builtInPath As String)
            ' Chains to the four-argument constructor, so both kinds of database build their
            ' connection string the same way.
            Me.New("localhost", "OMLs", "om", "DB_PASSWORD")
        End Sub

        ''' <summary>
        ''' A custom server ("C").
        ''' </summary>
        Public Sub New(server As String, database As String, user As String, password As String)
            _connectionString = SqlServerConnectionString(server, database, user, password)
        End Sub

        ''' <summary>
        ''' Gives each caller a new context, which the caller must dispose; every method here does
        ''' so with Using.
        ''' </summary>
        Private Function Db() As OMLSEntities
            Return New OMLSEntities(_connectionString)
        End Function

        Public Function Md5AddSecret(password As String) As String
            Return CryptoService.Md5AddSecret(password)
        End Function

        ''' <summary>
        ''' True for an administrator or manager with this login and password.
        ''' </summary>
        Public Function ValidateAdminLogin(login As String, password As String) As Boolean
            ' The password is hashed before the query, so the database compares the stored hash
            ' with this hash and never sees the plain password.
            Dim hash As String = Md5AddSecret(password)
            Using c = Db()
                Return c.om_user_master.Any(Function(u) u.login_name = login AndAlso u.password = hash AndAlso (u.role = "A" OrElse u.role = "M"))
            End Using
        End Function

#Region "Groups"
        Public Function GetGroupList() As DTO.Group()
            Using c = Db()
                ' Both tables are loaded once, and ToGroup then joins them in memory for every
                ' group instead of querying once per group.
                Dim gs = c.om_group_master.OrderBy(Function(g) g.name).ToList()
                Dim rs = c.om_group_restriction.ToList()
                Return gs.Select(Function(g) ToGroup(g, gs, rs)).ToArray()
            End Using
        End Function

        Public Function GetGroup(groupID As Integer) As DTO.Group
            ' Builds the whole group list and then picks one, so each lookup costs as much as
            ' GetGroupList; it returns Nothing for an unknown id.
            Return GetGroupList().FirstOrDefault(Function(g) g.GroupID = groupID)
        End Function

        Public Function GetGroup(groupName As String) As DTO.Group
            Return GetGroupList().FirstOrDefault(Function(g) String.Equals(g.GroupName, groupName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Joins the group's restriction rows to gs to get each target's name; a row whose target
        ''' group is missing is dropped. Deny comes from the owning group's filter type, not from
        ''' the row: group 2 with "DG" and rows (2,5) and (2,7) yields two restrictions, both with
        ''' Deny True.
        ''' </summary>
        Private Shared Function ToGroup(g As om_group_master, gs As List(Of om_group_master), rs As List(Of om_group_restriction)) As DTO.Group
            Return New DTO.Group With {.GroupID = g.group_id, .GroupName = g.name, .FilterType = g.filter_type, .HideOffline = g.hideoffline,
                .RestrictionGroups = (From r In rs Where r.group_id = g.group_id From rg In gs Where rg.group_id = r.restriction_group_id
                                      Select New DTO.GroupRestriction With {.GroupID = g.group_id, .RestrictionGroupID = rg.group_id, .DisplayName = rg.name, .Deny = g.filter_type = "DG"}).ToList()}
        End Function

        ''' <summary>
        ''' Returns the new group's id.
        ''' </summary>
        Public Function AddGroup(group As DTO.Group) As Integer
            Using c = Db()
                If c.om_group_master.Any(Function(g) g.name = group.GroupName) Then Throw New LSProException("Group name already exists!")
                Dim row As New om_group_master With {.name = group.GroupName, .filter_type = If(group.FilterType, "")}
                c.om_group_master.Add(row)
                ' Saving here makes the store generate row.group_id, which the restriction rows
                ' written next must reference.
                c.SaveChanges()
                SaveRestrictions(c, row.group_id, group)
                Return row.group_id
            End Using
        End Function

        Public Sub UpdateGroup(group As DTO.Group)
            Using c = Db()
                If c.om_group_master.Any(Function(g) g.name = group.GroupName AndAlso g.group_id <> group.GroupID) Then Throw New LSProException("Group name already exists!")
                ' Single throws when no group has this id, before anything is changed.
                Dim row = c.om_group_master.Single(Function(g) g.group_id = group.GroupID)
                row.name = group.GroupName
                row.filter_type = If(group.FilterType, "")
                ' The name and filter type are written by the SaveChanges inside SaveRestrictions;
                ' without this call those edits would be lost with the context.
                SaveRestrictions(c, row.group_id, group)
            End Using
        End Sub

        ''' <summary>
        ''' The group's restriction rows become those of group.RestrictionGroups (none without a filter type).
        ''' </summary>
        Private Shared Sub SaveRestrictions(c As OMLSEntities, groupID As Integer, group As DTO.Group)
            ' Every existing row of the group is removed first, so a list with fewer entries also
            ' drops the ones left out.
            c.om_group_restriction.RemoveRange(c.om_group_restriction.Where(Function(r) r.group_id = groupID))
            If Not String.IsNullOrEmpty(group.FilterType) AndAlso group.RestrictionGroups IsNot Nothing Then
                For Each r In group.RestrictionGroups
                    ' The DTO's Deny flag is not stored; only the group's filter type decides
                    ' grant or deny.
                    c.om_group_restriction.Add(New om_group_restriction With {.group_id = groupID, .restriction_group_id = r.RestrictionGroupID})
                Next
            End If
            c.SaveChanges()
        End Sub

        ''' <summary>
        ''' Refuses a group that users still belong to.
        ''' </summary>
        Public Function DeleteGroup(groupID As Integer) As Boolean
            Using c = Db()
                If c.om_user_master.Any(Function(u) u.group_id = groupID) Then Throw New LSProException("Group cannot be deleted, because some user(s) still belong to them.")
                ' Rows in which the group is the target are removed as well, so no other group
                ' keeps a restriction that points at it.
                c.om_group_restriction.RemoveRange(c.om_group_restriction.Where(Function(r) r.group_id = groupID OrElse r.restriction_group_id = groupID))
                c.om_group_master.RemoveRange(c.om_group_master.Where(Function(g) g.group_id = groupID))
                ' False means nothing was removed, for example for an id that does not exist.
                Return c.SaveChanges() > 0
            End Using
        End Function
#End Region

#Region "Users"
        ''' <summary>
        ''' Every user, local and remote, by display name, with its group's name ("" for none).
        ''' </summary>
        Public Function GetUserList() As DTO.User()
            Using c = Db()
                Dim gs = c.om_group_master.ToDictionary(Function(g) g.group_id, Function(g) g.name)
                ' ToList runs the query before ToUser, which cannot be translated to SQL; the
                ' group dictionary saves one lookup query per user.
                Return c.om_user_master.OrderBy(Function(u) u.display_name).ToList().Select(Function(u) ToUser(u, gs)).ToArray()
            End Using
        End Function

        Public Function GetUser(userID As Integer) As DTO.User
            Return GetUserWhere(Function(u) u.user_id = userID)
        End Function

        Public Function GetUser(loginName As String) As DTO.User
            Return GetUserWhere(Function(u) u.login_name = loginName)
        End Function

        ''' <summary>
        ''' Taking an expression rather than a delegate lets the filter run in the database; only
        ''' the first match is read.
        ''' </summary>
        Private Function GetUserWhere(where As Linq.Expressions.Expression(Of Func(Of om_user_master, Boolean))) As DTO.User
            Using c = Db()
                Dim u = c.om_user_master.Where(where).FirstOrDefault()
                If u Is Nothing Then Return Nothing
                ' Only the user's own group is loaded; when group_id is null the dictionary is
                ' empty and ToUser does not consult it.
                Return ToUser(u, c.om_group_master.Where(Function(g) g.group_id = u.group_id).ToDictionary(Function(g) g.group_id, Function(g) g.name))
            End Using
        End Function

        Private Shared Function ToUser(u As om_user_master, groups As Dictionary(Of Integer, String)) As DTO.User
            Dim groupName As String = ""
            ' TryGetValue sets groupName to Nothing when the id has no group row, which the If
            ' below turns back into "".
            If u.group_id.HasValue Then groups.TryGetValue(u.group_id.Value, groupName)
            Return New DTO.User With {.UserID = u.user_id, .DisplayName = u.display_name, .LoginName = u.login_name, .Password = u.password,
                .Email = u.email, .GroupId = If(u.group_id, 0), .GroupName = If(groupName, ""), .Gender = u.gender, .Role = u.role,
                .MobilePhone = u.mobile_phone, .BusinessPhone = u.business_phone, .Photo = u.photo, .CreatedDate = u.created_date,
                .LastLoggedIN = u.last_logged_in, .Active = If(u.active, False), .IsActiveDirectoryUser = If(u.is_activedirectoryuser, False),
                .HideOffline = u.hideoffline, .ClusterLinkserverID = u.cluster_linkserver_id, .ClusterUserID = u.cluster_user_id}
        End Function

        Public Function CheckUserNameExists(loginName As String) As Boolean
            Using c = Db()
                Return c.om_user_master.Any(Function(u) u.login_name = loginName)
            End Using
        End Function

        ''' <summary>
        ''' Adds an active user (to group "Others" when it has none) and returns its id.
        ''' </summary>
        Public Function AddUser(user As DTO.User) As Integer
            Using c = Db()
                If c.om_user_master.Any(Function(u) u.login_name = user.LoginName) Then Throw New LSProException(LSProException.CreateUserStatus.DuplicateUserName)
                ' This also changes the caller's DTO; if no group is named "Others",
                ' FirstOrDefault gives 0 and the user is stored with group 0.
                If user.GroupId <= 0 Then user.GroupId = (From g In c.om_group_master Where g.name = "Others" Select g.group_id).FirstOrDefault()
                ' Active starts True, and CopyUser can only set it to True, so a new user is
                ' always active whatever user.Active holds.
                Dim row As New om_user_master With {.created_date = If(user.CreatedDate, Now), .last_logged_in = user.LastLoggedIN, .active = True}
                CopyUser(user, row, True)
                c.om_user_master.Add(row)
                c.SaveChanges()
                Return row.user_id
            End Using
        End Function

        ''' <summary>
        ''' Saves what frmUser edits; an import also sets active, the Active Directory flag and the business
        ''' phone, and leaves an administrator's role as it is. A login name that another user has is refused.
        ''' </summary>
        Public Sub UpdateUser(user As DTO.User, fromImport As Boolean)
            Using c = Db()
                If c.om_user_master.Any(Function(u) u.login_name = user.LoginName AndAlso u.user_id <> user.UserID) Then Throw New LSProException(LSProException.CreateUserStatus.DuplicateUserName)
                Dim row = c.om_user_master.Single(Function(u) u.user_id = user.UserID)
                ' The stored role is kept before CopyUser overwrites it, so an import that brings
                ' "U" for an existing administrator still leaves "A".
                Dim role As String = row.role
                CopyUser(user, row, fromImport)
                If fromImport AndAlso role = "A" Then row.role = role
                c.SaveChanges()
            End Using
        End Sub

        ''' <summary>
        ''' With all False the business phone, the Active Directory flag and active are left as
        ''' stored. A False Active never clears active here.
        ''' </summary>
        Private Shared Sub CopyUser(user As DTO.User, row As om_user_master, all As Boolean)
            row.display_name = user.DisplayName : row.login_name = user.LoginName : row.password = user.Password
            row.email = user.Email : row.group_id = user.GroupId : row.gender = user.Gender
            row.mobile_phone = user.MobilePhone : row.role = user.Role
            If all Then
                row.business_phone = user.BusinessPhone
                row.is_activedirectoryuser = user.IsActiveDirectoryUser
                If user.Active Then row.active = True
            End If
        End Sub

        ''' <summary>
        ''' Deletes the users (and what they share with cluster link servers); administrators are skipped.
        ''' </summary>
        Public Sub DeleteUser(userIDs As IEnumerable(Of Integer))
            ' A materialized list lets Contains be translated into an IN query.
            Dim ids = userIDs.ToList()
            Using c = Db()
                ' Administrators are filtered out in the database, and gone holds only the ids
                ' really removed, so an administrator's shared-user rows survive too.
                Dim rows = c.om_user_master.Where(Function(u) ids.Contains(u.user_id) AndAlso u.role <> "A").ToList()
                Dim gone = rows.Select(Function(u) u.user_id).ToList()
                c.om_user_master.RemoveRange(rows)
                c.om_cluster_share_user.RemoveRange(c.om_cluster_share_user.Where(Function(s) gone.Contains(s.user_id)))
                c.SaveChanges()
            End Using
        End Sub

        Public Sub UpdatePhoto(userID As Integer, photo As String)
            Using c = Db()
                ' Single throws for an unknown user id, and nothing is saved.
                c.om_user_master.Single(Function(u) u.user_id = userID).photo = photo
                c.SaveChanges()
            End Using
        End Sub

        ''' <summary>
        ''' The local users as CSV rows: the property names are the header that the import reads back.
        ''' </summary>
        Public Function GetExportUserList() As Object()
            ' A null ClusterLinkserverID counts as 0, so only local users are exported. The
            ' anonymous type's property order sets the CSV column order, and MobilePhone goes out
            ' under the name Phone. Password is the stored hash.
            Return (From u In GetUserList() Where If(u.ClusterLinkserverID, 0) = 0
                    Select New With {u.LoginName, u.DisplayName, u.GroupName, u.Email, .Phone = u.MobilePhone, u.Gender, u.Password, u.Role}).ToArray()
        End Function
#End Region

#Region "Client settings and hide offline"
        ''' <summary>
        ''' The om_client_settings row with id 1; Nothing when none is stored.
        ''' </summary>
        Public Function GetClientSettings() As DTO.ClientSettings
            Using c = Db()
                ' The settings row is fixed at id 1; null columns below read as False or 0.
                Dim s = c.om_client_settings.FirstOrDefault(Function(o) o.client_setting_id = 1)
                If s Is Nothing Then Return Nothing
                Return New DTO.ClientSettings With {.CilentSettingId = s.client_setting_id, .VoiceServerIp = s.voice_server_ip, .Idle = If(s.idle, False),
                    .IdleMinutes = If(s.idle_minutes, 0), .ChangePassword = If(s.change_password, False)}
            End Using
        End Function

        Public Sub SaveClientSettings(settings As DTO.ClientSettings)
            Using c = Db()
                ' Updates the row with the DTO's id, or inserts one under that same id when none
                ' exists.
                Dim s = c.om_client_settings.FirstOrDefault(Function(o) o.client_setting_id = settings.CilentSettingId)
                If s Is Nothing Then
                    s = New om_client_settings With {.client_setting_id = settings.CilentSettingId}
                    c.om_client_settings.Add(s)
                End If
                s.voice_server_ip = settings.VoiceServerIp : s.idle = settings.Idle
                s.idle_minutes = settings.IdleMinutes : s.change_password = settings.ChangePassword
                c.SaveChanges()
            End Using
        End Sub

        ''' <summary>
        ''' How many users and groups hide while offline.
        ''' </summary>
        Public Function GetHideOfflineCount() As Integer
            Using c = Db()
                ' Users and groups are counted together: two hidden users and one hidden group
                ' give 3.
                Return c.om_user_master.Count(Function(u) u.hideoffline = True) + c.om_group_master.Count(Function(g) g.hideoffline = True)
            End Using
        End Function

        ''' <summary>
        ''' Exactly the groups and users with the given ids ("3,7") hide while offline.
        ''' </summary>
        Public Sub HideOfflineUsersOrGroups(groupIDs As String, userIDs As String)
            ' SplitIDs runs on both strings before any row is touched, so a non-numeric entry
            ' makes CInt throw and nothing is changed.
            SetHideOffline(SplitIDs(groupIDs), SplitIDs(userIDs))
        End Sub

        Public Sub RemoveAllHideOffline()
            ' Empty lists clear the flag on every group and user.
            SetHideOffline(New List(Of Integer), New List(Of Integer))
        End Sub

        Private Shared Function SplitIDs(ids As String) As List(Of Integer)
            ' Nothing is read as an empty string, and RemoveEmptyEntries skips blanks, so "3,,7"
            ' gives 3 and 7 and "" gives no ids.
            Return (If(ids, "")).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) CInt(s)).ToList()
        End Function

        ''' <summary>
        ''' Every group and user row is loaded and set, so those not listed become False; listed ids
        ''' with no row are ignored.
        ''' </summary>
        Private Sub SetHideOffline(groupIDs As List(Of Integer), userIDs As List(Of Integer))
            Using c = Db()
                For Each g In c.om_group_master
                    g.hideoffline = groupIDs.Contains(g.group_id)
                Next
                For Each u In c.om_user_master
                    u.hideoffline = userIDs.Contains(u.user_id)
                Next
                c.SaveChanges()
            End Using
        End Sub
#End Region

#Region "Cluster link servers"
        Public Function GetClusterLinkserverList() As DTO.ClusterLinkServer()
            Using c = Db()
                ' ToList closes the first query before ToClusterLinkServer runs its own query per
                ' link server on the same context; the list is ordered by the address as text.
                Return c.om_cluster_linkserver.OrderBy(Function(l) l.linkserver_ip).ToList().Select(Function(l) ToClusterLinkServer(c, l)).ToArray()
            End Using
        End Function

        Public Function GetClusterLinkserver(clusterLinkserverID As Integer) As DTO.ClusterLinkServer
            Using c = Db()
                Dim l = c.om_cluster_linkserver.FirstOrDefault(Function(o) o.cluster_linkserver_id = clusterLinkserverID)
                Return If(l Is Nothing, Nothing, ToClusterLinkServer(c, l))
            End Using
        End Function

        Private Shared Function ToClusterLinkServer(c As OMLSEntities, l As om_cluster_linkserver) As DTO.ClusterLinkServer
            ' The inner join drops share rows whose user no longer exists; the shared users come
            ' out by display name.
            Dim shared_ = (From s In c.om_cluster_share_user Join u In c.om_user_master On s.user_id Equals u.user_id
                           Where s.cluster_linkserver_id = l.cluster_linkserver_id Order By u.display_name
                           Select s.user_id, u.display_name, u.group_id, s.is_accepted).ToList()
            Return New DTO.ClusterLinkServer With {.ClusterLinkserverID = l.cluster_linkserver_id, .LinkserverIP = l.linkserver_ip,
                .UniqueIdentificationName = l.unique_identification_name, .UserType = l.user_type, .AcceptAllUsers = If(l.accept_all_users, False),
                .LoginSuccess = If(l.login_success, False), .StatusMessage = l.status_message, .AvailableNewUser = l.available_new_user,
                .ShareUser = shared_.Select(Function(s) New DTO.ShareUser With {.UserID = s.user_id, .DisplayName = s.display_name, .GroupID = s.group_id, .IsAccepted = If(s.is_accepted, False)}).ToList()}
        End Function

        ''' <summary>
        ''' Adds a cluster link server with the users shared with it and returns its id.
        ''' </summary>
        Public Function AddClusterLinkserver(ls As DTO.ClusterLinkServer) As Integer
            Using c = Db()
                ' Login result, status message and new-user flag are set only when adding; later
                ' updates through SaveClusterLinkserver do not touch them.
                Dim row As New om_cluster_linkserver With {.login_success = ls.LoginSuccess, .status_message = ls.StatusMessage, .available_new_user = ls.AvailableNewUser}
                c.om_cluster_linkserver.Add(row)
                ' SaveClusterLinkserver's first SaveChanges inserts the row, so
                ' cluster_linkserver_id is set by the time it is returned.
                SaveClusterLinkserver(c, row, ls)
                Return row.cluster_linkserver_id
            End Using
        End Function

        ''' <summary>
        ''' Saves what frmLinkServer edits: address, identification name, user type, accept-all and the shared users.
        ''' </summary>
        Public Sub UpdateClusterLinkserver(ls As DTO.ClusterLinkServer)
            Using c = Db()
                SaveClusterLinkserver(c, c.om_cluster_linkserver.Single(Function(o) o.cluster_linkserver_id = ls.ClusterLinkserverID), ls)
            End Using
        End Sub

        Private Shared Sub SaveClusterLinkserver(c As OMLSEntities, row As om_cluster_linkserver, ls As DTO.ClusterLinkServer)
            row.linkserver_ip = ls.LinkserverIP : row.unique_identification_name = ls.UniqueIdentificationName
            row.user_type = ls.UserType : row.accept_all_users = ls.AcceptAllUsers
            ' This save is needed before the share rows for a new link server, whose id exists
            ' only after the insert.
            c.SaveChanges()
            ' The id is copied into a plain local, which the delete query below captures.
            Dim id As Integer = row.cluster_linkserver_id
            c.om_cluster_share_user.RemoveRange(c.om_cluster_share_user.Where(Function(s) s.cluster_linkserver_id = id))
            ' A Nothing list leaves the link server sharing no users, since the old rows are
            ' already removed.
            If ls.ShareUser IsNot Nothing Then
                For Each s In ls.ShareUser
                    c.om_cluster_share_user.Add(New om_cluster_share_user With {.cluster_linkserver_id = id, .user_id = s.UserID, .is_accepted = If(s.IsAccepted, False)})
                Next
            End If
            c.SaveChanges()
        End Sub

        Public Sub UpdateClusterLinkserverIP(clusterLinkserverID As Integer, linkserverIP As String)
            Using c = Db()
                ' Changes only the address; the shared users and other fields stay as stored.
                c.om_cluster_linkserver.Single(Function(o) o.cluster_linkserver_id = clusterLinkserverID).linkserver_ip = linkserverIP
                c.SaveChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the link server, what is shared with it and its remote users.
        ''' </summary>
        Public Function DeleteClusterLinkserver(clusterLinkserverID As Integer) As Boolean
            Using c = Db()
                c.om_cluster_share_user.RemoveRange(c.om_cluster_share_user.Where(Function(s) s.cluster_linkserver_id = clusterLinkserverID))
                ' Remote users are the om_user_master rows carrying this link server's id, so they
                ' go with it; everything is removed in one SaveChanges.
                c.om_user_master.RemoveRange(c.om_user_master.Where(Function(u) u.cluster_linkserver_id = clusterLinkserverID))
                c.om_cluster_linkserver.RemoveRange(c.om_cluster_linkserver.Where(Function(o) o.cluster_linkserver_id = clusterLinkserverID))
                Return c.SaveChanges() > 0
            End Using
        End Function

        ''' <summary>
        ''' The remote users of every cluster link server.
        ''' </summary>
        Public Function GetClusterUserList() As DTO.ClusterUser()
            Using c = Db()
                ' The > 0 test excludes null as well as 0, so cluster_linkserver_id.Value below
                ' always has a value.
                Return (From u In c.om_user_master Where u.cluster_linkserver_id > 0 Order By u.display_name).ToList().
                    Select(Function(u) New DTO.ClusterUser With {.ClusterUserID = If(u.cluster_user_id, 0), .UserID = u.user_id,
                        .ClusterLinkserverID = u.cluster_linkserver_id.Value, .LoginName = u.login_name, .DisplayName = u.display_name,
                        .GroupName = u.cluster_group_name, .GroupID = If(u.group_id, 0), .IsMemberUser = If(u.cluster_user, False)}).ToArray()
            End Using
        End Function

        ''' <summary>
        ''' Saves frmLinkServer's remote users: each takes the local group chosen for it; the selected and the
        ''' newly accepted ones are members, the pending and unselected ones are not. The link server then has no
        ''' new users waiting.
        ''' </summary>
        Public Sub UpdateClusterUser(clusterLinkserverID As Integer, selectedUsers As List(Of DTO.User), unselectedUsers As List(Of DTO.User),
                                     pendingAcceptedUsers As List(Of DTO.User), acceptUsers As List(Of DTO.User))
            Using c = Db()
                ' The lists are applied in this order, so a user in more than one list ends with
                ' the last one's values: a user in both selectedUsers and unselectedUsers ends as
                ' a non-member. A Nothing list throws here.
                For Each l In {selectedUsers, acceptUsers, pendingAcceptedUsers, unselectedUsers}
                    ' Membership is decided by which list object is being walked, not by its
                    ' contents; a list passed as both selectedUsers and unselectedUsers counts as
                    ' members.
                    Dim member As Boolean = l Is selectedUsers OrElse l Is acceptUsers
                    For Each user In l
                        Dim id As Integer = user.UserID
                        ' Single throws for an unknown user id; since SaveChanges comes last, no
                        ' change from this call is kept.
                        Dim row = c.om_user_master.Single(Function(u) u.user_id = id)
                        row.group_id = user.GroupId
                        row.cluster_user = member
                    Next
                Next
                Dim ls = c.om_cluster_linkserver.FirstOrDefault(Function(o) o.cluster_linkserver_id = clusterLinkserverID)
                ' An unknown link server id is skipped, but the users' changes are still saved.
                If ls IsNot Nothing Then ls.available_new_user = False
                c.SaveChanges()
            End Using
        End Sub
#End Region

    End Class

End Namespace
