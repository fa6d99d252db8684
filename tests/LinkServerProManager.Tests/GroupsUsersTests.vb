Imports OM.OMLSDB.DTO

''' <summary>Main's Groups and Users views with frmGroup and frmUser, filled as a user does.</summary>
<Collection("Admin")>
Public Class GroupsUsersTests
    Implements IDisposable

    ''' <summary>
    ''' A new Main per test, shown in the constructor and closed in Dispose.
    ''' </summary>
    Private ReadOnly m As New Main

    Public Sub New()
        UI.Run(Sub() m.Show())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m.Close()
    End Sub

    ''' <summary>
    ''' Invokes a private Main method by name with the given arguments, passed in order.
    ''' </summary>
    Private Function Call_(name As String, ParamArray args As Object()) As Object
        Return GetType(Main).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m, args)
    End Function

    ''' <summary>Runs a Main handler (or key); its dialogs go to fill, and one whose fill fails is closed.</summary>
    Private Function Dlg(Of T As Form)(handler As Object, Optional fill As Action(Of T) = Nothing) As List(Of String)
        Dim err As Exception = Nothing
        ' A Keys value is sent through Main's OnKeyDown, and anything else is taken as a handler
        ' name. Without fill, any dialog other than a message box makes fill throw, so such a test
        ' fails.
        Dlg = UI.Run(Sub() If TypeOf handler Is Keys Then Call_("OnKeyDown", New KeyEventArgs(handler)) Else UI.Click(m, handler), Sub(f)
            Try
                fill(CType(f, T))
            Catch ex As Exception
                ' The error is kept and the dialog closed, so that the action can return; the
                ' error is then rethrown outside the timer tick.
                err = ex
                f.Close()
            End Try
        End Sub)
        If err IsNot Nothing Then Throw err
    End Function

    ''' <summary>Presses OK; a dialog that OK left open is closed.</summary>
    Private Shared Sub Ok(d As Form)
        UI.Click(d, "btnOk_Click")
        ' Close makes sure UI.Run's action returns even when validation kept the dialog open.
        d.Close()
    End Sub

    ''' <summary>Selects only the rows of these groups or logins.</summary>
    Private Function Pick(ParamArray names As String()) As ListViewItem
        For Each i As ListViewItem In m.lstView.Items
            ' In the user view (Tag "USER") rows are matched by login in column 1, and elsewhere
            ' by item text.
            i.Selected = names.Contains(If(m.lstView.Tag = "USER", i.SubItems(1).Text, i.Text))
        Next
        Return m.lstView.SelectedItems.Cast(Of ListViewItem).FirstOrDefault()
    End Function

    Private Function Row(text As String) As ListViewItem
        ' FindItemWithText matches items whose text begins with the given text.
        Return m.lstView.FindItemWithText(text)
    End Function

    Private Shared Function NewUser(login As String, Optional group As Integer = 0) As Integer
        Return gLS.AddUser(New User With {.LoginName = login, .DisplayName = login, .GroupId = group, .Role = "U", .Password = "x"})
    End Function

    <Fact>
    Public Sub GroupNewEditAndList()
        UI.Click(m, "btnGroups_Click")
        ' A group name containing braces must be listed as typed in the dialog's user list.
        Dim seen As New List(Of Object), brace = gLS.AddGroup(New Group With {.GroupName = "gu {1}"})
        Dlg(Of frmGroup)("mnuGroupNew_Click", Sub(d)
            d.btnOk.PerformClick()
            ' The comma is expected to be stored as a space, giving "gu Team".
            d.txtGroupName.Text = "gu,Team"
            d.optGrandGroup.Checked = True
            d.lstUsers.FindItemWithText("Others").Checked = True
            seen.AddRange({d.errP.GetError(d.txtGroupName), d.lstUsers.FindItemWithText("Others").Font.Bold, d.lstUsers.FindItemWithText("gu {1}")?.Text})
            Ok(d)
        End Sub)
        Assert.Equal({"Required!", True, "gu {1}", "Grant: Others"}, seen.Append(Row("gu Team").SubItems(1).Text))
        Pick("gu Team")
        Dlg(Of frmGroup)("mnuGroupEdit_Click", Sub(d)
            ' Editing is expected to reopen with Others still ticked; this becomes seen(3).
            seen.Add(d.lstUsers.CheckedItems(0).Text)
            d.optDeniedGroup.Checked = True
            Ok(d)
        End Sub)
        Assert.Equal({"Others", "Deny: Others", "DG"}, {seen(3), Row("gu Team").SubItems(1).Text, gLS.GetGroup("gu Team").FilterType})
        UI.Click(m, "btnGroups_Click")
        ' After a reload the caption still comes from the stored filter, and a group without a
        ' filter shows "".
        Assert.Equal({"Deny: Others", ""}, {Row("gu Team").SubItems(1).Text, Row("Others").SubItems(1).Text})
        gLS.DeleteGroup(brace)
    End Sub

    <Fact>
    Public Sub GroupWithUsersIsNotDeleted()
        Dim id = gLS.AddGroup(New Group With {.GroupName = "gu Busy"}), uid = NewUser("gu_busy", id)
        UI.Click(m, "btnGroups_Click")
        Pick("gu Busy")
        ' Yes is answered to the confirmation, but the group still has a user, so it is refused
        ' and stays listed.
        Assert.Equal({"Are you sure to delete this item ?", "Group cannot be deleted, because some user(s) still belong to them."}, Dlg(Of Form)("mnuGroupDelete_Click"))
        Assert.NotNull(Row("gu Busy"))
        gLS.DeleteUser({uid})
        Dlg(Of Form)("mnuGroupDelete_Click")
        Assert.Equal({Nothing, Nothing}, {Row("gu Busy"), gLS.GetGroup(id)})
    End Sub

    <Fact>
    Public Sub UserNewEditAndAdministrator()
        UI.Click(m, "btnUsers_Click")
        Dim others = gLS.GetGroup("Others").GroupID, errors As Object = Nothing
        Dim messages = Dlg(Of frmUser)("mnuUserNew_Click", Sub(d)
            d.btnOk.PerformClick()
            ' Every empty required field is expected to show the same "Required!" error, so
            ' Distinct leaves one value.
            errors = {d.txtDisplayName, d.cboGroup, d.txtLoginname, d.txtPassword, d.txtCPassword}.Select(Function(c) d.errP.GetError(c)).Distinct().ToArray()
            d.txtDisplayName.Text = "Gu Ann" : d.cboGroup.SelectedValue = others : d.txtLoginname.Text = "gu_ann" : d.txtMobilePhone.Text = "555-0170"
            d.txtPassword.Text = "p1" : d.txtCPassword.Text = "p2" : d.optFemale.Checked = True : d.chkManager.Checked = True
            ' The presses are queued with BeginInvoke to run after this fill returns. The first
            ' shows the mismatch message, and the second, with matching passwords, saves.
            d.BeginInvoke(Sub()
                              d.btnOk.PerformClick()
                              d.txtCPassword.Text = "p1"
                              Ok(d)
                          End Sub)
        End Sub)
        Assert.Equal({"Required!"}, errors)
        Assert.Equal({"Password & Confirm Password are not matching!"}, messages)
        Dim r = Pick("gu_ann"), u = gLS.GetUser("gu_ann"), hash = gLS.Md5AddSecret("p1")
        ' A female manager gets FEMALE_MANAGER and role "M".
        Assert.Equal({"Gu Ann", "FEMALE_MANAGER", "Others", "555-0170"}, {r.Text, r.ImageKey, r.SubItems(2).Text, r.SubItems(3).Text})
        Assert.Equal({hash, "M", "F"}, {u.Password, u.Role, u.Gender})
        Dlg(Of frmUser)("mnuUserEdit_Click", Sub(d)
            d.txtDisplayName.Text = "Gu Anne"
            Ok(d)
        End Sub)
        ' r is the same list item, updated in place; an edit that leaves the password alone keeps
        ' the stored hash.
        Assert.Equal({"Gu Anne", hash}, {r.Text, gLS.GetUser("gu_ann").Password})
        Pick("gu_ann")
        ' Renaming to an existing login is refused, and both the list and the database keep the
        ' old values.
        Assert.Equal({"Username already exists. Please enter a different user name."}, Dlg(Of frmUser)("mnuUserEdit_Click", Sub(d)
            d.txtLoginname.Text = "admin"
            d.BeginInvoke(Sub() Ok(d))
        End Sub))
        Assert.Equal({"gu_ann", "Gu Anne"}, {Pick("gu_ann").SubItems(1).Text, gLS.GetUser("gu_ann").DisplayName})
        Pick("admin")
        Dlg(Of frmUser)("mnuUserEdit_Click", Sub(d)
            d.cboGroup.SelectedValue = others
            Ok(d)
        End Sub)
        ' Editing admin keeps the ADMIN icon and role "A".
        Assert.Equal({"ADMIN", "A"}, {Pick("admin").ImageKey, gLS.GetUser("admin").Role})
    End Sub

    <Fact>
    Public Sub PhotoIsStoredAndRemoved()
        Dim id = NewUser("gu_pic"), src = IO.Path.Combine(IO.Path.GetTempPath(), "gu_pic.jpg")
        Using b As New Drawing.Bitmap(200, 100) : b.Save(src, Drawing.Imaging.ImageFormat.Jpeg) : End Using
        Dim profile = IO.Path.Combine(Global.LinkServerProManager.My.MyProject.Application.Info.DirectoryPath, "Profile"), shown As Drawing.Size, cleared As Boolean
        UI.Click(m, "btnUsers_Click")
        Pick("gu_pic")
        ' Typed as Form because two dialogs arrive here: frmUser, and the open file dialog that
        ' the photo click raises.
        Dlg(Of Form)("mnuUserEdit_Click", Sub(d)
            If TypeOf d Is frmUser Then
                d.BeginInvoke(Sub()
                                  UI.Click(d, "picbUserPhoto_Click")
                                  shown = SizeOf(CType(d, frmUser).picbUserPhoto.ImageLocation)
                                  Ok(d)
                              End Sub)
            Else ' the open file dialog
                ' The file dialog is filled through its editable combo box, then its Open button
                ' is pressed.
                d.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = src
                d.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
            End If
        End Sub)
        Dim photo = gLS.GetUser(id).Photo, files = {IO.Path.Combine(profile, photo), IO.Path.Combine(profile, "mini", photo)}
        ' The name is the user id, then "U", then 14 digits and ".jpg"; for example, id 42 gives
        ' "42U" followed by the digits.
        Assert.Matches("^" & id & "U\d{14}\.jpg$", photo)
        ' The full copy keeps 200x100. The mini copy is 50x25, and the photo box shows a 50x25
        ' image.
        Assert.Equal({New Drawing.Size(50, 25), New Drawing.Size(200, 100), shown}, files.Select(AddressOf SizeOf).Prepend(shown))
        Dlg(Of frmUser)("mnuUserEdit_Click", Sub(d)
            UI.Click(d, "picDeleteUPhoto_Click")
            cleared = d.picbUserPhoto.Image Is Nothing
            Ok(d)
        End Sub)
        Assert.Equal({"", "True"}, {gLS.GetUser(id).Photo, cleared.ToString()})
        ' Deleting the photo must also remove both files from the Profile folders.
        Assert.DoesNotContain(files, AddressOf IO.File.Exists)
    End Sub

    Private Shared Function SizeOf(file As String) As Drawing.Size
        ' Using disposes the image so the file is not left locked for the later deletion.
        Using i = Drawing.Image.FromFile(file)
            Return i.Size
        End Using
    End Function

    <Fact>
    Public Sub DeleteRemovesSelectedUsersButNotAdministrators()
        NewUser("gu_d1") : NewUser("gu_d2")
        UI.Click(m, "btnUsers_Click")
        Pick("gu_d1", "gu_d2", "admin")
        Assert.Equal({"Are you sure to delete this item(s) ?"}, Dlg(Of Form)("mnuUserDelete_Click"))
        ' Admin stays selected and stored, while the two ordinary users are deleted.
        Assert.Equal({"admin"}, m.lstView.SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
        Assert.Equal({False, False, True}, {"gu_d1", "gu_d2", "admin"}.Select(AddressOf gLS.CheckUserNameExists))
    End Sub

    <Fact>
    Public Sub KeysActOnTheListShown()
        UI.Click(m, "btnGroups_Click")
        Dim edited As New List(Of Object)
        ' Ctrl+N opens a new group (Tag 0), while Ctrl+E and Enter edit the selected one. Picking
        ' after each key points the next key at "gu Keys".
        For Each k In {Keys.Control Or Keys.N, Keys.Control Or Keys.E, Keys.Enter}
            Dlg(Of frmGroup)(k, Sub(d)
                d.txtGroupName.Text = "gu Keys"
                edited.Add(d.Tag)
                Ok(d)
            End Sub)
            Pick("gu Keys")
        Next
        Assert.Equal({0, Row("gu Keys").Tag, Row("gu Keys").Tag}, edited)
        ' Delete asks first, and UI.Run answers Yes.
        Dlg(Of Form)(Keys.Delete)
        Assert.Null(Row("gu Keys"))
    End Sub

    <Fact>
    Public Sub CaptionIconKeyAndUserLimit()
        Assert.Equal({"Grant: ", "Deny: ", ""}, {"GG", "DG", ""}.Select(Function(c) Call_("getFilterCaption", c)))
        ' Each code is split into gender and role characters. "MA" gives ADMIN regardless of
        ' gender, and "-U" gives MALE.
        Assert.Equal({"FEMALE_MANAGER", "ADMIN", "FEMALE", "MALE", "MALE_MANAGER"},
                     {"FM", "MA", "FU", "-U", "MM"}.Select(Function(a) Call_("GetGenderKey", a(0).ToString(), a(1).ToString())))
        UI.Click(m, "btnUsers_Click")
        Dim n = m.lstView.Items.Count
        For Each max In {-1, n, n + 1}
            ' The value is converted with CLng, the type the field is set with. New stays enabled
            ' when the limit is -1 or above the count, and is disabled only when it equals the
            ' count n.
            GetType(Main).GetField("MaxUsers", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(m, CLng(max))
            UI.Click(m, "btnUsers_Click")
            Assert.Equal(max <> n, m.mnuUserNew.Enabled)
        Next
    End Sub
End Class
