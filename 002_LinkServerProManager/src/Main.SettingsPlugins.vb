Imports System.Data.OleDb
Imports System.IO
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Text

Imports OM.OMLSDB.DTO
Imports System.Net.Sockets
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Data.Odbc
Imports System.IO.Compression
Imports System.Xml
Imports System.Xml.XPath
Imports OM.OMLSDB.Validation
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.Net
Imports OM.WSHosting
Imports System.Web


Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the settings form in a fixed order. It shows a message and focuses the first bad
    ''' field, and every such early exit, like any exception, leaves the Boolean result at its
    ''' default False. Only when all checks pass are the values written to the registry and
    ''' ConfigOpt and stored, and True is returned. The two save buttons use that result to decide
    ''' whether to restart the service or advise a restart.
    ''' </summary>
    Private Function SaveSettings() As Boolean
        Try

            Dim AllSavedOK As Boolean = True
            ' The company name is required only once either registration ID box has text; Trim
            ' makes whitespace-only input count as empty.
            If Trim(txtLSRegID.Text).Length > 0 Or Trim(txtOMRegID.Text).Length > 0 Then
                If Trim(txtCompanyName.Text).Length = 0 Then
                    MsgBox("Company Name is required!")
                    txtCompanyName.Focus()
                    Exit Function
                End If
            End If

            ' The log path is checked only while chat logging is on, but it is saved further down
            ' whatever the checkbox state.
            If chkLog.Checked Then
                If System.IO.Directory.Exists(txtLogPath.Text) = False Then
                    MsgBox("Please provide a valid Path")
                    txtLogPath.Focus()
                    Exit Function
                End If

            End If

            If chkEncryption.Checked And optCustomKey.Checked Then
                If Trim(txtCustomKey.Text).Length = 0 Then
                    MsgBox("Custom Key is required!")
                    txtCustomKey.Focus()
                    Exit Function
                End If
            End If

            ' The server and access key are required only with the central connection on; both
            ' values are still saved when it is off.
            If chkCSConnect.Checked Then
                If Trim(txtChatServer.Text).Length = 0 Then
                    MsgBox("Server is required!")
                    txtChatServer.Focus()
                    Exit Function

                End If

                If Trim(txtAccessKey.Text).Length = 0 Then
                    MsgBox("Access Key is required!")
                    txtAccessKey.Focus()
                    Exit Function
                End If

            End If

            ' LDAPHOSTNAME becomes an empty string whenever AD authentication is off or the box is
            ' empty. It is set before the license check, so ConfigOpt already holds the new value
            ' when a later check exits early.
            Dim LDAPHostName As String = String.Empty
            If chkADAuthentication.Checked Then
                If Not String.IsNullOrEmpty(txtLDAPHostName.Text) Then
                    LDAPHostName = txtLDAPHostName.Text.Trim()
                End If
            End If
            ConfigOpt.SetOption("LDAPHOSTNAME", LDAPHostName)

            ' When the license check fails, the function always exits without saving. It exits
            ' silently if AllSavedOK is False after the call, after naming the first empty
            ' registration ID otherwise, or with no message when both IDs are filled.
            If Not CheckVersionLicense(AllSavedOK) Then
                If Not AllSavedOK Then Exit Function
                If Trim(txtLSRegID.Text).Length = 0 Then
                    MsgBox("Link Server Registration ID is required!")
                    txtLSRegID.Focus()
                    Exit Function
                End If

                If Trim(txtOMRegID.Text).Length = 0 Then
                    MsgBox("Outlook Messenger Registration ID is required!")
                    txtOMRegID.Focus()
                    Exit Function
                End If
                Exit Function
            Else
                ' With a passing license check the txtLSRegID value may be empty, but once given,
                ' txtOMRegID must accompany it.
                If Trim(txtLSRegID.Text).Length > 0 AndAlso Trim(txtOMRegID.Text).Length = 0 Then
                    MsgBox("Outlook Messenger Registration ID is required!")
                    txtOMRegID.Focus()
                    Exit Function
                End If
            End If

            'Save Registration Key
            Dim subKey As RegistryKey
            ' CreateSubKey opens the key, or creates it, under HKEY_LOCAL_MACHINE, which needs
            ' write access to that hive. Only txtLSRegID is kept there; the other registration
            ' values go to ConfigOpt.
            subKey = Registry.LocalMachine.CreateSubKey("Software\Microsoft\Mtqsn")
            subKey.SetValue("MTN", EncryptStr(txtLSRegID.Text, "OM"))
            subKey.Close()

            'Save Registration Key
            ConfigOpt.SetOption("CompanyName", EncryptStr(txtCompanyName.Text, "OM"))
            ConfigOpt.SetOption("OMRegID", EncryptStr(txtOMRegID.Text, "OM"))

            'Save Chat log
            ConfigOpt.SetOption("ChatLog", CType(chkLog.Checked, String))

            'Save Chat log path
            ConfigOpt.SetOption("ChatLogPath", txtLogPath.Text)

            'Save Central Logging connection
            If chkCSConnect.Checked Then
                ' CS is stored as "Y" or an empty string rather than Boolean text, and Proxy below
                ' follows the same convention.
                ConfigOpt.SetOption("CS", "Y")
            Else
                ConfigOpt.SetOption("CS", "")
            End If
            ConfigOpt.SetOption("CSServer", txtChatServer.Text.Trim())
            ConfigOpt.SetOption("Access", EncryptStr(Trim(txtAccessKey.Text), "OM"))

            'Save Encryption Setting
            If chkEncryption.Checked Then
                ' EncType is "S" for the system key with EncText cleared, or "C" with the
                ' encrypted custom key. It is empty when encryption is off, and in that case
                ' EncText keeps whatever it held before.
                If optSystemKey.Checked Then
                    ConfigOpt.SetOption("EncType", "S")
                    ConfigOpt.SetOption("EncText", "")
                Else
                    ConfigOpt.SetOption("EncType", "C")
                    ConfigOpt.SetOption("EncText", EncryptStr(Trim(txtCustomKey.Text), "OM"))
                End If
            Else
                ConfigOpt.SetOption("EncType", "")
            End If

            'Save proxy setting
            If chkProxy.Checked Then
                ConfigOpt.SetOption("Proxy", "Y")
            Else
                ConfigOpt.SetOption("Proxy", "")
            End If
            ConfigOpt.SetOption("ProxyServer", Trim(txtProxyServer.Text))
            ' Val reads the leading number, so "8080" and "8080x" both store "8080", and text with
            ' no leading digits stores "0".
            ConfigOpt.SetOption("ProxyPort", CStr(Val(txtProxyPort.Text)))
            ConfigOpt.SetOption("ProxyUser", Trim(txtProxyUser.Text))
            ConfigOpt.SetOption("ProxyPw", EncryptStr(txtProxyPassword.Text.Trim(), "OM"))

            ' Store runs only after every SetOption call above, and ResetTBButtons and GetMaxUsers
            ' are reached only after a successful store.
            ConfigOpt.Store()
            ResetTBButtons()
            GetMaxUsers()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)

        End Try
    End Function

#Region "Radio Button & Checkbox events"

    ''' <summary>
    ''' The service is restarted only when SaveSettings returned True, so a failed check or an
    ''' exception never restarts it.
    ''' </summary>
    Private Sub btnLSSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLSSave.Click
        If SaveSettings() Then
            RestartLSservice()
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If SaveSettings() Then
            MsgBox("You will need to restart Link Server Pro Service for the changes to take effect.", MsgBoxStyle.Information, "Linkserver Promanager")
        End If
    End Sub

    Private Sub chkProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProxy.CheckedChanged
        gbProxy.Enabled = chkProxy.Checked
    End Sub

    Private Sub chkEncryption_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEncryption.CheckedChanged
        gbEncrypt.Enabled = chkEncryption.Checked
    End Sub
#End Region

    Private Sub optCustomKey_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCustomKey.CheckedChanged
        txtCustomKey.Enabled = optCustomKey.Checked
    End Sub

    Private Sub chkLog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLog.CheckedChanged
        txtLogPath.Enabled = chkLog.Checked
        btnLogBrowse.Enabled = chkLog.Checked
    End Sub

    Private Sub btnLSReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLSReset.Click
        ' Reset reruns the toolbar refresh handler with Nothing for both sender and event
        ' arguments, so that handler must not depend on them.
        tsbRefresh_Click(Nothing, Nothing)
    End Sub

    Private Sub chkCSConnect_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCSConnect.CheckedChanged
        EnableChatServer()
    End Sub

    ''' <summary>
    ''' The proxy checkbox is usable only while the central connection is on. gbProxy follows
    ''' chkProxy.Checked separately, so unticking the connection leaves the proxy group's enabled
    ''' state as it was.
    ''' </summary>
    Private Sub EnableChatServer()
        Dim bTr As Boolean = chkCSConnect.Checked

        txtChatServer.Enabled = bTr
        txtAccessKey.Enabled = bTr
        chkProxy.Enabled = bTr

    End Sub


    ''' <summary>
    ''' Reads PLUGINPORTNO with a default of 14220. A stored value that does not parse leaves portno
    ''' at 0, so the box stays empty and the save button keeps its state; the panel is then shown
    ''' and the list rebuilt.
    ''' </summary>
    Private Sub btnPlugin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlugin.Click
        txtPluginPortNo.Text = ""
        Dim portno As Integer = 0
        Integer.TryParse(ConfigOpt.GetOption("PLUGINPORTNO", "14220"), portno)
        If portno > 0 Then
            txtPluginPortNo.Text = CStr(portno)
            btnSavePluginSettings.Enabled = False
        End If
        resetButtons()
        lblBtnPlugin.BorderStyle = BorderStyle.FixedSingle
        If Me.pnlPlugin.Visible = False Then Me.pnlPlugin.Visible = True
        ResizePluginCtrl()
        LoadPlugin()
    End Sub

    Private Sub ResizePluginCtrl()
        Me.lstvPlugin.Width = Me.pnlPlugin.Width - 50
    End Sub

    ''' <summary>
    ''' Rebuilds the plugin list from the subfolders of PluginPhysicalPath, one row per folder, with
    ''' columns from its plugin.xml when present and its logo.bmp as the icon. When the folder is
    ''' missing it returns before clearing anything, so the old rows stay.
    ''' </summary>
    Private Sub LoadPlugin()
        If Not System.IO.Directory.Exists(Me.PluginPhysicalPath) Then Return
        Dim dInfo As New IO.DirectoryInfo(Me.PluginPhysicalPath)
        Dim pathArray() As IO.DirectoryInfo = dInfo.GetDirectories()
        Dim i As Integer
        Dim logoPath As String
        Dim pluginXMLPath As String
        Dim lvi As ListViewItem
        Dim xmlAttributes As New PluginXMLReader
        Dim iml As New ImageList
        Dim imageArray() As Image
        Dim pluginName As String = String.Empty
        Dim pluginDescription As String = String.Empty
        Dim pluginVersion As String = String.Empty
        Dim pluginAuthor As String = String.Empty
        Dim iconCount As Integer = 0
        Try

            Cursor.Current = Cursors.WaitCursor
            Me.mnuPluginOpen.Enabled = False
            Me.mnuPluginDelete.Enabled = False
            ResetTBButtons()
            ' The main list view lstView, not lstvPlugin, is the one tagged "PLUGIN".
            Me.lstView.Tag = "PLUGIN"
            lstvPlugin.Items.Clear()
            lstvPlugin.Columns.Clear()
            lstvPlugin.Sorting = Windows.Forms.SortOrder.None
            lstvPlugin.LargeImageList = Nothing
            lstvPlugin.SmallImageList = Nothing
            lstvPlugin.ContextMenuStrip = Me.cmsPlugin
            lstvPlugin.Columns.Add("Name", 155, HorizontalAlignment.Left)
            lstvPlugin.Columns.Add("Description", 200, HorizontalAlignment.Left)
            lstvPlugin.Columns.Add("Version", 100, HorizontalAlignment.Center)
            lstvPlugin.Columns.Add("Author", 150, HorizontalAlignment.Left)

            ' Key "0" at index 0 is the generic plugin icon, which every folder without a logo
            ' uses.
            iml.Images.Add(CStr(iconCount), ListViewSmallImageList.Images.Item("PLUGIN"))

            ' Folder names are compared in lower case, so the version-control folders and bin are
            ' skipped in any casing.
            For i = 0 To pathArray.Length - 1
                Dim pluginSubFolderName As String = pathArray(i).Name.ToLower()
                If pluginSubFolderName = "_svn" Then Continue For
                If pluginSubFolderName = ".svn" Then Continue For
                If pluginSubFolderName = "bin" Then Continue For
                pluginXMLPath = System.IO.Path.Combine(pathArray(i).FullName, "plugin.xml")
                ' The fields are reset on each pass, so a folder without plugin.xml shows its
                ' folder name with empty columns instead of values from the previous folder.
                pluginName = pathArray(i).Name
                pluginDescription = String.Empty
                pluginVersion = String.Empty
                pluginAuthor = String.Empty
                If System.IO.File.Exists(pluginXMLPath) Then
                    xmlAttributes.ReadXMLAttributesfromXMLFile(pluginXMLPath)
                    pluginName = xmlAttributes.Name
                    pluginDescription = xmlAttributes.Description
                    pluginVersion = xmlAttributes.Version
                    pluginAuthor = xmlAttributes.Author
                End If

                logoPath = System.IO.Path.Combine(pathArray(i).FullName, "logo.bmp")
                If System.IO.File.Exists(logoPath) Then
                    ' iconCount both counts logos and gives the image index. The third folder with
                    ' a logo, for example, is added under key "3" at index 3, and its row points
                    ' at index 3.
                    iconCount += 1
                    ReDim Preserve imageArray(iconCount - 1)
                    ' Image.FromFile keeps the file open until the image is disposed. A clone
                    ' therefore goes into the ImageList, and the originals kept in imageArray are
                    ' disposed after the loop, which releases the logo files.
                    imageArray(iconCount - 1) = Image.FromFile(logoPath)
                    iml.Images.Add(CStr(iconCount), CType(imageArray(iconCount - 1).Clone(), Image))
                    lvi = lstvPlugin.Items.Add(pluginName, iconCount)
                Else
                    lvi = lstvPlugin.Items.Add(pluginName, 0)
                End If
                ' The Tag keeps the folder name, which delete and open use to build paths and
                ' URLs, while the row text may be the name from plugin.xml.
                lvi.Tag = pathArray(i).Name
                lvi.SubItems.Add(pluginDescription)
                lvi.SubItems.Add(pluginVersion)
                lvi.SubItems.Add(pluginAuthor)
            Next
            lstvPlugin.SmallImageList = iml

            ' imageArray is still Nothing when no folder had a logo.
            If Not (imageArray Is Nothing) Then
                For i = imageArray.Count - 1 To 0 Step -1
                    imageArray(i).Dispose()
                    imageArray(i) = Nothing
                Next
                imageArray = Nothing
            End If
            dispCount()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' The cursor is reset outside the Try, so it returns to default after an error too.
        Cursor.Current = Cursors.Default
    End Sub

#Region "Setting plugin lstv"

    Private Sub btnPluginBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPluginBrowse.Click
        Dim file As New OpenFileDialog
        With file
            .Filter = "Zip files(*.zip)|*.zip"
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.txtPluginPath.Text = .FileName
            End If
        End With

    End Sub

    Private Sub btnInstallPlugin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstallPlugin.Click
        Dim pluginPath As String = Me.txtPluginPath.Text
        Try
            If String.IsNullOrEmpty(pluginPath) Then
                MsgBox("File is required!")
                Me.txtPluginPath.Focus()
                Exit Sub
            End If
            ' The list is reloaded only when InstallPlugin returned True, and the path box is
            ' cleared in Finally whatever the outcome.
            Me.btnInstallPlugin.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            Dim blSuccess As Boolean = Me.InstallPlugin(pluginPath)
            If blSuccess Then Me.LoadPlugin()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.txtPluginPath.Text = ""
        End Try

    End Sub

    ''' <summary>
    ''' Extracts the chosen zip into PluginExtractPath and checks its layout before handing it to
    ''' the two-argument overload. The archive must hold a top folder named like the zip file
    ''' (Sample.zip gives PluginExtractPath\Sample) containing Install and Install\plugin.xml. A
    ''' rejected package, a missing zip file or an exception ends with the default result False.
    ''' </summary>
    Private Function InstallPlugin(ByVal filePath As String) As Boolean
        Try
            Dim pluginName As String

            Try
                ' Clearing the previous extraction keeps older packages from mixing in. A failed
                ' delete is ignored, and extraction then overwrites files in place.
                If Directory.Exists(Me.PluginExtractPath) Then
                    Directory.Delete(Me.PluginExtractPath, True)
                End If
            Catch ex As Exception

            End Try
            If Not Directory.Exists(Me.PluginExtractPath) Then
                Directory.CreateDirectory(Me.PluginExtractPath)
            End If
            Dim fz As New FastZip
            Dim filename As String = System.IO.Path.GetFileNameWithoutExtension(filePath)
            Dim pluginZipFolder As String = System.IO.Path.Combine(Me.PluginExtractPath, filename)
            Dim pluginInstallFolder As String = System.IO.Path.Combine(pluginZipFolder, "Install")

            Dim pluginUpdateFolder As String = System.IO.Path.Combine(pluginZipFolder, "Update")
            Dim pluginXMLPath As String = System.IO.Path.Combine(pluginInstallFolder, "plugin.xml")
            Dim xmlAttributes As New PluginXMLReader
            Dim updatePlugin As Boolean = False
            pluginName = String.Empty
            Dim nversion As Decimal = 0
            If System.IO.File.Exists(filePath) Then
                ' Existing files are always overwritten, and no confirmation callback is given.
                fz.ExtractZip(filePath, Me.PluginExtractPath, FastZip.Overwrite.Always, Nothing, String.Empty, String.Empty, True)
                If Not Directory.Exists(pluginInstallFolder) Then
                    PluginErrorMessage("Install folder missing")
                    Return False
                End If
                If Not File.Exists(pluginXMLPath) Then
                    PluginErrorMessage("Plugin XML file missing")
                    Return False
                End If
                updatePlugin = True
            End If
            If updatePlugin Then
                If System.IO.File.Exists(pluginXMLPath) Then
                    xmlAttributes.ReadXMLAttributesfromXMLFile(pluginXMLPath)
                    pluginName = xmlAttributes.Name
                    ' Val reads the leading number, so "2.5" and "2.5b" both give 2.5, while text
                    ' such as "beta" gives 0 and is rejected.
                    nversion = CDec(Val(xmlAttributes.Version))
                    If nversion <= 0 Then
                        PluginErrorMessage("Plugin XML: Invalid Version Number")
                        Exit Function
                    End If
                End If
                If String.IsNullOrEmpty(pluginName) Then
                    PluginErrorMessage("Plugin XML: Invalid Plugin Name")
                ElseIf Not IsWithinPluginFolder(pluginName) Then
                    PluginErrorMessage("Plugin XML: Invalid Plugin Name")
                Else
                    ' The extracted package folder, not its Install folder, is passed so the
                    ' overload can reach both Install and Update.
                    Dim bSuccess As Boolean = Me.InstallPlugin(pluginName, pluginZipFolder)
                    If bSuccess Then
                        MsgBox(String.Format("The plugin {0} installed. {1}{2}", pluginName, vbCrLf, "You will need to restart Link Server Pro Service for the changes to take effect."))
                    End If
                    Return bSuccess
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
        End Try

    End Function

    ''' <summary>
    ''' Resolves the base folder and the base combined with the name to full paths. The base is
    ''' PluginPhysicalPath, or the current directory when that is empty, and the target must start
    ''' with the base plus one trailing separator, ignoring case. With base C:\Plugins, "Chat"
    ''' passes, while "..\Other" (C:\Other) and "." (C:\Plugins, no separator) fail, and the
    ''' separator stops C:\PluginsX from passing. A path error gives False.
    ''' </summary>
    Private Function IsWithinPluginFolder(ByVal pluginName As String) As Boolean
        Try
            Dim baseFolder As String = If(String.IsNullOrEmpty(Me.PluginPhysicalPath), ".", Me.PluginPhysicalPath)
            Dim basePath As String = System.IO.Path.GetFullPath(baseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
            Dim targetPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(baseFolder, pluginName))
            Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub PluginErrorMessage(ByVal message As String)
        MsgBox(String.Format("Not a valid Plugin File: {0}        - {1}", vbCrLf, message), MsgBoxStyle.Information, "Linkserver Promanager")
    End Sub

    ''' <summary>
    ''' Installs or upgrades one plugin from an extracted package and shuts down the temporary
    ''' hosting server afterwards. Exceptions are not caught here; they reach the caller's handler.
    ''' </summary>
    Private Function InstallPlugin(ByVal pluginName As String, ByVal sourcePath As String) As Boolean
        Dim instlPath As String = System.IO.Path.Combine(Me.PluginPhysicalPath, pluginName)
        Dim pluginXMLPath As String = System.IO.Path.Combine(instlPath, "plugin.xml")

        Dim xmlAttributes As New PluginXMLReader
        Dim installSourcePath As String = System.IO.Path.Combine(sourcePath, "Install")
        Dim updateSourcePath As String = System.IO.Path.Combine(sourcePath, "Update")
        Dim pluginXMLSourcePath As String = System.IO.Path.Combine(installSourcePath, "plugin.xml")
        Dim InstallCompletedCount As Integer = 0
        ' The port is checked before any copy, so that ExecuteInstallAspx starts the hosting
        ' server on a free PluginUpdateServerPort.
        Call CheckUpdateServerPortNumber()
        ' A plugin that is not yet installed gets the whole Install folder and its Install.aspx
        ' run, with no version check and no use of the Update folder.
        If Not Directory.Exists(instlPath) Then
            Directory.CreateDirectory(instlPath)
            My.Computer.FileSystem.CopyDirectory(installSourcePath, instlPath, True)
            Call Me.ExecuteInstallAspx(pluginName, instlPath)
            If Not PluginUpdateServer Is Nothing Then PluginUpdateServer.ShutDown() : PluginUpdateServer = Nothing
            Return True
        End If
        Dim newVersion, destinationversion As Decimal
        newVersion = 0 : destinationversion = 0
        ' destinationversion is the installed version. It is not refreshed while updates are
        ' applied, so every update is chosen against the version present before this install.
        xmlAttributes.ReadXMLAttributesfromXMLFile(pluginXMLPath)
        Decimal.TryParse(xmlAttributes.Version, destinationversion)


        If Directory.Exists(updateSourcePath) Then
            Decimal.TryParse(xmlAttributes.Version, destinationversion)
            If destinationversion > 0 Then
                Dim updatesFolder As List(Of UpdatePluginFolder) = Me.ReadUpdatePluginFolder(updateSourcePath)
                If updatesFolder.Count > 0 Then

                    ' Only update folders newer than the installed version apply, oldest first.
                    ' With 1.0 installed and updates 0.9, 1.2 and 1.1, it applies 1.1 and then
                    ' 1.2.
                    Dim sortedUpdates As List(Of UpdatePluginFolder) = (From item As UpdatePluginFolder In updatesFolder
                                    Where item.Version > destinationversion
                                    Order By item.Version).ToList

                    For Each update As UpdatePluginFolder In sortedUpdates
                        InstallCompletedCount += 1
                        Call Me.UpdatePlugin(pluginName, update.PluginPath, instlPath)
                    Next
                End If
            End If
        End If
        ' When no update applied, including when every update folder was older, the full Install
        ' folder replaces the files if its version is at least the installed one, so reinstalling
        ' the same version recopies it.
        If InstallCompletedCount <= 0 Then


            xmlAttributes.ReadXMLAttributesfromXMLFile(pluginXMLSourcePath)
            Decimal.TryParse(xmlAttributes.Version, newVersion)

            xmlAttributes.ReadXMLAttributesfromXMLFile(pluginXMLPath)
            Decimal.TryParse(xmlAttributes.Version, destinationversion)


            If newVersion >= destinationversion Then
                My.Computer.FileSystem.CopyDirectory(installSourcePath, instlPath, True)
                Call Me.ExecuteInstallAspx(pluginName, instlPath)
                InstallCompletedCount += 1
            End If
        End If
        ' Shut down here, after the updates or the copy, so the next install starts its own server on the port it checked.
        If Not PluginUpdateServer Is Nothing Then
            PluginUpdateServer.ShutDown()
            PluginUpdateServer = Nothing
        End If

        ' True is returned even when nothing was copied, for example Install at 1.0 over an
        ' installed 2.0 with no newer update.
        Return True
    End Function

    ''' <summary>
    ''' Copies one update folder over the installed plugin and runs its Install.aspx. Nothing
    ''' happens if either folder is missing, and errors are swallowed so the remaining updates still
    ''' run.
    ''' </summary>
    Private Sub UpdatePlugin(ByVal pluginName As String, ByVal sourcePath As String, ByVal destinationPath As String)
        Try
            If Directory.Exists(sourcePath) And Directory.Exists(destinationPath) Then

                My.Computer.FileSystem.CopyDirectory(sourcePath, destinationPath, True)
                Call Me.ExecuteInstallAspx(pluginName, destinationPath)
            End If
        Catch ex As Exception

        End Try


    End Sub


    Private Sub ExecuteInstallAspx(ByVal pluginName As String, ByVal pluginPath As String)
        Dim installFilePath As String = System.IO.Path.Combine(pluginPath, "Install.aspx")
        ' The URL uses the first address resolved for this machine's host name, and the server
        ' listens on IPAddress.Any, so any local address reaches it.
        Dim serverName As String = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName()).AddressList.GetValue(0).ToString()

        Dim installURL As String
        Dim serverUrl As String = String.Format("{0}:{1}", serverName, PluginUpdateServerPort)
        Try

            If File.Exists(installFilePath) Then
                installURL = String.Format("http://{0}/{1}/{2}", serverUrl, pluginName, "Install.aspx")

                'At first, plugin needs to copy to the right folder. Then need to call the plugin.aspx files so the installtion script will be executed.
                If PluginUpdateServer Is Nothing Then
                    PluginUpdateServer = New OM.WSHosting.Server(PluginUpdateServerPort, "/", PluginPhysicalPath, IPAddress.Any, String.Empty, 0, False, False)

                    PluginUpdateServer.Start()
                End If

                Call CallInstallAspx(installURL)
            End If
        Catch ex As Exception
        Finally
            Try
                If File.Exists(installFilePath) Then
                    File.Delete(installFilePath)
                End If
            Catch ex As Exception

            End Try
        End Try

    End Sub

    ''' <summary>
    ''' A port found busy is replaced by a random one from 1000 to 1499 (Random.Next excludes 1500),
    ''' and the check repeats until CheckPortNumberBusy reports it free. A current port that is free
    ''' is kept unchanged.
    ''' </summary>
    Private Sub CheckUpdateServerPortNumber()
        If CheckPortNumberBusy(PluginUpdateServerPort) Then
            Dim rand As Random = New Random()
            PluginUpdateServerPort = rand.Next(1000, 1500)
            Call CheckUpdateServerPortNumber()
        End If
    End Sub
    ''' <summary>
    ''' Requests the URL and reads an OK response to its end. A failed request shows its error
    ''' message, and any later error is ignored.
    ''' </summary>
    Private Sub CallInstallAspx(ByVal url As String)

        Try
            Dim request As HttpWebRequest = Nothing
            Dim response As HttpWebResponse = Nothing
            Try
                request = CType(WebRequest.Create(url), HttpWebRequest)
                response = CType(request.GetResponse(), HttpWebResponse)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
            End Try

            If Not response Is Nothing Then
                Dim strReturn As String = String.Empty

                If response.StatusCode = HttpStatusCode.OK Then
                    Using stream As System.IO.Stream = response.GetResponseStream
                        Using reader As New System.IO.StreamReader(stream, Encoding.UTF8)
                            strReturn = reader.ReadToEnd()
                            response.Close()
                            reader.Close()
                        End Using
                    End Using

                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Collects every plugin.xml at any depth below the Update folder as an entry with its version,
    ''' name and containing folder. An entry is kept only when the version text is present and
    ''' parses above 0 and the name is not empty, so a version of "abc" is dropped. An error ends
    ''' the scan and returns the entries gathered so far.
    ''' </summary>
    Private Function ReadUpdatePluginFolder(ByVal path As String) As List(Of UpdatePluginFolder)
        Dim reOrdered As New List(Of UpdatePluginFolder)
        Try
            Dim dInfo As IO.DirectoryInfo
            Dim afFiles() As IO.FileInfo
            dInfo = New DirectoryInfo(path)
            afFiles = dInfo.GetFiles("plugin.xml", SearchOption.AllDirectories)
            Dim xmlAttributes As New PluginXMLReader
            For Each xmlFile As IO.FileInfo In afFiles
                xmlAttributes.ReadXMLAttributesfromXMLFile(xmlFile.FullName)
                Dim pluginFolder As New UpdatePluginFolder
                If Not String.IsNullOrEmpty(xmlAttributes.Version) Then
                    With pluginFolder
                        ' TryParse writes 0 when parsing fails, which the check below then filters
                        ' out.
                        Decimal.TryParse(xmlAttributes.Version, .Version)
                        .PluginName = xmlAttributes.Name
                        .PluginPath = xmlFile.DirectoryName
                        If Not String.IsNullOrEmpty(.PluginName) And .Version > 0 Then
                            reOrdered.Add(pluginFolder)
                        End If
                    End With

                End If
            Next
        Catch ex As Exception

        End Try
        Return reOrdered
    End Function

    Private Sub mnuPluginDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPluginDelete.Click
        ' Works only on a selected row, and the folder comes from that row's Tag (the folder
        ' name), not from the displayed name.
        If Me.lstvPlugin.Items.Count = 0 Then Exit Sub
        If Me.lstvPlugin.SelectedItems.Count = 0 Then Exit Sub
        Try
            If MsgBox("Are you sure to delete this plugin ?", MsgBoxStyle.YesNo, "Delete") = MsgBoxResult.Yes Then
                Dim pluginPath As String = System.IO.Path.Combine(Me.PluginPhysicalPath, CStr(Me.lstvPlugin.SelectedItems.Item(0).Tag))
                If Directory.Exists(pluginPath) Then
                    ' The whole list is reloaded from disk after the delete. If the folder was
                    ' already gone nothing changes and the row stays.
                    Directory.Delete(pluginPath, True)
                    Me.lstvPlugin.SelectedItems(0).Remove()
                    Me.LoadPlugin()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the default browser at the plugin's folder on the PLUGINPORTNO port (default 14220),
    ''' not on the temporary install port. Any error, including having no row selected, is ignored.
    ''' </summary>
    Private Sub mnuPluginOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPluginOpen.Click
        Try
            Dim port As Integer = 0
            Integer.TryParse(ConfigOpt.GetOption("PLUGINPORTNO", "14220"), port)
            Dim pluginName As String = CStr(Me.lstvPlugin.SelectedItems.Item(0).Tag)
            Dim ip As String = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName()).AddressList.GetValue(0).ToString()

            System.Diagnostics.Process.Start(String.Format("http://{0}:{1}/{2}", ip, port, pluginName))


        Catch ex As Exception

        End Try
    End Sub

    Private Sub lstvPlugin_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstvPlugin.ColumnClick
        SortingListView(lstvPlugin, e)
    End Sub

    ''' <summary>
    ''' Open and Delete in the context menu are enabled only while a row is selected.
    ''' </summary>
    Private Sub lstvPlugin_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lstvPlugin.ItemSelectionChanged
        If Me.lstvPlugin.SelectedItems.Count > 0 Then
            Me.mnuPluginOpen.Enabled = True
            Me.mnuPluginDelete.Enabled = True
        Else
            Me.mnuPluginOpen.Enabled = False
            Me.mnuPluginDelete.Enabled = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fills the user combo with DisplayName shown and LoginName as value. DataSource is cleared
    ''' first because Items cannot be cleared while the combo is bound, and the first user is
    ''' selected when any exist.
    ''' </summary>
    Private Sub LoadCentralLogUsers()
        Dim users() As User = gLS.GetUserList()
        Me.cboCLUser.DataSource = Nothing
        Me.cboCLUser.Items.Clear()
        Me.cboCLUser.DisplayMember = "DisplayName"
        Me.cboCLUser.ValueMember = "LoginName"
        Me.cboCLUser.DataSource = users
        If users.Length > 0 Then Me.cboCLUser.SelectedIndex = 0
    End Sub

End Class
