''' <summary>User Import Export > Import from Active Directory, against the directory stand-in of stubs/ldap.</summary>
<Collection("Admin")>
Public Class DirectoryImportTests
    <Fact>
    Public Sub ImportsTheEnabledDirectoryUsers()
        Dim main As New Main
        Dim f As New frmUserImportExport
        ' Main is handed to the wizard through its private field, so the host name can be checked
        ' on Main afterwards.
        f.GetType().GetField("_parent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(f, main)
        f.Show()
        f.rdoADUserImport.Checked = True
        ' The first Next only moves to the directory settings page.
        UI.Click(f, "btnNext_Click")
        f.txtLDAPHostName.Text = "localhost"
        f.rdoADSpecifiedAccount.Checked = True
        ' Both missing fields are reported in one message, each followed by a line break.
        Assert.Equal({"Login ID is required" & Environment.NewLine & "Password is required" & Environment.NewLine}, UI.Run(Sub() UI.Click(f, "btnNext_Click")))
        f.txtADLoginID.Text = "CN=Administrator,CN=Users,DC=local"
        f.txtADPassword.Text = "wrong"
        ' A wrong password gives exactly one message, and the wizard stays on the settings panel.
        Assert.Single(UI.Run(Sub() UI.Click(f, "btnNext_Click")))
        Assert.True(f.pnlADImportMain.Visible)

        f.txtADPassword.Text = "Admin#1"
        Assert.Empty(UI.Run(Sub() UI.Click(f, "btnNext_Click")))
        Dim users = CType(f.dgvADUsersList.DataSource, List(Of ImportUser))
        Assert.Equal({"Administrator", "jsmith", "kwong", "lab(2)", "mlee"}, users.Select(Function(u) u.LoginName))
        Dim kwong = users.Single(Function(u) u.LoginName = "kwong")
        Assert.Equal({"kwong", "555-0903", "M", "Others"}, {kwong.DisplayName, kwong.Phone, kwong.Gender, kwong.GroupName})
        ' A directory user is expected to be given a non-empty password on listing.
        Assert.NotEmpty(kwong.Password)

        users.ForEach(Sub(u) u.IsSelect = True)
        Assert.Empty(UI.Run(Sub() UI.Click(f, "btnImport_Click")))
        Dim mlee = gLS.GetUser("mlee")
        Assert.Equal({"Mary Lee", "mlee@corp.local", "555-0102", "F", "Research"}, {mlee.DisplayName, mlee.Email, mlee.MobilePhone, mlee.Gender, gLS.GetGroup(mlee.GroupId).GroupName})
        Assert.True(mlee.IsActiveDirectoryUser)
        ' A successful import stores the host name in the config and copies it to Main's box.
        Assert.Equal("localhost", ConfigOpt.GetOption("LDAPHOSTNAME"))
        Assert.Equal("localhost", main.txtLDAPHostName.Text)
        f.Close()
    End Sub
End Class
