Partial Class Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel1 As System.Windows.Forms.Panel

	Friend WithEvents cmsUser As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents mnuUserNew As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuUserEdit As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnuUserDelete As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents cmsLS As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents mnuLSNew As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuLsEdit As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnuLsDelete As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents cmsGroup As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents mnuGroupNew As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuGroupEdit As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnuGroupDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblBtnLinkServer As System.Windows.Forms.Label
    Friend WithEvents btnLinkServer As System.Windows.Forms.PictureBox
	Friend WithEvents lblBtnServices As System.Windows.Forms.Label
	Friend WithEvents btnServices As System.Windows.Forms.PictureBox
	Friend WithEvents tsbRun As System.Windows.Forms.ToolStripButton
	Friend WithEvents tsbStop As System.Windows.Forms.ToolStripButton
	Friend WithEvents tsbRefresh As System.Windows.Forms.ToolStripButton
	Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents cmsServices As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents mnuServiceStart As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnuServiceProperties As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuServiceStop As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents pnlLS As System.Windows.Forms.Panel
	Friend WithEvents btnLSSave As System.Windows.Forms.Button
	Friend WithEvents btnLSReset As System.Windows.Forms.Button
	Friend WithEvents ToolStripLSStatus As System.Windows.Forms.ToolStripLabel
	Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripCSStatus As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtLogPath As System.Windows.Forms.TextBox
    Friend WithEvents chkLog As System.Windows.Forms.CheckBox
    Friend WithEvents btnLogBrowse As System.Windows.Forms.Button
    Friend WithEvents lblBtnGroups As System.Windows.Forms.Label
    Friend WithEvents btnGroups As System.Windows.Forms.PictureBox
    Friend WithEvents lblBtnUsers As System.Windows.Forms.Label
    Friend WithEvents btnUsers As System.Windows.Forms.PictureBox
	Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuFileNewGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNewUser As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chkEncryption As System.Windows.Forms.CheckBox
    Friend WithEvents gbEncrypt As System.Windows.Forms.GroupBox
    Friend WithEvents txtCustomKey As System.Windows.Forms.TextBox
    Friend WithEvents optCustomKey As System.Windows.Forms.RadioButton
    Friend WithEvents optSystemKey As System.Windows.Forms.RadioButton
    Friend WithEvents txtOMRegID As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCompanyName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkProxy As System.Windows.Forms.CheckBox
    Friend WithEvents gbProxy As System.Windows.Forms.GroupBox
    Friend WithEvents txtProxyPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtProxyUser As System.Windows.Forms.TextBox
    Friend WithEvents txtProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents txtAccessKey As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtChatServer As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
	Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents chkCSConnect As System.Windows.Forms.CheckBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents lblBtnPlugin As System.Windows.Forms.Label
    Friend WithEvents btnPlugin As System.Windows.Forms.PictureBox
    Friend WithEvents pnlPlugin As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ' Places c in p at (x, y); a width of 0 lets the control size itself.
        Dim put = Function(p As Control, c As Control, t As String, x As Integer, y As Integer, w As Integer, h As Integer) As Control
                      If t IsNot Nothing Then c.Text = t
                      c.Location = New Point(x, y)
                      If w > 0 Then c.Width = w Else c.AutoSize = True
                      If h > 0 Then c.Height = h
                      p.Controls.Add(c)
                      Return c
                  End Function
        components = New System.ComponentModel.Container()
        ToolTip = New ToolTip(components)

        ListViewSmallImageList = New ImageList(components)
        ListViewLargeImageList = New ImageList(components) With {.ImageSize = New Size(32, 32)}
        For Each k As String In "SERVICE SERVICE_S GROUP MALE FEMALE ADMIN MALE_MANAGER FEMALE_MANAGER PLUGIN CONNECT_LS DISCONNECT_LS".Split(" "c)
            ListViewSmallImageList.Images.Add(k, New Bitmap(16, 16))
            ListViewLargeImageList.Images.Add(k, New Bitmap(32, 32))
        Next

        ' Menus
        NewToolStripMenuItem = New ToolStripMenuItem("&New")
        mnuFileNewGroup = New ToolStripMenuItem("&Group...")
        mnuFileNewUser = New ToolStripMenuItem("&User...")
        NewToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {mnuFileNewGroup, mnuFileNewUser})
        ToolStripSeparator10 = New ToolStripSeparator
        ExitToolStripMenuItem = New ToolStripMenuItem("E&xit")
        FileToolStripMenuItem = New ToolStripMenuItem("&File")
        FileToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {NewToolStripMenuItem, ToolStripSeparator10, ExitToolStripMenuItem})
        ToolBarToolStripMenuItem = New ToolStripMenuItem("&Toolbar") With {.Checked = True}
        StatusBarToolStripMenuItem = New ToolStripMenuItem("&Status Bar") With {.Checked = True}
        FoldersToolStripMenuItem = New ToolStripMenuItem("&Folders") With {.Checked = True}
        ToolStripSeparator8 = New ToolStripSeparator
        LinkServerToolStripMenuItem = New ToolStripMenuItem("&Link Server")
        ServicesToolStripMenuItem = New ToolStripMenuItem("S&ervices")
        GroupsToolStripMenuItem = New ToolStripMenuItem("&Groups")
        UsersToolStripMenuItem = New ToolStripMenuItem("&Users")
        PluginsToolStripMenuItem = New ToolStripMenuItem("&Plugins")
        ViewToolStripMenuItem = New ToolStripMenuItem("&View")
        ViewToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {ToolBarToolStripMenuItem, StatusBarToolStripMenuItem, FoldersToolStripMenuItem, ToolStripSeparator8, LinkServerToolStripMenuItem, ServicesToolStripMenuItem, GroupsToolStripMenuItem, UsersToolStripMenuItem, PluginsToolStripMenuItem})
        CentralLogToolStripMenuItem = New ToolStripMenuItem("&Central Log")
        UserImportExportToolStripMenuItem = New ToolStripMenuItem("User &Import/Export...")
        ToolStripSeparator11 = New ToolStripSeparator
        ClearPasswordToolStripMenuItem = New ToolStripMenuItem("Clear Saved &Password")
        ToolsToolStripMenuItem = New ToolStripMenuItem("&Tools")
        ToolsToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {CentralLogToolStripMenuItem, UserImportExportToolStripMenuItem, ToolStripSeparator11, ClearPasswordToolStripMenuItem})
        ContentsToolStripMenuItem = New ToolStripMenuItem("&Contents")
        IndexToolStripMenuItem = New ToolStripMenuItem("&Index")
        SearchToolStripMenuItem = New ToolStripMenuItem("&Search")
        ToolStripSeparator6 = New ToolStripSeparator
        AboutToolStripMenuItem = New ToolStripMenuItem("&About...")
        HelpToolStripMenuItem = New ToolStripMenuItem("&Help")
        HelpToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {ContentsToolStripMenuItem, IndexToolStripMenuItem, SearchToolStripMenuItem, ToolStripSeparator6, AboutToolStripMenuItem})
        MenuStrip = New MenuStrip
        MenuStrip.Items.AddRange(New ToolStripItem() {FileToolStripMenuItem, ViewToolStripMenuItem, ToolsToolStripMenuItem, HelpToolStripMenuItem})

        ' Toolbar; the status labels are found by name through tStrip.Items(...)
        FoldersToolStripButton = New ToolStripButton("Folders") With {.Checked = True}
        ToolStripSeparator7 = New ToolStripSeparator
        tsbRefresh = New ToolStripButton("Refresh")
        ToolStripSeparator2 = New ToolStripSeparator
        tsbRun = New ToolStripButton("Start")
        tsbStop = New ToolStripButton("Stop")
        ToolStripSeparator3 = New ToolStripSeparator
        ToolStripLSProStatus = New ToolStripLabel With {.Name = "ToolStripLSProStatus"}
        ToolStripSeparator1 = New ToolStripSeparator
        ToolStripLSStatus = New ToolStripLabel With {.Name = "ToolStripLSStatus"}
        ToolStripSeparator5 = New ToolStripSeparator
        ToolStripCSStatus = New ToolStripLabel With {.Name = "ToolStripCSStatus"}
        tStrip = New ToolStrip
        tStrip.Items.AddRange(New ToolStripItem() {FoldersToolStripButton, ToolStripSeparator7, tsbRefresh, ToolStripSeparator2, tsbRun, tsbStop, ToolStripSeparator3, ToolStripLSProStatus, ToolStripSeparator1, ToolStripLSStatus, ToolStripSeparator5, ToolStripCSStatus})

        ToolStripStatusLabel = New ToolStripStatusLabel
        StatusStrip = New StatusStrip With {.AutoSize = False, .Height = 22}
        StatusStrip.Items.Add(ToolStripStatusLabel)

        ' Context menus
        mnuUserNew = New ToolStripMenuItem("&New")
        mnuUserEdit = New ToolStripMenuItem("&Edit")
        ToolStripMenuItem1 = New ToolStripSeparator
        mnuUserDelete = New ToolStripMenuItem("&Delete")
        cmsUser = New ContextMenuStrip(components)
        cmsUser.Items.AddRange(New ToolStripItem() {mnuUserNew, mnuUserEdit, ToolStripMenuItem1, mnuUserDelete})
        mnuGroupNew = New ToolStripMenuItem("&New")
        mnuGroupEdit = New ToolStripMenuItem("&Edit")
        ToolStripSeparator9 = New ToolStripSeparator
        mnuGroupDelete = New ToolStripMenuItem("&Delete")
        cmsGroup = New ContextMenuStrip(components)
        cmsGroup.Items.AddRange(New ToolStripItem() {mnuGroupNew, mnuGroupEdit, ToolStripSeparator9, mnuGroupDelete})
        mnuLSNew = New ToolStripMenuItem("&New")
        mnuLsEdit = New ToolStripMenuItem("&Edit")
        ToolStripMenuItem2 = New ToolStripSeparator
        mnuLsDelete = New ToolStripMenuItem("&Delete")
        cmsLS = New ContextMenuStrip(components)
        cmsLS.Items.AddRange(New ToolStripItem() {mnuLSNew, mnuLsEdit, ToolStripMenuItem2, mnuLsDelete})
        mnuServiceStart = New ToolStripMenuItem("&Start")
        mnuServiceStop = New ToolStripMenuItem("S&top")
        ToolStripSeparator4 = New ToolStripSeparator
        mnuServiceProperties = New ToolStripMenuItem("&Properties")
        cmsServices = New ContextMenuStrip(components)
        cmsServices.Items.AddRange(New ToolStripItem() {mnuServiceStart, mnuServiceStop, ToolStripSeparator4, mnuServiceProperties})
        mnuPluginOpen = New ToolStripMenuItem("&Open")
        mnuPluginDelete = New ToolStripMenuItem("&Delete")
        cmsPlugin = New ContextMenuStrip(components)
        cmsPlugin.Items.AddRange(New ToolStripItem() {mnuPluginOpen, mnuPluginDelete})
        mnuClusterLinkserverNew = New ToolStripMenuItem("&New")
        mnuClusterLinkserverEdit = New ToolStripMenuItem("&Edit")
        ToolStripSeparator12 = New ToolStripSeparator
        mnuClusterLinkserverDelete = New ToolStripMenuItem("&Delete")
        ToolStripSeparator13 = New ToolStripSeparator
        mnuClusterLinkserverRefresh = New ToolStripMenuItem("&Refresh")
        cmsClusterLinkserver = New ContextMenuStrip(components)
        cmsClusterLinkserver.Items.AddRange(New ToolStripItem() {mnuClusterLinkserverNew, mnuClusterLinkserverEdit, ToolStripSeparator12, mnuClusterLinkserverDelete, ToolStripSeparator13, mnuClusterLinkserverRefresh})

        ' Left bar of picture buttons (Panel1 of the split container)
        SplitContainer = New SplitContainer With {.FixedPanel = FixedPanel.Panel1, .SplitterDistance = 110, .Dock = DockStyle.Fill}
        Panel1 = New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = SystemColors.Window}
        SplitContainer.Panel1.Controls.Add(Panel1)
        btnLinkServer = put(Panel1, New PictureBox With {.BackColor = SystemColors.ControlDark}, Nothing, 31, 10, 48, 48)
        lblBtnLinkServer = put(Panel1, New Label With {.TextAlign = ContentAlignment.MiddleCenter}, "Link Server", 0, 60, 110, 18)
        btnServices = put(Panel1, New PictureBox With {.BackColor = SystemColors.ControlDark}, Nothing, 31, 85, 48, 48)
        lblBtnServices = put(Panel1, New Label With {.TextAlign = ContentAlignment.MiddleCenter}, "Services", 0, 135, 110, 18)
        btnGroups = put(Panel1, New PictureBox With {.BackColor = SystemColors.ControlDark}, Nothing, 31, 160, 48, 48)
        lblBtnGroups = put(Panel1, New Label With {.TextAlign = ContentAlignment.MiddleCenter}, "Groups", 0, 210, 110, 18)
        btnUsers = put(Panel1, New PictureBox With {.BackColor = SystemColors.ControlDark}, Nothing, 31, 235, 48, 48)
        lblBtnUsers = put(Panel1, New Label With {.TextAlign = ContentAlignment.MiddleCenter}, "Users", 0, 285, 110, 18)
        btnPlugin = put(Panel1, New PictureBox With {.BackColor = SystemColors.ControlDark}, Nothing, 31, 310, 48, 48)
        lblBtnPlugin = put(Panel1, New Label With {.TextAlign = ContentAlignment.MiddleCenter}, "Plugins", 0, 360, 110, 18)
        lblCLSNewUserCount = put(Panel1, New Label With {.BackColor = Color.Red, .ForeColor = Color.White, .Visible = False}, "0", 72, 382, 0, 0)
        btnClusterLinkServer = put(Panel1, New PictureBox With {.BackColor = SystemColors.ControlDark}, Nothing, 31, 385, 48, 48)
        lblBtnClusterLinkServer = put(Panel1, New Label With {.TextAlign = ContentAlignment.MiddleCenter}, "Cluster Link Server", 0, 435, 110, 18)

        ' Right side (Panel2): the list and one panel per view, shown one at a time by the code
        lstView = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False, .Visible = False, .SmallImageList = ListViewSmallImageList, .LargeImageList = ListViewLargeImageList}
        pnlLS = New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .Visible = False}
        pnlPlugin = New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .Visible = False}
        pnlCentralLog = New Panel With {.Dock = DockStyle.Fill, .Visible = False}
        pnlClusterLinkserver = New Panel With {.Dock = DockStyle.Fill, .Visible = False}
        SplitContainer.Panel2.Controls.AddRange(New Control() {lstView, pnlLS, pnlPlugin, pnlCentralLog, pnlClusterLinkserver})

        ' Link server settings
        Label18 = put(pnlLS, New Label, "Registration", 15, 10, 0, 0)
        Label2 = put(pnlLS, New Label, "Company name:", 15, 38, 0, 0)
        txtCompanyName = put(pnlLS, New TextBox, "", 215, 35, 200, 0)
        Label28 = put(pnlLS, New Label, "Link Server registration ID:", 15, 66, 0, 0)
        txtLSRegID = put(pnlLS, New TextBox, "", 215, 63, 200, 0)
        Label1 = put(pnlLS, New Label, "Outlook Messenger registration ID:", 15, 94, 0, 0)
        txtOMRegID = put(pnlLS, New TextBox, "", 215, 91, 200, 0)
        LinkLabel1 = put(pnlLS, New LinkLabel, "Get Outlook Messenger", 215, 117, 0, 0)
        Label29 = put(pnlLS, New Label, "Without registration IDs the 30-day trial applies.", 15, 140, 0, 0)
        Label19 = put(pnlLS, New Label, "Chat Log", 15, 170, 0, 0)
        chkLog = put(pnlLS, New CheckBox, "Keep a chat log", 15, 193, 0, 0)
        Label13 = put(pnlLS, New Label, "Log folder:", 15, 221, 0, 0)
        txtLogPath = put(pnlLS, New TextBox, "", 215, 218, 170, 0)
        btnLogBrowse = put(pnlLS, New Button, "...", 390, 217, 25, 23)
        Label14 = put(pnlLS, New Label, "Encryption", 15, 255, 0, 0)
        chkEncryption = put(pnlLS, New CheckBox, "Encrypt messages", 15, 278, 0, 0)
        gbEncrypt = put(pnlLS, New GroupBox, "Encryption key", 15, 303, 400, 75)
        optSystemKey = put(gbEncrypt, New RadioButton, "System key", 10, 20, 0, 0)
        optCustomKey = put(gbEncrypt, New RadioButton, "Custom key:", 10, 45, 0, 0)
        txtCustomKey = put(gbEncrypt, New TextBox, "", 130, 44, 255, 0)
        Label3 = put(pnlLS, New Label, "Database", 15, 395, 0, 0)
        lblDatabase = put(pnlLS, New Label, "Current Database:", 15, 418, 0, 0)
        lnkSwitchDatabase = put(pnlLS, New LinkLabel, "Switch...", 200, 418, 0, 0)
        Label7 = put(pnlLS, New Label, "Clients", 15, 450, 0, 0)
        btnClientSettings = put(pnlLS, New Button, "Client Settings...", 15, 473, 130, 25)
        Label30 = put(pnlLS, New Label, "Central Logging", 440, 10, 0, 0)
        chkCSConnect = put(pnlLS, New CheckBox, "Connect to the chat server", 440, 35, 0, 0)
        Label17 = put(pnlLS, New Label, "Chat server:", 440, 66, 0, 0)
        txtChatServer = put(pnlLS, New TextBox, "", 580, 63, 240, 0)
        Label16 = put(pnlLS, New Label, "Access key:", 440, 94, 0, 0)
        txtAccessKey = put(pnlLS, New TextBox, "", 580, 91, 240, 0)
        chkProxy = put(pnlLS, New CheckBox, "Use a proxy server", 440, 119, 0, 0)
        gbProxy = put(pnlLS, New GroupBox, "Proxy", 440, 145, 380, 110)
        Label15 = put(gbProxy, New Label, "Server:", 10, 23, 0, 0)
        txtProxyServer = put(gbProxy, New TextBox, "", 100, 20, 150, 0)
        Label4 = put(gbProxy, New Label, "Port:", 260, 23, 0, 0)
        txtProxyPort = put(gbProxy, New TextBox, "", 300, 20, 60, 0)
        Label12 = put(gbProxy, New Label, "User:", 10, 51, 0, 0)
        txtProxyUser = put(gbProxy, New TextBox, "", 100, 48, 150, 0)
        Label11 = put(gbProxy, New Label, "Password:", 10, 79, 0, 0)
        txtProxyPassword = put(gbProxy, New TextBox With {.PasswordChar = "*"c}, "", 100, 76, 150, 0)
        GroupBox1 = put(pnlLS, New GroupBox, "Active Directory", 440, 270, 380, 80)
        chkADAuthentication = put(GroupBox1, New CheckBox, "Authenticate users against Active Directory", 10, 20, 0, 0)
        Label5 = put(GroupBox1, New Label, "LDAP host name:", 10, 50, 0, 0)
        txtLDAPHostName = put(GroupBox1, New TextBox, "", 130, 47, 235, 0)
        btnSave = put(pnlLS, New Button, "Save", 440, 473, 90, 25)
        btnLSSave = put(pnlLS, New Button, "Save && Restart", 540, 473, 110, 25)
        btnLSReset = put(pnlLS, New Button, "Reset", 660, 473, 90, 25)

        ' Plugins
        Label8 = put(pnlPlugin, New Label, "Plugin Settings", 20, 10, 0, 0)
        Label6 = put(pnlPlugin, New Label, "Plugin port no.:", 20, 38, 0, 0)
        txtPluginPortNo = put(pnlPlugin, New TextBox, "", 150, 35, 80, 0)
        btnSavePluginSettings = put(pnlPlugin, New Button, "Save", 240, 34, 75, 23)
        Label20 = put(pnlPlugin, New Label, "Install Plugin", 20, 75, 0, 0)
        Label21 = put(pnlPlugin, New Label, "Plugin file (.zip):", 20, 103, 0, 0)
        txtPluginPath = put(pnlPlugin, New TextBox, "", 150, 100, 350, 0)
        btnPluginBrowse = put(pnlPlugin, New Button, "...", 505, 99, 30, 23)
        btnInstallPlugin = put(pnlPlugin, New Button With {.Enabled = False}, "Install", 540, 99, 75, 23)
        Label23 = put(pnlPlugin, New Label, "Installed Plugins", 20, 140, 0, 0)
        Label24 = put(pnlPlugin, New Label, "Right-click a plugin to open or delete it.", 20, 160, 0, 0)
        lstvPlugin = put(pnlPlugin, New ListView With {.View = View.Details, .FullRowSelect = True, .HideSelection = False}, Nothing, 20, 180, 600, 300)

        ' Central log
        Label26 = put(pnlCentralLog, New Label, "User:", 20, 15, 0, 0)
        cboCLUser = put(pnlCentralLog, New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}, Nothing, 70, 12, 200, 0)
        Label27 = put(pnlCentralLog, New Label, "From:", 290, 15, 0, 0)
        dtpCLFrom = put(pnlCentralLog, New DateTimePicker With {.Format = DateTimePickerFormat.Short}, Nothing, 335, 12, 110, 0)
        Label9 = put(pnlCentralLog, New Label, "To:", 460, 15, 0, 0)
        dtpCLTo = put(pnlCentralLog, New DateTimePicker With {.Format = DateTimePickerFormat.Short}, Nothing, 490, 12, 110, 0)
        btnCLGo = put(pnlCentralLog, New Button, "Go", 615, 11, 60, 23)
        lblCLFailure = put(pnlCentralLog, New Label With {.ForeColor = Color.Red, .Visible = False}, "No log entries found.", 20, 40, 0, 0)
        lblCLLoading = put(pnlCentralLog, New Label With {.TextAlign = ContentAlignment.MiddleCenter, .BackColor = SystemColors.Window, .Visible = False}, "Loading...", 21, 61, 598, 298)
        colTime = New DataGridViewTextBoxColumn With {.HeaderText = "Time", .DataPropertyName = "Logtime", .Width = 130}
        colFrom = New DataGridViewTextBoxColumn With {.HeaderText = "From", .DataPropertyName = "Fromuser", .Width = 120}
        colTo = New DataGridViewTextBoxColumn With {.HeaderText = "To", .DataPropertyName = "Touser", .Width = 120}
        colMessage = New DataGridViewTextBoxColumn With {.HeaderText = "Message", .DataPropertyName = "Message", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill}
        dgvCentralLog = put(pnlCentralLog, New DataGridView With {.ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False}, Nothing, 20, 60, 600, 300)
        dgvCentralLog.Columns.AddRange(New DataGridViewColumn() {colTime, colFrom, colTo, colMessage})

        ' Cluster link servers
        Label22 = put(pnlClusterLinkserver, New Label, "Identification name:", 20, 15, 0, 0)
        txtIdentificationName = put(pnlClusterLinkserver, New TextBox, "", 150, 12, 150, 0)
        btnSaveIdentification = put(pnlClusterLinkserver, New Button, "Save", 310, 11, 75, 23)
        Label33 = put(pnlClusterLinkserver, New Label, "Cluster Link Servers", 20, 50, 0, 0)
        picAddClusterLinkserver = put(pnlClusterLinkserver, New PictureBox With {.BackColor = SystemColors.ControlDark}, Nothing, 160, 47, 20, 20)
        lstvClusterLinkserver = put(pnlClusterLinkserver, New ListView With {.View = View.Details, .FullRowSelect = True, .HideSelection = False, .SmallImageList = ListViewSmallImageList}, Nothing, 20, 75, 600, 300)

        ' Frame: menu and toolbar docked on top, status strip below, split container in between
        ' (docked on the form itself: Mono's ToolStripPanel does not keep its height for two rows)
        ToolStripContainer = New ToolStripContainer With {.Dock = DockStyle.Fill}
        ToolStripContainer.ContentPanel.Controls.Add(SplitContainer)
        Controls.AddRange(New Control() {ToolStripContainer, tStrip, MenuStrip, StatusStrip})
        MainMenuStrip = MenuStrip
        KeyPreview = True
        Text = "LinkServerPro Manager"
        ClientSize = New Size(960, 640)
    End Sub
End Class
