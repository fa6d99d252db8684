Imports System.IO

''' <summary>
''' The Services view runs and stops the link server service through `sc` (stubs/sc on PATH, its state in a
''' temporary SC_STATE). The program's folder is the testhost's: the service exe and its DLLs are put there
''' for a run and removed after each test.
''' </summary>
<Collection("Admin")>
Public Class ServicesTests
    Implements IDisposable

    Private ReadOnly form As New Main
    Private ReadOnly folder As String = AdminFixture.ProgramFolder
    Private Shared ReadOnly serviceFiles As String() = {"LinkServerService.exe", "OM.dll", "EntityFramework.dll", "MySql.Data.dll", "MySql.Data.Entity.EF6.dll"}
    Private ReadOnly before As String()
    Private ReadOnly scState As String = Path.Combine(Path.GetTempPath(), "sc-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' What an interrupted run left in the shared testhost folder goes first.
        For Each f In serviceFiles
            File.Delete(Path.Combine(folder, f))
        Next
        before = Directory.GetFileSystemEntries(folder)
        Environment.SetEnvironmentVariable("SC_STATE", scState)
        ' A trial in force (the code's own stamps), so Run passes the licence check as written.
        Dim stamp = Call_("Encode", Now)
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("Software\Microsoft\Mtqsn", False)
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Rczse").SetValue("ZCS", stamp)
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\MEBUD").SetValue("DUB", stamp)
        form.Show()
        UI.Click(form, "btnServices_Click")
    End Sub

    Private Function Call_(name As String, ParamArray args As Object()) As Object
        Return GetType(Main).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, args)
    End Function

    Private Shared Function Answers() As Boolean
        Try
            Using New Net.Sockets.TcpClient("localhost", 8012)
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Run (toolbar) with the service's exe beside the program and, until it answers, an ls.cfg for it there:
    ''' the built-in database.
    ''' </summary>
    Private Function RunService() As List(Of String)
        Assert.False(Answers(), "Another link server already listens on port 8012.")
        Dim bin = Path.GetDirectoryName(New Uri(GetType(ServicesTests).Assembly.CodeBase).LocalPath)
        For Each f In serviceFiles
            If Not File.Exists(Path.Combine(folder, f)) Then File.Copy(Path.Combine(bin, f), Path.Combine(folder, f))
        Next
        Dim cfg = Path.Combine(folder, "ls.cfg")
        Dim adminCfg = File.ReadAllText(cfg)
        File.WriteAllText(cfg, "<ConfigOpt />")
        Try
            Dim messages = UI.Run(Sub() UI.Click(form, "tsbRun_Click"))
            For i = 1 To 240
                If Answers() Then Exit For
                Threading.Thread.Sleep(250)
            Next
            Return messages
        Finally
            File.WriteAllText(cfg, adminCfg)
        End Try
    End Function

    ''' <summary>
    ''' The library's caller is the example, in its own process: a WCF call made from this Windows Forms test process
    ''' under Mono now and then stalls until its timeout although the service has answered (README).
    ''' </summary>
    <Fact>
    Public Sub RunStartsTheServiceThatTheLibraryReaches()
        Assert.Empty(RunService())
        Assert.Equal("Running", form.lstView.Items(0).SubItems(1).Text)
        Assert.False(form.mnuServiceStart.Enabled)
        Assert.True(form.tsbStop.Enabled)
        Dim bin = Path.GetDirectoryName(New Uri(GetType(ServicesTests).Assembly.CodeBase).LocalPath)
        Dim example = Path.GetFullPath(Path.Combine(bin, "..", "..", "..", "..", "..", "examples", "OMExample", "bin", "Debug", "net48", "OMExample.exe"))
        Directory.CreateDirectory(scState)
        Using caller = Process.Start(New ProcessStartInfo("mono", """" & example & """") With {.WorkingDirectory = scState, .UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.Matches("Login ann\d+: Success", caller.StandardOutput.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsTheServiceAndRemovesIt()
        RunService()
        Assert.True(Answers())
        Assert.Empty(UI.Run(Sub() UI.Click(form, "tsbStop_Click")))
        Assert.False(Answers())
        Assert.Equal("", form.lstView.Items(0).SubItems(1).Text)
        Assert.NotEqual(0, Call_("RunSc", "query PrineRixLS"))
    End Sub

    <Fact>
    Public Sub RunWithoutTheServiceExeSaysSoAndInstallsNothing()
        Dim messages = UI.Run(Sub() UI.Click(form, "tsbRun_Click"))
        Assert.StartsWith("This application is not properly installed!", Assert.Single(messages))
        Assert.NotEqual(0, Call_("RunSc", "query PrineRixLS"))
        Assert.Equal("", form.lstView.Items(0).SubItems(1).Text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Call_("UninstallService", "PrineRixLS")
        form.Close()
        Environment.SetEnvironmentVariable("SC_STATE", Nothing)
        If Directory.Exists(scState) Then Directory.Delete(scState, True)
        For Each f In Directory.GetFileSystemEntries(folder).Except(before)
            If Directory.Exists(f) Then Directory.Delete(f, True) Else File.Delete(f)
        Next
    End Sub
End Class
