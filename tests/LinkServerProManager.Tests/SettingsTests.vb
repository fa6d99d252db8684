Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Link Server view (settings, licence), Database and Client settings. Licence paths come from the registry
''' stamps that CheckVersionLicense reads (Encode's format); each test starts and ends with none (a new
''' machine) and with the fixture's ls.cfg.
''' </summary>
<Collection("Admin")>
Public Class SettingsTests
    Implements IDisposable

    Private ReadOnly m As New Main
    ''' <summary>
    ''' VB runs field initializers before the constructor body, so this captures the config file
    ''' before the constructor's Dispose call rewrites it.
    ''' </summary>
    Private ReadOnly cfg As String = File.ReadAllText(ConfigOpt.ConfigFileName)

    Public Sub New()
        ' Dispose is called up front so every test starts with the three keys gone and the config
        ' rewritten, even after an interrupted run.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each k In {"Mtqsn", "Rczse", "MEBUD"}
            ' Passing False makes DeleteSubKeyTree skip keys that do not exist instead of
            ' throwing.
            LM.DeleteSubKeyTree(Reg & k, False)
        Next
        ' The captured text is written back, then ConfigOpt.Reload is called, before the next
        ' test.
        File.WriteAllText(ConfigOpt.ConfigFileName, cfg)
        ConfigOpt.Reload()
    End Sub

    Private Const Reg = "Software\Microsoft\"
    Private Shared ReadOnly LM As RegistryKey = Registry.LocalMachine

    ''' <summary>
    ''' Invokes a private instance method by name; the tests use it for the form's handlers and for
    ''' CheckVersionLicense and Encode.
    ''' </summary>
    Private Shared Function Call_(o As Object, name As String, ParamArray args As Object()) As Object
        Return o.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(o, args)
    End Function

    Private Function Save(Optional handler As String = "btnSave_Click") As List(Of String)
        Return UI.Run(Sub() UI.Click(m, handler))
    End Function

    <Fact>
    Public Sub NewMachineStartsTheTrial()
        ' With no stamps, the licence check returns True and the status shows a trial. The pattern
        ' accepts either 29 or 30 days.
        Assert.True(Call_(m, "CheckVersionLicense", True))
        Assert.Matches("^Trial Version, (29|30) Days Remaining\.$", m.ToolStripLSProStatus.Text)
    End Sub

    ''' <summary>
    ''' Case (-31, 0) stamps the install 31 days back with today's online stamp. Case (-1, 1) stamps
    ''' the last-online time a day ahead of now. Both must show Expired and make Save demand a
    ''' registration ID.
    ''' </summary>
    <Theory, InlineData(-31, 0), InlineData(-1, 1)>
    Public Sub OldTrialOrLastOnlineAfterNowExpires(installed As Integer, online As Integer)
        LM.CreateSubKey(Reg & "Rczse").SetValue("ZCS", Call_(m, "Encode", Now.AddDays(installed)))
        LM.CreateSubKey(Reg & "MEBUD").SetValue("DUB", Call_(m, "Encode", Now.AddDays(online)))
        m.txtCompanyName.Text = "Acme"
        Assert.Equal({"Link Server Registration ID is required!"}, Save())
        Assert.Equal("LinkServerPro Expired!", m.ToolStripLSProStatus.Text)
    End Sub

    <Fact>
    Public Sub EnteredRegistrationIdIsRefusedAndNotSaved()
        ' Entered IDs are refused without a message box: only the status changes, and the Mtqsn
        ' key is never created.
        m.txtCompanyName.Text = "Acme" : m.txtLSRegID.Text = "LS-1234-5678" : m.txtOMRegID.Text = "OM-1234-5678"
        Assert.Empty(Save())
        Assert.Equal("Invalid Link Server Registration Key!", m.ToolStripLSProStatus.Text)
        Assert.Null(LM.OpenSubKey(Reg & "Mtqsn"))
    End Sub

    <Fact>
    Public Sub SaveRequiresWhatTheChoicesNeed()
        ' Each step clears the previous problem and adds the next: a company name once an LS ID is
        ' typed, an existing log path, a custom key, then server and access key for chat server
        ' connection.
        m.txtLSRegID.Text = "LS-1"
        Assert.Equal({"Company Name is required!"}, Save())
        m.txtLSRegID.Text = "" : m.chkLog.Checked = True : m.txtLogPath.Text = "/no/such/folder"
        Assert.Equal({"Please provide a valid Path"}, Save())
        m.chkLog.Checked = False : m.chkEncryption.Checked = True : m.optCustomKey.Checked = True
        Assert.Equal({"Custom Key is required!"}, Save())
        m.chkEncryption.Checked = False : m.chkCSConnect.Checked = True
        Assert.Equal({"Server is required!"}, Save())
        m.txtChatServer.Text = "chat.local"
        Assert.Equal({"Access Key is required!"}, Save())
    End Sub

    <Fact>
    Public Sub CheckBoxesEnableTheFieldsThatSaveWritesAndTheViewLoads()
        ' A real folder, so the log path check passes when saving.
        Dim logs = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "lspm-chatlog")).FullName
        ' ChatLog is set to "False" and the others cleared, so the view opens with all five
        ' dependent fields disabled.
        For Each o In {"ChatLog", "CS", "EncType", "Proxy", "LDAPHOSTNAME"}
            ConfigOpt.SetOption(o, If(o = "ChatLog", "False", ""))
        Next
        UI.Click(m, "btnLinkServer_Click")
        Dim fields = Function() {m.txtLogPath.Enabled, m.txtChatServer.Enabled, m.gbEncrypt.Enabled, m.gbProxy.Enabled, m.txtLDAPHostName.Enabled}
        Assert.Equal({False, False, False, False, False}, fields())
        For Each c In {m.chkLog, m.chkCSConnect, m.chkEncryption, m.chkProxy}
            c.Checked = True
        Next
        ' The LDAP host field stays disabled because only chkADAuthentication enables it, and it
        ' is still unchecked.
        Assert.Equal({True, True, True, True, False}, fields())
        m.txtCompanyName.Text = "Acme" : m.txtLogPath.Text = logs : m.txtChatServer.Text = "chat.local"
        m.txtAccessKey.Text = "K1" : m.optCustomKey.Checked = True : m.txtCustomKey.Text = "secret"
        ' The option is primed with an old value. After btnSave_Click with AD unchecked, it must
        ' read empty.
        m.txtLDAPHostName.Text = "ldap.local" : ConfigOpt.SetOption("LDAPHOSTNAME", "ldap.old")
        Assert.Equal({RestartLinkServerMsg}, Save())
        Assert.Equal("", ConfigOpt.GetOption("LDAPHOSTNAME"))
        m.chkADAuthentication.Checked = True
        Assert.True(m.txtLDAPHostName.Enabled)
        ' With AD checked, btnLSSave_Click must save silently and keep ldap.local, which the
        ' second form reads back.
        Assert.Empty(Save("btnLSSave_Click"))
        ConfigOpt.Reload()
        ' Both checks read stored values: the custom key decrypts with "OM" to "secret", and the
        ' Mtqsn value decrypts to the blank ID left in the field.
        Assert.Equal("secret", DecryptStr(ConfigOpt.GetOption("EncText"), "OM"))
        Assert.Equal("", DecryptStr(LM.OpenSubKey(Reg & "Mtqsn").GetValue("MTN"), "OM"))
        ' A second Main loads the view from storage, so the values checked cannot be leftovers in
        ' m's controls.
        Using v As New Main
            UI.Click(v, "btnLinkServer_Click")
            Assert.Equal({"Acme", logs, "chat.local", "K1", "secret", "ldap.local"}, {v.txtCompanyName.Text, v.txtLogPath.Text, v.txtChatServer.Text, v.txtAccessKey.Text, v.txtCustomKey.Text, v.txtLDAPHostName.Text})
            Assert.True(v.chkLog.Checked And v.chkCSConnect.Checked And v.optCustomKey.Checked And v.chkADAuthentication.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub TestConnectionAndSaveOpenTheCustomServerFirst()
        Dim d As New frmDatabaseSettings
        Call_(d, "frmDatabaseSettings_Load", Nothing, EventArgs.Empty)
        Assert.True(d.rdoCustomServer.Checked)
        Dim test = Function() UI.Run(Sub() Call_(d, "lblTestConnection_LinkClicked", Nothing, Nothing))
        d.txtUsername.Text = ""
        Assert.Equal({"Username is required!"}, test())
        ' The first two calls show that the connection is tested before a success message: an
        ' unknown database name fails, and the fixture database succeeds with the loaded
        ' credentials.
        d.txtUsername.Text = "om" : d.txtDatabase.Text = "OMLs_no_such_db"
        Assert.Equal({"Invalid Database"}, test())
        d.txtDatabase.Text = "OMLs_admin_test"
        Assert.Equal({"Test Connection Succeeded."}, test())
        d.txtPassw.Text = "wrong"
        ' A wrong password fails on save and the stored Passw is unchanged. Only the corrected
        ' password with an explicit server saves.
        Assert.Equal({"Login Failed"}, UI.Run(Sub() UI.Click(d, "btnCSSave_Click")))
        Assert.Equal("DB_PASSWORD", DecryptStr(ConfigOpt.GetOption("Passw"), "OM"))
        d.txtPassw.Text = "DB_PASSWORD" : d.txtSQLConn.Text = "127.0.0.1"
        Assert.Equal({RestartLinkServerMsg}, UI.Run(Sub() UI.Click(d, "btnCSSave_Click")))
    End Sub

    Private Sub Switch(custom As Boolean)
        ' The lambda receives the opened settings form, picks one server option and posts the save
        ' click with BeginInvoke, so the click runs on the form's UI thread after the lambda
        ' returns.
        UI.Run(Sub() Call_(m, "lnkSwitchDatabase_LinkClicked", Nothing, Nothing), Sub(f)
            Dim d = DirectCast(f, frmDatabaseSettings)
            d.rdoCustomServer.Checked = custom
            d.rdoDefaultServer.Checked = Not custom
            d.BeginInvoke(Sub() UI.Click(d, "btnCSSave_Click"))
        End Sub)
    End Sub

    <Fact>
    Public Sub SwitchingTheDatabaseReopensTheLists()
        ' The group is added to the fixture database, so it is absent from the default Compact
        ' list and present again after switching back.
        Dim id = gLS.AddGroup(New OM.OMLSDB.DTO.Group With {.GroupName = "SettingsTests group"})
        Dim groups = Function()
            UI.Click(m, "btnGroups_Click")
            Return m.lstView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
        End Function
        Try
            Switch(False)
            Assert.Equal("Current Database: Microsoft SQL Compact Edition", m.lblDatabase.Text)
            Assert.DoesNotContain("SettingsTests group", groups())
            Switch(True)
            Assert.Equal("Current Database: Microsoft SQL Server", m.lblDatabase.Text)
            Assert.Contains("SettingsTests group", groups())
        Finally
            ' Dispose restores the config before OpenDBConnection, so the reconnection and the
            ' group deletion target the fixture database.
            Dispose()
            OpenDBConnection()
            gLS.DeleteGroup(id)
        End Try
    End Sub

    <Fact>
    Public Sub ClientSettingsAreShownAgain()
        Dim shown As Object() = Nothing
        ' The first dialog sets and saves values; the second only reads them back, proving they
        ' were stored rather than left in a reused form.
        UI.Run(Sub() UI.Click(m, "btnClientSettings_Click"), Sub(f)
            Dim c = DirectCast(f, frmClientSettings)
            c.txtVoiceServerIP.Text = "10.0.0.7" : c.chkIdle.Checked = True : c.cboIdle.SelectedValue = 15
            c.chkChangePassword.Checked = True : c.chkHideOfflineUsers.Checked = False
            UI.Click(c, "OK_Button_Click")
        End Sub)
        UI.Run(Sub() UI.Click(m, "btnClientSettings_Click"), Sub(f)
            Dim c = DirectCast(f, frmClientSettings)
            shown = {c.txtVoiceServerIP.Text, c.chkIdle.Checked, c.cboIdle.SelectedValue, c.chkChangePassword.Checked}
            c.Close()
        End Sub)
        Assert.Equal(New Object() {"10.0.0.7", True, 15, True}, shown)
    End Sub

    <Fact>
    Public Sub HideOfflineKeepsTheTickedGroupAndUser()
        ' Starts with no hide-offline entries. The first row's column 2 text is concatenated with
        ' whether every row's column 1 holds an image, giving "AllTrue".
        gLS.RemoveAllHideOffline()
        Dim c As New frmClientSettings
        c.LoadData()
        c.chkHideOfflineUsers.Checked = True
        Dim seen As New List(Of String)
        Dim group, user As Integer
        UI.Run(Sub() UI.Click(c, "btnHideOffilneUsers_Click"), Sub(f)
            Dim rows = DirectCast(f, frmHideOfflineUsers).HideOfflineUsersList.Rows.Cast(Of DataGridViewRow).ToList()
            seen.Add(rows(0).Cells(2).Value & rows.All(Function(r) TypeOf r.Cells(1).Value Is Drawing.Image))
            ' Each toggle of row 0's box must set every row alike, so the distinct values collapse
            ' to a single "True" or "False".
            For Each all In {True, False, True, False}
                rows(0).Cells(0).Value = all
                seen.Add(String.Join(",", rows.Select(Function(r) r.Cells(0).Value).Distinct()))
            Next
            ' Ticks the first row whose column 3 is true and the last whose column 3 is false,
            ' then reads their column 5 ids. The saved count must be exactly those two.
            Dim g = rows.First(Function(r) r.Cells(3).Value), u = rows.Last(Function(r) Not r.Cells(3).Value)
            g.Cells(0).Value = True : u.Cells(0).Value = True
            group = g.Cells(5).Value : user = u.Cells(5).Value
            UI.Click(f, "OK_Button_Click")
        End Sub)
        Assert.Equal({"AllTrue", "True", "False", "True", "False"}, seen)
        UI.Click(c, "OK_Button_Click")
        Assert.Equal(2, gLS.GetHideOfflineCount())
        Assert.True(gLS.GetGroup(group).HideOffline And gLS.GetUser(user).HideOffline)
        c = New frmClientSettings
        c.LoadData()
        Assert.True(c.chkHideOfflineUsers.Checked)
        ' Reopening shows the box ticked, and unticking it then saving clears all entries.
        c.chkHideOfflineUsers.Checked = False
        UI.Click(c, "OK_Button_Click")
        Assert.Equal(0, gLS.GetHideOfflineCount())
    End Sub

    <Fact>
    Public Sub CancelInOptionsLeavesWhatClientSettingsSaves()
        gLS.RemoveAllHideOffline()
        Dim c As New frmClientSettings
        c.LoadData()
        c.chkHideOfflineUsers.Checked = True
        UI.Run(Sub() UI.Click(c, "btnHideOffilneUsers_Click"), Sub(f)
            ' The unticked row is discarded by Cancel. OK on the client settings then hides every
            ' group and user, so the count equals both lists together.
            DirectCast(f, frmHideOfflineUsers).HideOfflineUsersList.Rows(0).Cells(0).Value = False
            DirectCast(f, frmHideOfflineUsers).Cancel_Button.PerformClick()
        End Sub)
        UI.Click(c, "OK_Button_Click")
        Assert.Equal(gLS.GetGroupList().Count + gLS.GetUserList().Count, gLS.GetHideOfflineCount())
        Using db As New OM.OMLSEntities(OM.SqlServerConnectionString("localhost", "OMLs_admin_test", "om", "DB_PASSWORD"))
            ' The settings rows are wiped with raw SQL, and a fresh dialog saved again must still
            ' hide every group and user.
            db.Database.ExecuteSqlCommand("DELETE FROM om_client_settings; ALTER TABLE om_client_settings AUTO_INCREMENT = 1")
        End Using
        c = New frmClientSettings
        c.LoadData()
        UI.Click(c, "OK_Button_Click")
        Assert.Equal(gLS.GetGroupList().Count + gLS.GetUserList().Count, gLS.GetHideOfflineCount())
        gLS.RemoveAllHideOffline()
    End Sub
End Class
