' Login of directory users (CheckValidation -> ValidateActiveDirectory) against the directory stand-in of stubs/ldap,
' with LDAPHOSTNAME = localhost in the fixture's ls.cfg. Directory passwords: Pass#1.
<Collection("LSPro")>
Public Class DirectoryLoginTests
    ''' <summary>
    ''' The shared fixture runs in the "LSPro" collection, so these tests share its database and its
    ''' link-server process with the other LSPro tests.
    ''' </summary>
    Private ReadOnly f As LSProFixture

    Public Sub New(fixture As LSProFixture)
        f = fixture
    End Sub

    ''' <summary>
    ''' Returns the stored row of a login as display name, e-mail, mobile phone, notes, gender,
    ''' group name and directory flag, in that order, or Nothing when no row has that login; the
    ''' tests use it to check what a login copied from the directory into the database.
    ''' </summary>
    Private Shared Function Row(login As String) As String()
        Using db As New OMLSEntities
            Dim u = db.om_user_master.SingleOrDefault(Function(x) x.login_name = login)
            If u Is Nothing Then Return Nothing
            Return {u.display_name, u.email, u.mobile_phone, u.notes, u.gender, db.om_group_master.Single(Function(g) g.group_id = u.group_id).name, CStr(u.is_activedirectoryuser)}
        End Using
    End Function

    <Fact>
    Public Sub DirectoryUserIsCreatedOnValidateUser()
        Dim ok = LSPro.ValidateUser("mlee", "Pass#1")
        Assert.Equal({"Success", "Mary Lee", "Research", "Female"}, {ok.Status.ToString(), ok.DisplayName, ok.GroupName, ok.Gender.ToString()})
        Assert.Equal({"Mary Lee", "mlee@corp.local", "555-0102", "Lab lead", "F", "Research", "True"}, Row("mlee"))
    End Sub

    <Fact>
    Public Sub DirectoryUserLogsInThroughTheLinkServer()
        Dim login = LSPro.Login("kwong", "Pass#1")
        Assert.Equal({"Success", "kwong", "Others", "Male"}, {login.Status.ToString(), login.DisplayName, login.GroupName, login.Gender.ToString()})
        Assert.Equal("555-0903", Row("kwong")(2))
    End Sub

    <Fact>
    Public Sub DatabaseUserTakesTheDirectoryPassword()
        ' NewUser stores the database password "pw", but the user also exists in the directory:
        ' "Pass#1" is accepted and "pw" is refused.
        f.NewUser("jsmith")
        Assert.Equal(LoginStatus.Success, LSPro.ValidateUser("jsmith", "Pass#1").Status)
        Assert.Equal(LoginStatus.InvalidLogin, LSPro.ValidateUser("jsmith", "pw").Status)
    End Sub

    <Fact>
    Public Sub WrongOrEmptyPasswordIsRefusedAfterEveryCandidatePath()
        ' The failed attempts show only as lines written to Console.Out, so output is captured
        ' here and the old writer is put back in Finally even when the assertion throws.
        Dim out As New IO.StringWriter, was = Console.Out
        Console.SetOut(out)
        Try
            Assert.Equal(LoginStatus.InvalidLogin, LSPro.ValidateUser("Administrator", "wrong").Status)
        Finally
            Console.SetOut(was)
        End Try
        ' Each error line reads "*** Error in ValidateAD: <path> - <message>"; the prefix is 25
        ' characters, so the substring is the path that was tried.
        Dim tried = out.ToString().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.StartsWith("*** Error in ValidateAD: ")).Select(Function(l) l.Substring(25, l.IndexOf(" - ") - 25))
        Dim ldap = {"LDAP://localhost", "LDAP://localhost/cn=Users", "LDAP://localhost", "LDAP://DC=localhost", "LDAP://cn=Users,DC=localhost", "LDAP://DC=localhost", "LDAP://localhost/DC=localhost", "LDAP://localhost/cn=Users,DC=localhost", "LDAP://localhost"}
        ' The expected order is the nine LDAP paths, then the same nine with GC.
        Assert.Equal(ldap.Concat(ldap.Select(Function(p) p.Replace("LDAP:", "GC:"))), tried)
        Assert.Equal(LoginStatus.InvalidLogin, LSPro.ValidateUser("Administrator", "").Status)
        ' A refused directory login leaves no database row behind.
        Assert.Null(Row("Administrator"))
    End Sub

    <Fact>
    Public Sub SearchFilterEscapesTheLoginName()
        ' The login contains parentheses and must still find its directory entry.
        Assert.Equal("Lab Two", LSPro.ValidateUser("lab(2)", "Pass#1").DisplayName)
    End Sub
End Class
