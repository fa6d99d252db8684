''' <summary>The Plugins view on a temporary Plugins folder. Open is untested: its URL goes straight to Process.Start.</summary>
<Collection("Admin")>
Public Class PluginTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh form per test instance; xUnit builds a new PluginTests for every test, so the
    ''' constructor and Dispose bracket each one.
    ''' </summary>
    Private ReadOnly form As New Main
    ''' <summary>
    ''' A GUID-named temp folder keeps tests from sharing plugin folders, and Dispose deletes the
    ''' whole tree, installed plugins and built zips included.
    ''' </summary>
    Private ReadOnly root As String = P(IO.Path.GetTempPath(), "plugins-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly plugins As String = P(root, "Plugins")

    ''' <summary>
    ''' Plugins exists before the form shows. The two private path fields are written after Show, so
    ''' any value the form gives them while loading is replaced by the temp folders.
    ''' </summary>
    Public Sub New()
        IO.Directory.CreateDirectory(plugins)
        UI.Run(Sub() form.Show())
        Field("PluginPhysicalPath").SetValue(form, plugins)
        ' TempPlugins is only named here, not created; the invalid-zip test checks that nothing
        ' escapes to root/P.
        Field("PluginExtractPath").SetValue(form, P(root, "TempPlugins"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        IO.Directory.Delete(root, True)
    End Sub

    Private Const Restart = "You will need to restart Link Server Pro Service for the changes to take effect."

    ''' <summary>
    ''' Looks up a private instance field of Main by name; an unknown name yields Nothing, so
    ''' SetValue or GetValue then throws.
    ''' </summary>
    Private Shared Function Field(name As String) As Reflection.FieldInfo
        Return GetType(Main).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    End Function

    Private Shared Function P(ParamArray parts As String()) As String
        Return IO.Path.Combine(parts)
    End Function

    ''' <summary>A plugin.xml with its elements in the order PluginXMLReader reads them.</summary>
    Private Shared Sub Xml(folder As String, name As String, version As String)
        IO.Directory.CreateDirectory(folder)
        ' Writes the description as "About " plus the name and a fixed author, which is where the
        ' list test's expected columns come from.
        IO.File.WriteAllText(P(folder, "plugin.xml"), $"<plugin><name>{name}</name><description>About {name}</description><author>Ann</author><version>{version}</version></plugin>")
    End Sub

    ''' <summary>name.zip holding one folder, name, as InstallPlugin expects; build fills it.</summary>
    Private Function Zip(name As String, build As Action(Of String)) As String
        ' Each zip gets its own GUID folder under root, so the four invalid cases built in one
        ' loop never overwrite each other, and Dispose removes them.
        Dim dir = P(root, Guid.NewGuid().ToString("N"))
        ' build creates dir/in/name, and zipping "in" recursively makes name the archive's single
        ' top folder. For example, Zip("gamma-1", …) gives root/<guid>/gamma-1.zip holding
        ' gamma-1/Install/plugin.xml.
        build(P(dir, "in", name))
        Dim file = P(dir, name & ".zip")
        Call New ICSharpCode.SharpZipLib.Zip.FastZip().CreateZip(file, P(dir, "in"), True, "")
        Return file
    End Function

    Private Function Install(zipFile As String) As List(Of String)
        ' The Plugins view is opened first, then the path is typed. The list returned is what the
        ' tests compare with the expected message texts.
        UI.Click(form, "btnPlugin_Click")
        form.txtPluginPath.Text = zipFile
        Return UI.Run(Sub() UI.Click(form, "btnInstallPlugin_Click"))
    End Function

    <Fact>
    Public Sub ListShowsEachPluginFolderWithItsXmlAndLogo()
        Xml(P(plugins, "alpha"), "Alpha", "1.0")
        Using bmp As New Drawing.Bitmap(16, 16)
            Drawing.Graphics.FromImage(bmp).Clear(Drawing.Color.Red)
            bmp.Save(P(plugins, "alpha", "logo.bmp"), Drawing.Imaging.ImageFormat.Bmp)
        End Using
        IO.Directory.CreateDirectory(P(plugins, "beta"))
        IO.File.WriteAllText(P(plugins, "beta", "plugin.xml"), "<plugin><author>Bob</author><name>Beta</name><version>2.0</version><description>About Beta</description></plugin>")
        For Each folder In {"plain", "bin", "_svn", ".svn"}
            IO.Directory.CreateDirectory(P(plugins, folder))
        Next
        UI.Click(form, "btnPlugin_Click")
        ' Rows are sorted by text so the assertion does not depend on the order the view lists
        ' folders.
        Dim items = form.lstvPlugin.Items.Cast(Of ListViewItem).OrderBy(Function(i) i.Text).ToList()
        Assert.Equal({"Alpha|About Alpha|1.0|Ann", "Beta|About Beta|2.0|Bob", "plain|||"}, items.Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))
        ' The centre pixel (8,8) of the first row's small image must be red, tying logo.bmp to
        ' Alpha's row.
        Dim icon = CType(form.lstvPlugin.SmallImageList.Images(items(0).ImageIndex), Drawing.Bitmap)
        Assert.Equal(Drawing.Color.Red.ToArgb(), icon.GetPixel(8, 8).ToArgb())
        Assert.Equal("3 Records", form.ToolStripStatusLabel.Text)
    End Sub

    <Fact>
    Public Sub InstallPutsTheZipsInstallFolderIntoPluginsAndListsIt()
        ' The zip is named gamma-1 but the plugin folder must be Gamma, taken from plugin.xml.
        Assert.Equal({"The plugin Gamma installed. " & vbCrLf & Restart}, Install(Zip("gamma-1", Sub(d) Xml(P(d, "Install"), "Gamma", "1.0"))))
        Assert.True(IO.File.Exists(P(plugins, "Gamma", "plugin.xml")))
        Assert.Equal("Gamma", form.lstvPlugin.Items.Cast(Of ListViewItem).Single().Text)
    End Sub

    <Fact>
    Public Sub InvalidZipsAreRefusedAndInstallNothing()
        ' Each key is the exact reason line expected. Version "0" is refused, and the name "../P"
        ' would resolve to root/P, which is what the final assertion checks is absent.
        Dim cases As New Dictionary(Of String, Action(Of String)) From {
            {"Install folder missing", Sub(d) Xml(P(d, "Setup"), "P", "1.0")},
            {"Plugin XML file missing", Sub(d) Xml(P(d, "Install", "sub"), "P", "1.0")},
            {"Plugin XML: Invalid Version Number", Sub(d) Xml(P(d, "Install"), "P", "0")},
            {"Plugin XML: Invalid Plugin Name", Sub(d) Xml(P(d, "Install"), "../P", "1.0")}}
        For Each c In cases
            Assert.Equal({"Not a valid Plugin File: " & vbCrLf & "        - " & c.Key}, Install(Zip("bad", c.Value)))
        Next
        Assert.Empty(IO.Directory.GetDirectories(plugins))
        Assert.False(IO.Directory.Exists(P(root, "P")))
    End Sub

    <Fact>
    Public Sub UpdatesNewerThanTheInstalledVersionApplyInVersionOrder()
        Xml(P(plugins, "Delta"), "Delta", "1.0")
        Install(Zip("Delta", Sub(d)
            Xml(P(d, "Install"), "Delta", "20")
            For Each v In {"10", "9", "0.5"}
                Xml(P(d, "Update", "u" & v), "Delta", v)
                IO.File.WriteAllText(P(d, "Update", "u" & v, v & ".txt"), v)
            Next
        End Sub))
        ' 9 then 10 (10 last); 0.5 is older than 1.0; the Install folder is not copied once updates applied.
        Dim installed As New PluginXMLReader
        installed.ReadXMLAttributesfromXMLFile(P(plugins, "Delta", "plugin.xml"))
        Assert.Equal("10", installed.Version)
        ' Ordinal order puts "10.txt" before "9.txt" because '1' sorts before '9'.
        Assert.Equal({"10.txt", "9.txt", "plugin.xml"}, IO.Directory.GetFiles(P(plugins, "Delta")).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub InstallAspxOfAReinstallOrNewInstallRunsOnceAndIsDeleted(reinstall As Boolean)
        ' ran.txt lies outside Plugins. Reading exactly "ran;" proves the page ran once, both when
        ' Echo is a reinstall and when it is new.
        Dim ran = P(root, "ran.txt")
        If reinstall Then Xml(P(plugins, "Echo"), "Echo", "1.0")
        Install(Zip("Echo", Sub(d)
            Xml(P(d, "Install"), "Echo", "1.0")
            ' The page appends to the marker path through a C# verbatim string.
            IO.File.WriteAllText(P(d, "Install", "Install.aspx"), "<%@ Page Language=""C#"" %><% System.IO.File.AppendAllText(@""" & ran & """, ""ran;""); %>")
        End Sub))
        Assert.Equal("ran;", IO.File.ReadAllText(ran))
        Assert.False(IO.File.Exists(P(plugins, "Echo", "Install.aspx")))
        ' After the install, the form's PluginUpdateServer field must hold Nothing.
        Assert.Null(Field("PluginUpdateServer").GetValue(form))
    End Sub

    <Fact>
    Public Sub DeleteAsksThenRemovesThePluginFolder()
        Xml(P(plugins, "Zeta"), "Zeta", "1.0")
        UI.Click(form, "btnPlugin_Click")
        ' Zeta is the only plugin, so item 0 is the one deleted.
        form.lstvPlugin.Items(0).Selected = True
        Assert.Equal({"Are you sure to delete this plugin ?"}, UI.Run(Sub() UI.Click(form, "mnuPluginDelete_Click")))
        Assert.False(IO.Directory.Exists(P(plugins, "Zeta")))
        Assert.Empty(form.lstvPlugin.Items)
    End Sub

    <Fact>
    Public Sub PortSaveRefusesZeroAndBusyPortsAndStoresAFreeOne()
        ' The option starts at 14220 and is set back and stored in Finally, so later tests see the
        ' same port whatever fails here.
        ConfigOpt.SetOption("PLUGINPORTNO", "14220")
        Try
            UI.Click(form, "btnPlugin_Click")
            Dim save = Function(text As String)
            form.txtPluginPortNo.Text = text
            Return UI.Run(Sub() UI.Click(form, "btnSavePluginSettings_Click"))
                       End Function
            Assert.Equal({"Invalid Port No"}, save("0"))
            ' Port 0 lets the system pick a free port. Listening on it makes the busy check fail,
            ' and after Stop the same number is free and saves.
            Dim busy As New Net.Sockets.TcpListener(Net.IPAddress.Any, 0)
            busy.Start()
            Dim port = CType(busy.LocalEndpoint, Net.IPEndPoint).Port
            Assert.Equal({"Port number """ & port & """ is busy."}, save(CStr(port)))
            busy.Stop()
            Assert.Equal({Restart}, save(CStr(port)))
            Assert.Equal(CStr(port), ConfigOpt.GetOption("PLUGINPORTNO"))
            UI.Click(form, "btnServices_Click")
            ' The Services view's third column must show the fixed TCP:14221 entry followed by the
            ' saved plugin port.
            Assert.Equal("TCP:14221, " & port, form.lstView.Items(0).SubItems(2).Text)
        Finally
            ConfigOpt.SetOption("PLUGINPORTNO", "14220")
            ConfigOpt.Store()
        End Try
    End Sub
End Class
