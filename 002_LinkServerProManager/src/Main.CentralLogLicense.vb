' Backs the main form's central chat log viewer, the license check, and several toolbar handlers
' for plugin, database and cluster link server settings. The log viewer reads one CSV file per
' user from each dated subfolder under the configured chat log path, builds a DataTable with a
' header row per day, binds it to the grid and then shades the rows by conversation. The license
' check combines registration keys from text boxes, config and registry with a 30-day trial whose
' start and last-run times are stored in the registry through Encode and Decode. The cluster view
' rebuilds its list view from the lists returned by gLS and summarises local and remote shared
' users per server.
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports OM.OMLSDB.DTO
Imports OM.OMLSDB.BLL

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Always returns True; success or failure is shown only through lblCLFailure, which the
    ''' Finally block displays when no rows were bound or an exception ended the load.
    ''' </summary>
    Public Function ViewUserCentralLog() As Boolean
        Dim bLoaded As Boolean
        Dim dtStart As Date
        Dim dtEnd As Date
        Dim sFilename As String
        Dim ChatLogPath As String = ConfigOpt.GetOption("ChatLogPath", "")

        Dim lastFromUser As String = String.Empty
        Dim lastToUser As String = String.Empty
        Dim sLastDate As String = String.Empty
        Dim bHighlight As Boolean

        Try
            Dim logDate As Date
            Dim bWithinRange As Boolean
            Dim subDirectories As IO.DirectoryInfo()
            Dim dir As IO.DirectoryInfo
            Dim sDir As String
            Dim dr As DataRow
            Dim dt As DataTable
            Dim sLogFile As String
            Dim dinfo As IO.DirectoryInfo

            Dim currentRow As String()


            lblCLLoading.Visible = True
            lblCLFailure.Visible = False

            ' Round-tripping through the short date string drops the time of day, so both bounds
            ' are midnight and a folder dated on the end day still passes the inclusive range
            ' test.
            dtStart = CDate(dtpCLFrom.Value.ToString("d"))
            dtEnd = CDate(dtpCLTo.Value.ToString("d"))

            ' The user combo's selected value is the file name stem, so each day folder is probed
            ' for the same file name.
            sFilename = String.Format("{0}.csv", cboCLUser.SelectedValue)

            dinfo = New IO.DirectoryInfo(ChatLogPath)
            subDirectories = dinfo.GetDirectories()
            ' Windows lists the day folders by name; other file systems do not, so sort them.
            Array.Sort(subDirectories, Function(a, b) String.CompareOrdinal(a.Name, b.Name))

            dt = New DataTable
            dt.Columns.Add("Logtime")
            dt.Columns.Add("Fromuser")
            dt.Columns.Add("Touser")
            dt.Columns.Add("Message")

            For Each dir In subDirectories
                sDir = dir.Name
                sLogFile = System.IO.Path.Combine(ChatLogPath, sDir, sFilename)

                ' Day folders without this user's file are skipped before the folder name is
                ' parsed as a date.
                If Not File.Exists(sLogFile) Then Continue For

                ' The folder name is read as four year digits, then two month digits, then its
                ' last two characters as the day; a name that does not parse makes CDate throw and
                ' ends the whole load.
                logDate = CDate(sDir.Substring(0, 4) & "/" & sDir.Substring(4, 2) & "/" & sDir.Substring(sDir.Length - 2, 2))
                bWithinRange = (logDate >= dtStart And logDate <= dtEnd)

                If Not bWithinRange Then Continue For

                Using parser As New FileIO.TextFieldParser(sLogFile)

                    With parser
                        ' Lines starting with "#" are skipped, and quoted fields may contain
                        ' commas.
                        .CommentTokens = {"#"}
                        .SetDelimiters(",")
                        .HasFieldsEnclosedInQuotes = True

                        ' A blank-user row labelled with the folder date is added before that
                        ' day's messages; the shading loop below recognises it by its empty users.
                        dr = dt.NewRow
                        dr("Logtime") = logDate.ToString("MMM dd, yyyy")
                        dr("Fromuser") = String.Empty
                        dr("Touser") = String.Empty
                        dr("Message") = String.Empty
                        dt.Rows.Add(dr)

                        While Not .EndOfData
                            ' Each record must have at least four fields, otherwise indexing
                            ' currentRow throws and the whole load stops.
                            currentRow = .ReadFields()
                            dr = dt.NewRow
                            dr("Logtime") = currentRow(0)
                            dr("Fromuser") = currentRow(1)
                            dr("Touser") = currentRow(2)
                            dr("Message") = currentRow(3)
                            dt.Rows.Add(dr)
                        End While
                    End With
                End Using
            Next

            dgvCentralLog.DataSource = Nothing
            If dt.Rows.Count > 0 Then
                bLoaded = True

                ' The grid keeps its designer columns, and the unsorted DefaultView keeps table
                ' order, so grid row ctr matches table row ctr in the loop below.
                dgvCentralLog.AutoGenerateColumns = False
                dgvCentralLog.DataSource = dt.DefaultView

                Dim ctr As Integer = 0
                Dim sFrom As String = String.Empty
                Dim sTo As String = String.Empty
                Dim bColor As Boolean = False

                For Each dr In dt.Rows
                    ' A row continues the current conversation when its users equal the remembered
                    ' pair in either direction, so A to B and B to A share one shade. Example: day
                    ' header, A-B, B-A, A-C gives no shade, no shade, no shade, gray, because the
                    ' first change away from the empty header pair does not toggle.
                    If Not ((sFrom = dr.Item("Fromuser") And sTo = dr.Item("Touser")) Or (sFrom = dr.Item("Touser") And sTo = dr.Item("Fromuser"))) Then
                        ' The colour flips only when leaving a non-empty pair, so entering a new
                        ' day's header flips it, but the first conversation after that header
                        ' keeps the same shade.
                        If Not String.IsNullOrEmpty(sFrom) AndAlso Not String.IsNullOrEmpty(sTo) Then
                            bColor = Not bColor
                        End If

                        sFrom = dr.Item("Fromuser")
                        sTo = dr.Item("Touser")
                    End If

                    If bColor Then
                        dgvCentralLog.Rows(ctr).DefaultCellStyle.BackColor = Color.LightGray
                    End If

                    ' Day header rows have empty users, so they get yellow bold, which overrides
                    ' any gray set just above.
                    If String.IsNullOrEmpty(sFrom) AndAlso String.IsNullOrEmpty(sTo) Then
                        dgvCentralLog.Rows(ctr).DefaultCellStyle.BackColor = Color.Yellow
                        dgvCentralLog.Rows(ctr).DefaultCellStyle.Font = New Font("Arial", 9, FontStyle.Bold)
                    End If

                    ctr += 1
                Next
            End If
        Catch ex As Exception
        Finally
            If Not bLoaded Then
                lblCLFailure.Visible = True
            End If

            lblCLLoading.Visible = False
        End Try

        Return True
    End Function

    Public Shared Function BytesToString(ByVal bytes As Byte()) As String
        ' Decodes the bytes with Windows code page 1252.
        Return System.Text.Encoding.GetEncoding(1252).GetString(bytes)
    End Function

#Region "Toolbar"

    ''' <summary>
    ''' Sizes the grid to the panel with fixed margins, then lays the loading label over the grid
    ''' one pixel inside each edge so it covers the grid while a load runs.
    ''' </summary>
    Private Sub ResizeCentralLogCtrl()
        dgvCentralLog.Width = pnlCentralLog.Width - 50
        dgvCentralLog.Height = pnlCentralLog.Height - dgvCentralLog.Top - 20

        lblCLLoading.Width = dgvCentralLog.Width - 2
        lblCLLoading.Height = dgvCentralLog.Height - 2
        lblCLLoading.Top = dgvCentralLog.Top + 1
        lblCLLoading.Left = dgvCentralLog.Left + 1
    End Sub

    ''' <summary>
    ''' Shows the central log panel, fills the user list, then sizes the controls; the sizing has to
    ''' happen here because Main_Resize only resizes panels that are already visible.
    ''' </summary>
    Private Sub CentralLogToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CentralLogToolStripMenuItem.Click
        resetButtons()

        If Not pnlCentralLog.Visible Then
            pnlCentralLog.Visible = True
        End If

        LoadCentralLogUsers()
        ResizeCentralLogCtrl()
    End Sub

    Private Sub btnCLGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCLGo.Click
        ViewUserCentralLog()
    End Sub

    ''' <summary>
    ''' Only visible panels are resized; hidden ones are sized by their own show handlers.
    ''' </summary>
    Private Sub Main_Resize(ByVal sender As System.Object, ByVal e As EventArgs) Handles Me.Resize
        If pnlPlugin.Visible Then
            ResizePluginCtrl()
        End If

        If pnlCentralLog.Visible Then
            ResizeCentralLogCtrl()
        End If

        If pnlClusterLinkserver.Visible Then
            ResizeClusterLinkserverCtrl()
        End If
    End Sub

    ''' <summary>
    ''' Opens the import/export dialog modally; any exception from it is reported in a message box
    ''' and the form reference is then released.
    ''' </summary>
    Private Sub UserImportExportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserImportExportToolStripMenuItem.Click
        Dim frm As New frmUserImportExport

        Try
            With frm
                .Text = "User Import Export"

                Dim result As DialogResult = .Show_Dialog(Me)
                If result = Windows.Forms.DialogResult.OK Then

                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        frm = Nothing
    End Sub

#End Region

#Region "License"

    ''' <summary>
    ''' Returns True when the Link Server key is valid or the trial is still running, and when any
    ''' entered Outlook Messenger key also validates. OMKeyValid is set to False only when that
    ''' second key fails. An exception before the final assignment leaves the default False.
    ''' </summary>
    Private Function CheckVersionLicense(Optional ByRef OMKeyValid As Boolean = True) As Boolean
        Dim isTrial As Boolean
        Dim isExpired As Boolean
        Dim nDaysLeft As Integer
        Dim sRegID, OMRegID As String
        Dim KeyValidation As New KeyValidation
        Dim LSKeyValidation As New LSProKeyValidation
        Dim reg As Microsoft.Win32.RegistryKey
        Dim zcsInstallDate As String = ""
        Dim zcsLastTimeOnline As String = ""
        Dim companyName As String
        Dim bValid As Boolean

        ' Values typed in the form take precedence; company name and registration ID fall back to
        ' the decrypted config option and registry value only when their text box is empty.
        sRegID = txtLSRegID.Text
        OMRegID = txtOMRegID.Text
        companyName = txtCompanyName.Text

        bValid = False

        Try
            SetLSLicenseKeyStatus(Me, String.Empty)

            If companyName = "" Then companyName = modSettingEnc.DecryptStr(ConfigOpt.GetOption("CompanyName", ""), "OM")

            If sRegID = "" Then
                reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Mtqsn", True)

                If Not reg Is Nothing Then
                    sRegID = modSettingEnc.DecryptStr(reg.GetValue("MTN", ""), "OM")
                End If
            End If

            ' Two registry values hold the encoded trial install time and last-run time, read as
            ' strings; missing keys leave them empty.
            reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Rczse", True)

            If Not reg Is Nothing Then
                zcsInstallDate = reg.GetValue("ZCS", "")
            End If

            reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\MEBUD", True)

            If Not reg Is Nothing Then
                zcsLastTimeOnline = reg.GetValue("DUB", "")
            End If

            If Not reg Is Nothing Then reg.Close()

            ' Without both a registration ID and a company name the product runs as a trial.
            If sRegID = "" Or companyName = "" Then
                isTrial = True

                ' On first run both markers are written with the current time, so the trial starts
                ' now.
                If Len(zcsInstallDate) = 0 Then
                    reg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Rczse")
                    reg.SetValue("ZCS", Encode(Now))

                    reg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\MEBUD")
                    reg.SetValue("DUB", Encode(Now))

                    zcsInstallDate = Now
                    zcsLastTimeOnline = Now

                ElseIf zcsLastTimeOnline = Nothing Or Len(zcsInstallDate) = 0 Then
                    isExpired = True
                Else
                    ' Decode returns a Date that is stored back into the string variables, so
                    ' IsDate and CDate below reparse it with the current culture.
                    zcsInstallDate = Decode(zcsInstallDate)
                    zcsLastTimeOnline = Decode(zcsLastTimeOnline)

                    If Not IsDate(zcsLastTimeOnline) Or Not IsDate(zcsInstallDate) Then
                        isExpired = True
                    Else
                        ' A last-run time earlier than the install time, or later than now, means
                        ' the stored times or the clock are inconsistent, and the trial is treated
                        ' as expired.
                        If CDate(zcsLastTimeOnline) < CDate(zcsInstallDate) Then
                            isExpired = True
                        End If

                        If CDate(zcsLastTimeOnline) > Now Then
                            isExpired = True
                        End If
                    End If

                End If

                If Not isExpired Then
                    ' The last-run marker is refreshed on every successful trial check, so a later
                    ' clock set back before this moment fails the check above.
                    reg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\MEBUD")
                    reg.SetValue("DUB", Encode(Now))

                    ' Days left counts day boundaries from now to install plus 30 days. Example:
                    ' installed 10 days ago gives 20; on or after day 30 the result is 0 or less
                    ' and the trial expires.
                    nDaysLeft = DateDiff("d", Now, DateAdd(DateInterval.Day, 30, CDate(zcsInstallDate)))

                    If Val(nDaysLeft) <= 0 Then
                        isExpired = True
                    End If
                End If

                If isExpired Then
                    SetLSLicenseKeyStatus(Me, "LinkServerPro Expired!")
                ElseIf isTrial Then
                    SetLSLicenseKeyStatus(Me, "Trial Version, " & nDaysLeft & " Days Remaining.")

                    ' A running trial sets MaxUsers to -1 and is accepted.
                    MaxUsers = -1

                    bValid = True
                Else
                    SetLSLicenseKeyStatus(Me, "Invalid.")
                End If

            Else
                Try
                    ' With a registration ID and company name, the Link Server key is validated
                    ' and the status strip items are hidden on success; a validator exception's
                    ' message becomes the status text.
                    If LSKeyValidation.IsRegistrationValid(companyName, sRegID) Then
                        ToolStripLSProStatus.Visible = False
                        ToolStripSeparator3.Visible = False

                        bValid = True
                    Else
                        SetLSLicenseKeyStatus(Me, "Invalid Link Server Registration Key!")
                    End If
                Catch ex As Exception
                    SetLSLicenseKeyStatus(Me, ex.Message)
                End Try
            End If

            ' The Outlook Messenger key is checked only when the Link Server check passed and an
            ' ID was entered, and its failure overrides the earlier success.
            If bValid AndAlso Not String.IsNullOrEmpty(OMRegID) Then
                If KeyValidation.IsRegistrationValid(companyName, OMRegID) Then
                    bValid = True
                Else
                    bValid = False
                    OMKeyValid = False
                    SetLSLicenseKeyStatus(Me, "Invalid Outlook Messenger Registration Key!")
                End If
            End If

            If Not bValid Then
                ToolStripLSProStatus.Visible = True
                ToolStripSeparator1.Visible = True
            End If

            CheckVersionLicense = bValid
        Catch ex As Exception
        End Try

        Return CheckVersionLicense
    End Function

    ''' <summary>
    ''' Encodes a time as the whole days since a fixed base date, then "Z", then HHmmss. Example:
    ''' 100 days after the base at 14:03:09 gives "100Z140309". On error it logs and returns
    ''' Nothing.
    ''' </summary>
    Private Function Encode(ByVal pDate As Date) As String
        Dim EDate As String
        Dim nDate As Integer

        Try
            ' Encode parses the base date from a string while Decode uses a date literal; both
            ' must name the same day, or decoded times shift.
            nDate = DateDiff("d", CDate("Dec/05/2011"), pDate)
            EDate = nDate & "Z" & pDate.ToString("HH") & pDate.ToString("mm") & pDate.ToString("ss")

            Encode = EDate
        Catch ex As Exception
            AppendFile("*** Error in Encode: " & ex.Message)

            Encode = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reverses Encode: the digits before "Z" are days added to the base date, and the next six
    ''' characters are read as hh, mm and ss. Example: "100Z140309" gives the base plus 100 days at
    ''' 14:03:09. On error it logs and returns the default Date.
    ''' </summary>
    Private Function Decode(ByVal pCode As String) As Date
        Dim STime As String
        Dim ddays As Integer
        Dim Today As Date

        Try
            ddays = Val(Mid(pCode, 1, InStr(1, pCode, "Z") - 1))
            STime = Mid(pCode, InStr(1, pCode, "Z") + 1, 2) & ":"
            STime = STime & Mid(pCode, InStr(1, pCode, "Z") + 3, 2) & ":"
            STime = STime & Mid(pCode, InStr(1, pCode, "Z") + 5, 2)

            Today = DateAdd(DateInterval.Day, ddays, #12/5/2011#)
            ' The date and time are joined as text and converted back to a Date through the
            ' current culture.
            Today = Today & " " & STime

            Decode = Today
        Catch ex As Exception
            AppendFile("*** Error in Decode: " & ex.Message)
        End Try
    End Function

    Private Sub ClearPasswordToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearPasswordToolStripMenuItem.Click
        ' SaveSetting writes to the per-user Visual Basic program settings, and an empty string
        ' here clears the saved "Passw" value.
        SaveSetting(Application.ProductName, "Screen", "Passw", String.Empty)
        ClearPasswordToolStripMenuItem.Enabled = False
    End Sub

#End Region

#Region "Link Server"

#Region "Toolbar"

    ''' <summary>
    ''' The database caption is refreshed only when the settings dialog returns OK; the cursor is
    ''' reset even after an error.
    ''' </summary>
    Private Sub lnkSwitchDatabase_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSwitchDatabase.LinkClicked
        Dim frm As New frmDatabaseSettings
        Try
            Cursor = Cursors.WaitCursor
            With frm
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    SetDBCaption()
                End If
            End With

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Cursor = Cursors.Default
        frm = Nothing
    End Sub

    ''' <summary>
    ''' Menu items reuse the matching button handlers with Nothing for sender and e, so those
    ''' handlers must not use either argument.
    ''' </summary>
    Private Sub ServicesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServicesToolStripMenuItem.Click
        btnServices_Click(Nothing, Nothing)
    End Sub

    Private Sub GroupsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupsToolStripMenuItem.Click
        btnGroups_Click(Nothing, Nothing)
    End Sub

    Private Sub UsersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsersToolStripMenuItem.Click
        btnUsers_Click(Nothing, Nothing)
    End Sub

    Private Sub PluginsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PluginsToolStripMenuItem.Click
        btnPlugin_Click(Nothing, Nothing)
    End Sub

    Private Sub LinkServerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkServerToolStripMenuItem.Click
        btnLinkServer_Click(Nothing, Nothing)
    End Sub

    Private Sub chkADAuthentication_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADAuthentication.CheckedChanged
        txtLDAPHostName.Enabled = chkADAuthentication.Checked
    End Sub

    ''' <summary>
    ''' Acts only when the entered port differs from the configured one. TryParse leaves 0 for text
    ''' that is not a number, so such text is rejected as invalid unless the stored port is also
    ''' unparsable or 0, in which case nothing happens.
    ''' </summary>
    Private Sub btnSavePluginSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSavePluginSettings.Click
        Try
            Dim portNo As Integer = 0
            Dim prevPortNo As Integer = 0

            Int32.TryParse(ConfigOpt.GetOption("PLUGINPORTNO", ""), prevPortNo)

            Int32.TryParse(txtPluginPortNo.Text, portNo)

            If prevPortNo <> portNo Then
                If portNo > 0 Then
                    If Not CheckPortNumberBusy(portNo) Then
                        ' The services table entry for row 0 lists the fixed TCP port together
                        ' with the new plugin port; the running service needs a restart to use the
                        ' new port.
                        m_services(0, 3) = "TCP:14221, " & portNo
                        ConfigOpt.SetOption("PLUGINPORTNO", portNo)
                        ConfigOpt.Store()

                        MsgBox("You will need to restart Link Server Pro Service for the changes to take effect.", MsgBoxStyle.Information, "Linkserver Promanager")
                    Else
                        btnSavePluginSettings.Enabled = False
                        ' Restoring the previous port raises TextChanged, which re-enables the
                        ' button; the Finally block runs afterwards and disables it again.
                        txtPluginPortNo.Text = prevPortNo
                        MsgBox("Port number """ & portNo & """ is busy.", MsgBoxStyle.Information, "Linkserver Promanager")
                    End If
                Else
                    MsgBox("Invalid Port No", MsgBoxStyle.Critical, "Linkserver Promanager")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
        Finally
            btnSavePluginSettings.Enabled = False
        End Try


    End Sub

    Private Sub txtPluginPortNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPluginPortNo.TextChanged
        btnSavePluginSettings.Enabled = Not String.IsNullOrEmpty(txtPluginPortNo.Text)
    End Sub

    ''' <summary>
    ''' Tests a port by binding and listening on all IPv4 addresses. Any exception, including an
    ''' out-of-range port number, counts as busy. On success the function falls through and returns
    ''' False, and the socket is closed so the port is free again.
    ''' </summary>
    Private Function CheckPortNumberBusy(ByVal portNumber As Integer) As Boolean
        Dim sock As Socket = Nothing

        Try
            sock = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            sock.Bind(New Net.IPEndPoint(Net.IPAddress.Any, portNumber))
            sock.Listen(1)
        Catch ex As Exception
            Return True
        Finally
            If Not sock Is Nothing Then
                sock.Close()
                sock.Dispose()
            End If
        End Try
    End Function

    Private Sub txtPluginPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPluginPath.TextChanged
        btnInstallPlugin.Enabled = Not String.IsNullOrEmpty(txtPluginPath.Text)
    End Sub

    ''' <summary>
    ''' Opens the help file next to the executable through its shell association, and does nothing
    ''' if the file is missing.
    ''' </summary>
    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContentsToolStripMenuItem.Click
        Dim help As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "LinkServerPro.chm")

        If File.Exists(help) Then
            Process.Start(help)
        End If
    End Sub

#End Region

#Region "Cluster Link Server"

    ''' <summary>
    ''' Rebuilds the cluster link server list view from gLS: adding a new entry needs a configured
    ''' identification name, and columns and items are recreated on each call. Errors restore the
    ''' cursor and show a message box.
    ''' </summary>
    Private Sub LoadClusterLinkserver()
        Dim lstItem As ListViewItem
        Dim ShareUsers As String

        Try
            Dim linkserver As ClusterLinkServer
            Dim clusterUserList() As ClusterUser

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            LoadIdentificationName()

            If String.IsNullOrEmpty(ConfigOpt.GetOption("IdentificationName", "")) Then
                mnuClusterLinkserverNew.Enabled = False
            Else
                mnuClusterLinkserverNew.Enabled = True
            End If

            mnuClusterLinkserverEdit.Enabled = False
            mnuClusterLinkserverDelete.Enabled = False

            ResetTBButtons()

            lstvClusterLinkserver.Items.Clear()
            lstvClusterLinkserver.Columns.Clear()
            lstvClusterLinkserver.Sorting = SortOrder.None
            lstView.Tag = "CLUSTERLINKSERVER"
            lstvClusterLinkserver.ContextMenuStrip = cmsClusterLinkserver

            lstvClusterLinkserver.Columns.Add("Remote LinkServer IP", 200, HorizontalAlignment.Left)
            lstvClusterLinkserver.Columns.Add("Shared Users", 200, HorizontalAlignment.Left)
            lstvClusterLinkserver.Columns.Add("Status", 200, HorizontalAlignment.Left)


            Dim clusterLinkserverList() As ClusterLinkServer = gLS.GetClusterLinkserverList()
            clusterUserList = gLS.GetClusterUserList()

            For Each linkserver In clusterLinkserverList
                ' A missing status and a missing new-user flag are normalised before the
                ' comparisons below use them.
                If linkserver.StatusMessage Is Nothing Then
                    linkserver.StatusMessage = String.Empty
                End If

                If Not linkserver.AvailableNewUser.HasValue Then
                    linkserver.AvailableNewUser = False
                End If

                ' The image key follows the status text: exactly "Connected" shows the connected
                ' icon, and any other text shows the disconnected one.
                lstItem = lstvClusterLinkserver.Items.Add(linkserver.LinkserverIP, IIf(linkserver.StatusMessage = "Connected", "CONNECT_LS", "DISCONNECT_LS"))

                ' The item's Tag carries the server's ID.
                lstItem.Tag = linkserver.ClusterLinkserverID

                If linkserver.AvailableNewUser Then
                    lstItem.Font = New Font(lstItem.Font, FontStyle.Bold)
                End If

                ShareUsers = String.Empty

                ' The shared-user summary is filled only when a user type is set. Type "A" shows
                ' all local users; otherwise it shows the count of ShareUser. The remote part is
                ' added only after a successful login. Example: type "B" with 3 share users, a
                ' successful login, not accepting all users, and 2 cluster users with this
                ' server's ID gives "Local: 3, Remote: 2".
                If Not String.IsNullOrEmpty(linkserver.UserType) Then
                    ShareUsers = String.Format("Local: {0}", linkserver.ShareUser.Count)

                    If linkserver.UserType = "A" Then
                        ShareUsers = "Local: All"
                    Else
                        ShareUsers = String.Format("Local: {0}", linkserver.ShareUser.Count)
                    End If

                    If linkserver.LoginSuccess Then
                        If linkserver.AcceptAllUsers Then
                            ShareUsers = String.Format("{0}, Remote: All", ShareUsers)
                        Else
                            ShareUsers = String.Format("{0}, Remote: {1}", ShareUsers, clusterUserList.Where(Function(x) x.ClusterLinkserverID = linkserver.ClusterLinkserverID).Count())
                        End If
                    End If
                End If

                lstItem.SubItems.Add(ShareUsers)
                lstItem.SubItems.Add(linkserver.StatusMessage)
            Next

            dispCount()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' When servers exist but no identification name is configured, the save-identification
            ' handler is invoked directly with Nothing arguments.
            If Not mnuClusterLinkserverNew.Enabled And clusterLinkserverList.Count() > 0 Then
                btnSaveIdentification_Click(Nothing, Nothing)
            End If

            ResetClusterLinkserverStatus()
            dispCount()
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MsgBox(ex.Message)
        End Try
    End Sub

#Region "Toolbar"

    ''' <summary>
    ''' The order matters: other panels are reset, this button is outlined, and the panel is shown;
    ''' then the new-user count is set and the controls are sized before the list is loaded.
    ''' </summary>
    Private Sub btnClusterLinkServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClusterLinkServer.Click
        resetButtons()

        lblBtnClusterLinkServer.BorderStyle = BorderStyle.FixedSingle

        If Not pnlClusterLinkserver.Visible Then
            pnlClusterLinkserver.Visible = True
        End If
        SetNewClusterUserAvailableCount()

        ResizeClusterLinkserverCtrl()
        LoadClusterLinkserver()
    End Sub

#End Region

#End Region

#End Region
End Class
