Imports OM.OMLSDB.DTO
Imports Col = LinkServerProManager.frmLinkServer.REMOTE_SHARE_USER

''' <summary>Main's Cluster Link Server view and frmLinkServer; what the link server service writes is put in as it does.</summary>
<Collection("Admin")>
Public Class ClusterTests
    Implements IDisposable

    ''' <summary>
    ''' The form is taken from My.Forms, and Dispose closes it after each test.
    ''' </summary>
    Private ReadOnly main As Main = Global.LinkServerProManager.My.MyProject.Forms.Main

    ''' <summary>
    ''' Every cluster link server is removed first, so rows from earlier tests cannot match Row. An
    ''' identification name, encrypted with the "OM" key, is set because an empty one disables the
    ''' view's menus.
    ''' </summary>
    Public Sub New()
        For Each ls In gLS.GetClusterLinkserverList()
            gLS.DeleteClusterLinkserver(ls.ClusterLinkserverID)
        Next
        ConfigOpt.SetOption("IdentificationName", EncryptStr("SITE-A", "OM"))
        UI.Run(Sub() main.Show())
        UI.Click(main, "btnClusterLinkServer_Click")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        main.Close()
    End Sub

    Private Shared Function GroupID(name As String) As Integer
        ' Reuses the group when it exists: when GetGroup returns Nothing, ?. gives Nothing and
        ' AddGroup's new id is used, so tests can run in any order.
        Return If(gLS.GetGroup(name)?.GroupID, gLS.AddGroup(New Group With {.GroupName = name}))
    End Function

    Private Shared Function LocalUser(login As String) As Integer
        ' Same lookup-or-create pattern for users; each link server built by Server shares this
        ' same cl_local user.
        Return If(gLS.GetUser(login)?.UserID, gLS.AddUser(New User With {.LoginName = login, .DisplayName = login, .Role = "U", .Active = True}))
    End Function

    ''' <summary>A link server sharing cl_local, with its service's login and remote users "name:remote group[:local group of a member]".</summary>
    Private Shared Function Server(ip As String, type As String, all As Boolean, login As Boolean, ParamArray remote As String()) As Integer
        Dim id = gLS.AddClusterLinkserver(New ClusterLinkServer With {.LinkserverIP = ip, .UserType = type, .AcceptAllUsers = all,
            .ShareUser = New List(Of ShareUser) From {New ShareUser With {.UserID = LocalUser("cl_local")}}})
        ' Login status and remote users are written straight through the entities, since only the
        ' service sets them.
        Using c As New OM.OMLSEntities(OM.SqlServerConnectionString("localhost", "OMLs_admin_test", "om", "DB_PASSWORD"))
            Dim ls = c.om_cluster_linkserver.Single(Function(l) l.cluster_linkserver_id = id)
            ls.login_success = login : ls.status_message = If(login, "Connected", Nothing) : ls.available_new_user = remote.Length > 0
            ' For "name:group[:local]", a third part marks the user as a cluster member, and an
            ' empty third part gives group 0. For example, "m2:X:" gives {"m2","X",""}, which is a
            ' member with group 0. "dave:ClSales" has two parts, so it is a non-member with group
            ' 0.
            For Each p In remote.Select(Function(s) s.Split(":"c))
                c.om_user_master.Add(New OM.om_user_master With {.login_name = p(0) & "@" & ip, .display_name = p(0), .cluster_linkserver_id = id,
                    .cluster_user_id = 7, .cluster_group_name = p(1), .cluster_user = p.Length > 2, .group_id = If(p.Length > 2 AndAlso p(2) <> "", GroupID(p(2)), 0)})
            Next
            c.SaveChanges()
        End Using
        Return id
    End Function

    Private Function Row(ip As String, Optional reload As Boolean = False) As ListViewItem
        ' Refresh reloads the list from the database; Single throws when the address is missing or
        ' listed twice.
        If reload Then UI.Click(main, "mnuClusterLinkserverRefresh_Click")
        Return main.lstvClusterLinkserver.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = ip)
    End Function

    Private Function Dialog(open As Action, fill As Action(Of frmLinkServer)) As List(Of String)
        Return UI.Run(open, Sub(f) fill(DirectCast(f, frmLinkServer)))
    End Function

    Private Shared Function Remote(id As Integer) As IEnumerable(Of String)
        ' One "display:IsMemberUser:GroupID" string per remote user of that link server.
        Return gLS.GetClusterUserList().Where(Function(u) u.ClusterLinkserverID = id).Select(Function(u) $"{u.DisplayName}:{u.IsMemberUser}:{u.GroupID}")
    End Function

    <Fact>
    Public Sub IdentificationNameIsShownSavedEncryptedAndRequired()
        ' With an empty name, opening the view is expected to store the first 12 characters of the
        ' host name, encrypted.
        ConfigOpt.SetOption("IdentificationName", "")
        UI.Click(main, "btnClusterLinkServer_Click")
        Assert.Equal(Left(Net.Dns.GetHostName(), 12), DecryptStr(ConfigOpt.GetOption("IdentificationName"), "OM"))
        Dim save = Function(name As String)
                       main.txtIdentificationName.Text = name
                       ' SingleOrDefault gives Nothing when no message was shown, and throws if
                       ' more than one was.
                       Return UI.Run(Sub() UI.Click(main, "btnSaveIdentification_Click")).SingleOrDefault()
                   End Function
        ' A blank name is refused, a new name asks for a service restart, and saving the same name
        ' again says nothing.
        Assert.Equal({"Identification Name is required!", "You will need to restart Link Server Pro Service for the changes to take effect.", Nothing},
                     {save(" "), save("SITE-B"), save("SITE-B")})
        Assert.Equal("SITE-B", DecryptStr(ConfigOpt.GetOption("IdentificationName"), "OM"))

        Server("10.2.0.1", "S", False, False)
        Row("10.2.0.1", True)
        ' The name is cleared only after the list is loaded, so the menus must be re-checked when
        ' the row is selected.
        ConfigOpt.SetOption("IdentificationName", "")
        Row("10.2.0.1").Selected = True
        Assert.False(main.mnuClusterLinkserverNew.Enabled OrElse main.mnuClusterLinkserverEdit.Enabled OrElse main.mnuClusterLinkserverDelete.Enabled)
    End Sub

    <Fact>
    Public Sub NewRequiresTheAddressAndStoresTheSharedUsers()
        ' Values are collected inside the dialog and asserted only after UI.Run returns.
        Dim alice = LocalUser("cl_alice"), seen As New List(Of Object)
        Assert.Empty(Dialog(Sub() UI.Click(main, "picAddClusterLinkserver_Click"), Sub(d)
            d.btnOk.PerformClick()
            seen.Add(d.errP.GetError(d.txtLinkserverIP))
            d.txtLinkserverIP.Text = "10.3.0.1"
            d.optAllUser.Checked = True
            Dim rows = d.dgvUsers.Rows.Cast(Of DataGridViewRow).ToList()
            ' With All users chosen, every row's tick column (cell 2) is expected to be ticked and
            ' locked.
            seen.Add(rows.All(Function(r) r.Cells(2).Value AndAlso r.Cells(2).ReadOnly))
            d.optSelectedUser.Checked = True
            ' Cell 0 holds the user id, so only alice's row stays ticked.
            rows.ForEach(Sub(r) r.Cells(2).Value = (r.Cells(0).Value = alice))
            ' Font can be Nothing; ?. then gives Nothing, which Where treats as not bold.
            seen.Add(rows.Where(Function(r) r.Cells(3).Style.Font?.Bold).Count())
            d.btnOk.PerformClick()
        End Sub))
        Assert.Equal({"Required!", True, 1}, seen)
        ' There is one shared user and the login flag is off, so the row shows the disconnected
        ' icon.
        Assert.Equal({"Local: 1", "DISCONNECT_LS"}, {Row("10.3.0.1").SubItems(1).Text, Row("10.3.0.1").ImageKey})
        ' The item's Tag holds the link server id.
        Assert.Equal({alice}, gLS.GetClusterLinkserver(Row("10.3.0.1").Tag).ShareUser.Select(Function(s) s.UserID))
    End Sub

    <Fact>
    Public Sub EditUpdatesTheAddressAndAcceptsRemoteUsersIntoLocalGroups()
        Dim sales = GroupID("ClSales"), support = GroupID("ClSupport"), seen As New List(Of Object)
        Dim id = Server("10.4.0.1", "S", False, True, "dave:ClSales", "erin:Marketing")
        Row("10.4.0.1", True).Selected = True
        Assert.Empty(Dialog(Sub() UI.Click(main, "mnuClusterLinkserverEdit_Click"), Sub(d)
            ' The first click starts editing, and a second click with an empty box must keep the
            ' box and Cancel visible.
            UI.Click(d, "btnEditLSIP_Click")
            d.txtLinkserverIP.Text = ""
            UI.Click(d, "btnEditLSIP_Click")
            seen.Add(d.txtLinkserverIP.Visible And d.btnCancelLSIP.Visible)
            d.txtLinkserverIP.Text = "10.4.0.2"
            ' The third click saves, and the label, the selected list row and the database must
            ' all show the new address.
            UI.Click(d, "btnEditLSIP_Click")
            seen.AddRange({d.lblLinkserverIP.Text, main.lstvClusterLinkserver.SelectedItems(0).Text, gLS.GetClusterLinkserver(id).LinkserverIP})
            Dim erin = d.dgvClusterUsers.Rows(1)
            ' Rows follow insertion order, so row 1 is erin. Accepting her before a group is
            ' chosen flags "Group required!", and picking ClSupport in the cell's editing combo
            ' clears it.
            erin.Cells(Col.Accept).Value = True
            seen.Add(erin.Cells(Col.ErrorImage).ToolTipText)
            d.dgvClusterUsers.CurrentCell = erin.Cells(Col.Group)
            DirectCast(d.dgvClusterUsers.EditingControl, ComboBox).SelectedValue = support
            seen.AddRange({erin.Cells(Col.ErrorImage).ToolTipText, erin.Cells(Col.Group).FormattedValue})
            ' Accepting all remote users is expected to take dave too, into ClSales, and to show
            ' "Remote: All".
            d.chkAllUserAccept.Checked = True
            d.btnOk.PerformClick()
        End Sub))
        Assert.Equal({True, "10.4.0.2", "10.4.0.2", "10.4.0.2", "Group required!", "", "ClSupport"}, seen)
        Assert.Equal({$"dave:True:{sales}", $"erin:True:{support}"}, Remote(id))
        Assert.Equal("Local: 1, Remote: All", Row("10.4.0.2").SubItems(1).Text)
    End Sub

    <Fact>
    Public Sub DeleteAsksFirstAndRemovesTheLinkServer()
        Dim id = Server("10.6.0.1", "S", False, True, "gina:X")
        Row("10.6.0.1", True).Selected = True
        ' UI.Run answers the confirmation with Yes, so the link server and its remote users are
        ' removed.
        Assert.Equal({"Are you sure to delete this cluster linkserver ?"}, UI.Run(Sub() UI.Click(main, "mnuClusterLinkserverDelete_Click")))
        Assert.Empty(main.lstvClusterLinkserver.Items)
        Assert.Null(gLS.GetClusterLinkserver(id))
        Assert.Empty(Remote(id))
    End Sub

    <Fact>
    Public Sub ListShowsSharedUsersStatusAndWaitingUsers()
        Server("10.7.0.1", "A", False, False)
        Server("10.7.0.2", "S", False, True, "h1:X", "h2:X")
        Server("10.7.0.3", "A", True, True)
        ' Connected icons are expected only while the status text says RUNNING; setting it to
        ' STOPPED later turns them to Disconnected.
        main.ToolStripLSStatus.Text = "Link Server Status: RUNNING"
        ' Only the first lookup refreshes, and that one load lists all three servers.
        Dim rows = {"10.7.0.1", "10.7.0.2", "10.7.0.3"}.Select(Function(ip) Row(ip, ip.EndsWith("1"))).ToList()
        ' Type "A" shows "Local: All". Remote shows All when all users are accepted, or else the
        ' count of waiting users.
        Assert.Equal({"Local: All", "Local: 1, Remote: 2", "Local: All, Remote: All"}, rows.Select(Function(i) i.SubItems(1).Text))
        Assert.Equal({"DISCONNECT_LS::False", "CONNECT_LS:Connected:True", "CONNECT_LS:Connected:False"}, rows.Select(Function(i) $"{i.ImageKey}:{i.SubItems(2).Text}:{i.Font.Bold}"))
        Assert.Equal("1", main.lblCLSNewUserCount.Text)
        main.ToolStripLSStatus.Text = "Link Server Status: STOPPED!"
        Assert.Equal("DISCONNECT_LS:Disconnected", Row("10.7.0.3", True).ImageKey & ":" & Row("10.7.0.3").SubItems(2).Text)
    End Sub

    <Fact>
    Public Sub OkSplitsRemoteUsersIntoSelectedPendingAcceptedAndUnselected()
        Dim sales = GroupID("ClSales"), tip As String = Nothing
        ' m1 is a member with local group ClSales, and m2 is a member with no local group; n1 and
        ' n2 are waiting non-members.
        Dim id = Server("10.8.0.1", "S", False, True, "m1:X:ClSales", "m2:X:", "n1:X", "n2:X")
        Row("10.8.0.1", True).Selected = True
        Dialog(Sub() UI.Click(main, "lstvClusterLinkserver_DoubleClick"), Sub(d)
            Dim rows = d.dgvClusterUsers.Rows
            tip = rows(1).Cells(Col.ErrorImage).ToolTipText
            ' n1 is accepted with a group, while n2 only gets a group without being accepted.
            rows(2).Cells(Col.Accept).Value = True
            rows(2).Cells(Col.Group).Value = sales
            rows(3).Cells(Col.Group).Value = sales
            d.btnOk.PerformClick()
        End Sub)
        Assert.Equal("Group required!", tip)
        ' m2 keeps member status with group 0, n1 becomes a member in ClSales, and n2 stays
        ' unaccepted but keeps the group it was given.
        Assert.Equal({$"m1:True:{sales}", "m2:False:0", $"n1:True:{sales}", $"n2:False:{sales}"}, Remote(id))
    End Sub
End Class
