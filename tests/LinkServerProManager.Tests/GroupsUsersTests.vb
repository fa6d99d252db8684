Imports OM.OMLSDB.DTO

''' <summary>Main's Groups and Users views with frmGroup and frmUser, filled as a user does.</summary>
<Collection("Admin")>
Public Class GroupsUsersTests
    Implements IDisposable

    Private ReadOnly m As New Main

    Public Sub New()
        UI.Run(Sub() m.Show())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m.Close()
    End Sub

    Private Function Call_(name As String, ParamArray args As Object()) As Object
        Return GetType(Main).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m, args)
    End Function

    ''' <summary>Runs a Main handler; its dialog (or the open file dialog) goes to fill.</summary>
    Private Function Dlg(handler As String, Optional fill As Action(Of Object) = Nothing) As List(Of String)
        Return UI.Run(Sub() UI.Click(m, handler), Sub(f) fill(f))
    End Function

    ''' <summary>Selects only the rows with these names (groups) or logins (users); returns the first.</summary>
    Private Function Pick(ParamArray names As String()) As ListViewItem
        For Each i As ListViewItem In m.lstView.Items
            i.Selected = names.Contains(If(m.lstView.Tag = "USER", i.SubItems(1).Text, i.Text))
        Next
        Return m.lstView.SelectedItems.Cast(Of ListViewItem).FirstOrDefault()
    End Function

    Private Function Row(text As String) As ListViewItem
        Return m.lstView.Items.Cast(Of ListViewItem).SingleOrDefault(Function(i) i.Text = text)
    End Function

    <Fact>
    Public Sub GroupNewEditAndList()
        UI.Click(m, "btnGroups_Click")
        Dim seen As New List(Of Object)
        Dlg("mnuGroupNew_Click", Sub(d)
            d.btnOk.PerformClick()
            d.txtGroupName.Text = "gu,Team"
            d.optGrandGroup.Checked = True
            d.lstUsers.FindItemWithText("Others").Checked = True
            seen.AddRange({d.errP.GetError(d.txtGroupName), d.lstUsers.FindItemWithText("Others").Font.Bold})
            d.btnOk.PerformClick()
        End Sub)
        Assert.Equal({"Required!", True}, seen)
        Assert.Equal("Grant: Others", Row("gu Team").SubItems(1).Text)
        Pick("gu Team")
        Dlg("mnuGroupEdit_Click", Sub(d)
            seen.Add(d.lstUsers.CheckedItems(0).Text)
            d.optDeniedGroup.Checked = True
            d.btnOk.PerformClick()
        End Sub)
        Assert.Equal("Others", seen(2))
        Assert.Equal("Deny: Others", Row("gu Team").SubItems(1).Text)
        Assert.Equal("DG", gLS.GetGroup("gu Team").FilterType)
        UI.Click(m, "btnGroups_Click")
        Assert.Equal({"Deny: Others", ""}, {Row("gu Team").SubItems(1).Text, Row("Others").SubItems(1).Text})
    End Sub

    <Fact>
    Public Sub GroupWithUsersIsNotDeleted()
        Dim id = gLS.AddGroup(New Group With {.GroupName = "gu Busy"})
        Dim uid = gLS.AddUser(New User With {.LoginName = "gu_busy", .DisplayName = "gu_busy", .GroupId = id, .Role = "U"})
        UI.Click(m, "btnGroups_Click")
        Pick("gu Busy")
        Assert.Equal({"Are you sure to delete this item ?", "Group cannot be deleted, because some user(s) still belong to them."}, Dlg("mnuGroupDelete_Click"))
        Assert.NotNull(Row("gu Busy"))
        gLS.DeleteUser({uid})
        Dlg("mnuGroupDelete_Click")
        Assert.Null(Row("gu Busy"))
        Assert.Null(gLS.GetGroup(id))
    End Sub

    <Fact>
    Public Sub UserNewEditAndAdministrator()
        UI.Click(m, "btnUsers_Click")
        Dim others = gLS.GetGroup("Others").GroupID, errors As Object = Nothing
        Dim messages = Dlg("mnuUserNew_Click", Sub(d)
            d.btnOk.PerformClick()
            errors = {d.txtDisplayName, d.cboGroup, d.txtLoginname, d.txtPassword, d.txtCPassword}.Select(Function(c) d.errP.GetError(c)).Distinct().ToArray()
            d.txtDisplayName.Text = "Gu Ann" : d.cboGroup.SelectedValue = others : d.txtLoginname.Text = "gu_ann" : d.txtMobilePhone.Text = "555-0170"
            d.txtPassword.Text = "p1" : d.txtCPassword.Text = "p2" : d.optFemale.Checked = True : d.chkManager.Checked = True
            d.BeginInvoke(Sub()
                              d.btnOk.PerformClick()
                              d.txtCPassword.Text = "p1"
                              d.btnOk.PerformClick()
                          End Sub)
        End Sub)
        Assert.Equal({"Required!"}, errors)
        Assert.Equal({"Password & Confirm Password are not matching!"}, messages)
        Dim r = Pick("gu_ann")
        Assert.Equal({"Gu Ann", "FEMALE_MANAGER", "Others", "555-0170"}, {r.Text, r.ImageKey, r.SubItems(2).Text, r.SubItems(3).Text})
        Dim u = gLS.GetUser("gu_ann")
        Assert.Equal({gLS.Md5AddSecret("p1"), "M", "F"}, {u.Password, u.Role, u.Gender})

        Dlg("mnuUserEdit_Click", Sub(d)
            d.txtDisplayName.Text = "Gu Anne"
            d.btnOk.PerformClick()
        End Sub)
        Assert.Equal("Gu Anne", r.Text)
        Assert.Equal(gLS.Md5AddSecret("p1"), gLS.GetUser("gu_ann").Password)
        Pick("admin")
        Dlg("mnuUserEdit_Click", Sub(d)
            d.cboGroup.SelectedValue = others
            d.btnOk.PerformClick()
        End Sub)
        Assert.Equal({"ADMIN", "A"}, {Pick("admin").ImageKey, gLS.GetUser("admin").Role})
    End Sub

    <Fact>
    Public Sub PhotoIsStoredAndRemoved()
        Dim id = gLS.AddUser(New User With {.LoginName = "gu_pic", .DisplayName = "gu_pic", .Role = "U", .Password = "x"})
        Dim src = IO.Path.Combine(IO.Path.GetTempPath(), "gu_pic.jpg")
        Using b As New Drawing.Bitmap(200, 100) : b.Save(src, Drawing.Imaging.ImageFormat.Jpeg) : End Using
        Dim profile = IO.Path.Combine(Global.LinkServerProManager.My.MyProject.Application.Info.DirectoryPath, "Profile")
        Dim shown As Drawing.Size
        UI.Click(m, "btnUsers_Click")
        Pick("gu_pic")
        Dlg("mnuUserEdit_Click", Sub(d)
            If TypeOf d Is frmUser Then
                d.BeginInvoke(Sub()
                                  UI.Click(d, "picbUserPhoto_Click")
                                  shown = SizeOf(d.picbUserPhoto.ImageLocation)
                                  d.btnOk.PerformClick()
                                  d.Close()
                              End Sub)
            Else ' the open file dialog
                Dim all = Descendants(d)
                all.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.Text = "").Text = src
                all.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
            End If
        End Sub)
        Assert.Equal(New Drawing.Size(50, 25), shown)
        Dim photo = gLS.GetUser(id).Photo, files = {IO.Path.Combine(profile, photo), IO.Path.Combine(profile, "mini", photo)}
        Assert.Matches("^" & id & "U\d{14}\.jpg$", photo)
        Assert.Equal({New Drawing.Size(200, 100), shown}, files.Select(AddressOf SizeOf))
        Dlg("mnuUserEdit_Click", Sub(d)
            UI.Click(d, "picDeleteUPhoto_Click")
            d.btnOk.PerformClick()
        End Sub)
        Assert.Equal("", gLS.GetUser(id).Photo)
        Assert.DoesNotContain(files, AddressOf IO.File.Exists)
    End Sub

    Private Shared Function SizeOf(file As String) As Drawing.Size
        Using i = Drawing.Image.FromFile(file)
            Return i.Size
        End Using
    End Function

    Private Shared Function Descendants(c As Control) As List(Of Control)
        Dim list = c.Controls.Cast(Of Control).ToList()
        Return list.Concat(list.SelectMany(AddressOf Descendants)).ToList()
    End Function

    <Fact>
    Public Sub DeleteRemovesSelectedUsersButNotAdministrators()
        gLS.AddUser(New User With {.LoginName = "gu_d1", .DisplayName = "gu_d1", .Role = "U"})
        gLS.AddUser(New User With {.LoginName = "gu_d2", .DisplayName = "gu_d2", .Role = "M"})
        UI.Click(m, "btnUsers_Click")
        Pick("gu_d1", "gu_d2", "admin")
        Assert.Equal({"Are you sure to delete this item(s) ?"}, Dlg("mnuUserDelete_Click"))
        Assert.Equal({"admin"}, m.lstView.SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
        Assert.Equal({False, False, True}, {"gu_d1", "gu_d2", "admin"}.Select(AddressOf gLS.CheckUserNameExists))
    End Sub

    <Fact>
    Public Sub KeysActOnTheListShown()
        UI.Click(m, "btnGroups_Click")
        Dim edited As New List(Of Object)
        Dim key = Sub(k As Keys) UI.Run(Sub() Call_("OnKeyDown", New KeyEventArgs(k)), Sub(f)
            f.txtGroupName.Text = "gu Keys"
            edited.Add(f.Tag)
            f.btnOk.PerformClick()
        End Sub)
        key(Keys.Control Or Keys.N)
        Pick("gu Keys")
        key(Keys.Control Or Keys.E)
        key(Keys.Enter)
        Assert.Equal({0, Row("gu Keys").Tag, Row("gu Keys").Tag}, edited)
        key(Keys.Delete)
        Assert.Null(Row("gu Keys"))
    End Sub

    <Fact>
    Public Sub CaptionIconKeyAndUserLimit()
        Assert.Equal({"Grant: ", "Deny: ", ""}, {"GG", "DG", ""}.Select(Function(c) Call_("getFilterCaption", c)))
        Assert.Equal({"FEMALE_MANAGER", "ADMIN", "FEMALE", "MALE", "MALE_MANAGER"},
                     {"FM", "MA", "FU", "-U", "MM"}.Select(Function(a) Call_("GetGenderKey", a(0).ToString(), a(1).ToString())))
        UI.Click(m, "btnUsers_Click")
        Dim n = m.lstView.Items.Count
        For Each max In {-1, n, n + 1}
            GetType(Main).GetField("MaxUsers", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(m, CLng(max))
            UI.Click(m, "btnUsers_Click")
            Assert.Equal(max <> n, m.mnuUserNew.Enabled)
        Next
    End Sub
End Class
