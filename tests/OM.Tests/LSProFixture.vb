Imports System.IO

' A temp folder with an ls.cfg for the test database OMLs_test (dropped first) is the current directory, and the
' link-server stand-in runs there on the same ls.cfg until the tests end. modCommon reads ls.cfg once per process (on
' first use), so this collection runs first.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("OM.Tests.LSProFirst", "OM.Tests")>

Public Class LSProFixture
    Implements IDisposable

    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "omtests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Admin As OMLogin
    Private ReadOnly home As String = Environment.CurrentDirectory
    Private ReadOnly standIn As Process

    Public Sub New()
        Directory.CreateDirectory(Dir)
        Dim opts = "DatabaseType=C;SQLConnection=localhost;Database=OMLs_test;Username=om;LinkServerID=7;Passw=" & EncryptStr("DB_PASSWORD", "CONFIG_KEY_PLACEHOLDER") & ";CompanyName=" & EncryptStr("Test Company", "OM") & ";LDAPHOSTNAME=localhost"
        File.WriteAllText(Path.Combine(Dir, "ls.cfg"), "<ConfigOpt>" & String.Concat(opts.Split(";"c).Select(Function(o) String.Format("<ConfigValues Name=""{0}"" Value=""{1}"" />", o.Split("="c)(0), o.Substring(o.IndexOf("=") + 1)))) & "</ConfigOpt>")
        Environment.CurrentDirectory = Dir
        Process.Start("mariadb", "-uom -pDB_PASSWORD -e ""DROP DATABASE IF EXISTS OMLs_test""").WaitForExit()
        If Answers() Then Throw New InvalidOperationException("Another link server already listens on port 8012.")
        Dim exe = Path.Combine(Path.GetDirectoryName(New Uri(GetType(LSProFixture).Assembly.CodeBase).LocalPath), "LinkServerService.exe")
        standIn = Process.Start(New ProcessStartInfo("sh", "-c ""MONO_IOMAP=all exec mono '" & exe & "' > standin.log 2>&1""") With {.WorkingDirectory = Dir, .UseShellExecute = False})
        For i = 1 To 240
            If standIn.HasExited OrElse Answers() Then Exit For
            Threading.Thread.Sleep(250)
        Next
        If standIn.HasExited OrElse Not Answers() Then Throw New InvalidOperationException("The stand-in did not start: " & File.ReadAllText("standin.log"))
        Data.Entity.Database.SetInitializer(New AfterCreateDatabaseIfNotExists(Of OMLSEntities))
        Admin = LSPro.ValidateUser("admin", "admin")
    End Sub

    Private Shared Function Answers() As Boolean
        Try
            Using New Net.Sockets.TcpClient("localhost", 8012)
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    ' A user made with the administrator's token (or the given one); password "pw", display name "Name " & name.
    Public Function NewUser(name As String, Optional group As String = "Others", Optional manager As Boolean = False, Optional token As String = Nothing, Optional mail As String = "") As User
        Return LSPro.CreateUser(If(token, Admin.AccessToken), name, "pw", mail, manager, group, "Name " & name, Gender.Female, "555")
    End Function

    ' A group's key, made as LSPro makes it (callers have no public way to get one).
    Public Function GroupKey(name As String) As String
        Using db As New OMLSEntities
            Return MobiFunc.Encrypt(db.om_group_master.Single(Function(g) g.name = name).group_id.ToString(), "KEY_SECRET_PLACEHOLDER")
        End Using
    End Function

    Public Function Refusal(act As Action) As String
        Return Assert.Throws(Of LSProException)(act).Message
    End Function

    ' "serverID_userID" of a user key: the destination the link server is given.
    Public Function Dest(userKey As String) As String
        Return MobiFunc.Decrypt(userKey, "KEY_SECRET_PLACEHOLDER")
    End Function

    ' What the stand-in kept for a destination: "flag packet" lines.
    Public Function Kept(destination As String) As String
        Return File.ReadAllText(Path.Combine(Dir, "Messages", destination & ".txt"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not standIn.HasExited Then standIn.Kill()
        standIn.WaitForExit()
        Environment.CurrentDirectory = home
        Directory.Delete(Dir, True)
    End Sub
End Class

<CollectionDefinition("LSPro")>
Public Class LSProCollection
    Implements ICollectionFixture(Of LSProFixture)
End Class

Public Class LSProFirst
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return collections.OrderBy(Function(c) c.DisplayName <> "LSPro")
    End Function
End Class
