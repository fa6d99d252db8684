' Fills one shared list view with groups or users, runs the dialogs that add, edit and delete
' them, and loads the licensing-server settings into their panel. lstView.Tag records which view
' is showing ("GROUP", "USER" or "LS"), and the File menu handlers read it to decide whether to
' reload first. Each row's Tag holds the record ID, and that ID is passed to a dialog through the
' dialog's own Tag. Tag 0 asks the dialog for a new record. After OK, the dialog's Tag is copied
' back onto the row. Rows are updated in place from the dialog's controls rather than by reloading
' the list.
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.Threading
Imports System.IO

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the list view for groups: it clears the rows and columns, sets the context menu,
    ''' and tags the view "GROUP". Edit and Delete start disabled here.
    ''' </summary>
    Private Sub LoadGroups()
        Try
            Cursor.Current = Cursors.WaitCursor
            mnuGroupNew.Enabled = True
            mnuGroupEdit.Enabled = False
            mnuGroupDelete.Enabled = False

            ResetTBButtons()
            lstView.Items.Clear()
            lstView.Columns.Clear()
            lstView.Sorting = SortOrder.None
            lstView.Tag = "GROUP"
            lstView.ContextMenuStrip = cmsGroup
            lstView.Columns.Add("Group Name", 200, HorizontalAlignment.Left)
            lstView.Columns.Add("Restrictions", 350, HorizontalAlignment.Left)

            ' Each row's Tag gets the GroupID, which the edit and delete handlers read back.
            Dim group() As OM.OMLSDB.DTO.Group = gLS.GetGroupList()
            Dim item As ListViewItem
            Dim r As String

            For Each g As OM.OMLSDB.DTO.Group In group
                item = lstView.Items.Add(g.GroupName, "GROUP")
                item.Tag = g.GroupID
                r = String.Empty

                ' Restriction names are gathered only when a filter type is set. For example,
                ' FilterType "GG" with groups A and B gives "Grant: A, B". A filter type with no
                ' restriction groups still yields a blank cell.
                If Not String.IsNullOrEmpty(g.FilterType) Then
                    r = String.Join(", ", g.RestrictionGroups.Select(Function(d) d.DisplayName).ToArray())
                End If

                If r.Length > 0 Then
                    item.SubItems.Add(getFilterCaption(g.FilterType) & r)
                Else
                    ' The blank subitem makes sure SubItems(1) exists, which the edit handler
                    ' writes to.
                    item.SubItems.Add("")
                End If
            Next
            dispCount()
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Tag 0 tells the dialog this is a new group. After OK, whatever the dialog left in its Tag
    ''' becomes the new row's ID.
    ''' </summary>
    Private Sub mnuGroupNew_Click(sender As System.Object, e As System.EventArgs) Handles mnuGroupNew.Click
        Dim d As New frmGroup
        Try
            Me.Cursor = Cursors.WaitCursor
            With d
                .Tag = 0
                .LoadData()
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Dim item As ListViewItem = lstView.Items.Add(.txtGroupName.Text, "GROUP")
                    item.Tag = .Tag
                    If Not String.IsNullOrEmpty(.RESTRICTIONGROUPS) Then
                        ' Same caption format as LoadGroups, built from the dialog's filter type
                        ' and restriction text.
                        item.SubItems.Add(getFilterCaption(.GetFilterType()) & .RESTRICTIONGROUPS)
                    Else
                        item.SubItems.Add("")
                    End If
                    dispCount()
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Me.Cursor = Cursors.Default
        d = Nothing
    End Sub

    Private Sub mnuGroupEdit_Click(sender As System.Object, e As System.EventArgs) Handles mnuGroupEdit.Click
        If lstView.Items.Count = 0 Then Exit Sub
        If lstView.SelectedItems.Count = 0 Then Exit Sub

        Dim d As New frmGroup
        Try
            Me.Cursor = Cursors.WaitCursor
            With d
                ' The selected row's GroupID goes to the dialog so it loads that group.
                .Tag = lstView.SelectedItems(0).Tag
                .LoadData()
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Dim i As ListViewItem = lstView.SelectedItems(0)
                    i.Text = .txtGroupName.Text

                    If Not String.IsNullOrEmpty(.RESTRICTIONGROUPS) Then
                        ' SubItems(1) is safe to index because both LoadGroups and the new-group
                        ' handler add exactly one subitem per row.
                        i.SubItems(1).Text = getFilterCaption(.GetFilterType()) & .RESTRICTIONGROUPS
                    Else
                        i.SubItems(1).Text = ""
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Me.Cursor = Cursors.Default
        d = Nothing
    End Sub

    Private Sub mnuGroupDelete_Click(sender As System.Object, e As System.EventArgs) Handles mnuGroupDelete.Click
        If lstView.Items.Count = 0 Then Exit Sub
        If lstView.SelectedItems.Count = 0 Then Exit Sub

        Try
            If MsgBox("Are you sure to delete this item ?", MsgBoxStyle.YesNo, "Group") = MsgBoxResult.Yes Then
                ' The row is removed only when DeleteGroup returns True. On False, nothing is
                ' shown and the row stays.
                If gLS.DeleteGroup(CType(lstView.SelectedItems(0).Tag, Integer)) Then
                    lstView.SelectedItems(0).Remove()
                    dispCount()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Group")
        End Try
    End Sub

    Private Sub btnGroups_Click(sender As System.Object, e As System.EventArgs) Handles btnGroups.Click
        resetButtons()
        lblBtnGroups.BorderStyle = BorderStyle.FixedSingle
        If Not lstView.Visible Then lstView.Visible = True
        LoadGroups()
    End Sub

    Private Sub mnuFileNewGroup_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileNewGroup.Click
        resetButtons()
        lblBtnGroups.BorderStyle = BorderStyle.FixedSingle
        If Not lstView.Visible Then lstView.Visible = True
        ' The list is reloaded only when another view is showing, so the new row lands in a group
        ' list.
        If lstView.Tag <> "GROUP" Then LoadGroups()
        mnuGroupNew_Click(Nothing, Nothing)
    End Sub

#Region "Users"

    ''' <summary>
    ''' "GG" and "DG" get a prefix. Any other code, including empty, gives "", so the caption is
    ''' just the names.
    ''' </summary>
    Private Function getFilterCaption(f As String) As String
        Select Case f
            Case "GG" : Return "Grant: "
            Case "DG" : Return "Deny: "
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Joins the display names of the non-deny restrictions for groupID with ";" and trims the
    ''' final separator. Names X and Y give "X;Y", and no match gives "".
    ''' </summary>
    Private Function getFilters(pUserRestriction() As OM.OMLSDB.DTO.GroupRestriction, groupID As Int64) As String
        Dim r() As OM.OMLSDB.DTO.GroupRestriction = (From f As OM.OMLSDB.DTO.GroupRestriction _
                                                    In pUserRestriction _
                                                    Where Not f.Deny AndAlso f.GroupID = groupID).ToArray()

        Dim s As New System.Text.StringBuilder
        For Each t As OM.OMLSDB.DTO.GroupRestriction In r
            s.Append(t.DisplayName & ";")
        Next
        If s.Length > 0 Then s.Remove(s.Length - 1, 1)

        Return s.ToString
    End Function

    ''' <summary>
    ''' Rebuilds the list view for users and tags it "USER". Only users with IsActive set are
    ''' listed.
    ''' </summary>
    Private Sub LoadUsers()
        Dim item As ListViewItem
        Dim e As OM.OMLSDB.DTO.User()
        Try
            Cursor.Current = Cursors.WaitCursor
            mnuUserNew.Enabled = True
            mnuUserEdit.Enabled = False
            mnuUserDelete.Enabled = False

            ResetTBButtons()
            lstView.Items.Clear()
            lstView.Columns.Clear()
            lstView.Sorting = SortOrder.None
            lstView.Tag = "USER"
            lstView.ContextMenuStrip = cmsUser
            lstView.Columns.Add("Display Name", 200, HorizontalAlignment.Left)
            lstView.Columns.Add("Login Name", 180, HorizontalAlignment.Left)
            lstView.Columns.Add("Group", 130, HorizontalAlignment.Left)
            lstView.Columns.Add("Phone", 130, HorizontalAlignment.Left)

            e = (From eu As OM.OMLSDB.DTO.User In gLS.GetUserList
                Where eu.IsActive
            ).ToArray

            For Each u As OM.OMLSDB.DTO.User In e
                ' The row's image comes from gender and role through GetGenderKey. The row's Tag
                ' holds the UserID.
                item = lstView.Items.Add(u.DisplayName, GetGenderKey(u.Gender, u.Role))
                item.Tag = u.UserID
                item.SubItems.Add(u.LoginName)
                item.SubItems.Add(u.GroupName)
                item.SubItems.Add(u.MobilePhone)
            Next

            ' The user limit is checked after filling because ResetNewMenu counts the rows now in
            ' the list.
            ResetNewMenu()
            dispCount()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds the image key. Gender "F" gives FEMALE and anything else gives MALE. Role "A"
    ''' replaces the key with ADMIN, and "M" appends _MANAGER, so ("F","M") gives "FEMALE_MANAGER".
    ''' Other roles keep the base key.
    ''' </summary>
    Private Function GetGenderKey(gender As String, role As String)
        Dim g As String = CStr(IIf(gender = "F", "FEMALE", "MALE"))
        Select Case role
            Case "A" : g = "ADMIN"
            Case "M" : g = String.Format("{0}_MANAGER", g)
        End Select
        Return g
    End Function

    Private Sub mnuUserNew_Click(sender As System.Object, e As System.EventArgs) Handles mnuUserNew.Click
        Dim d As New frmUser
        Try
            Me.Cursor = Cursors.WaitCursor

            With d
                .Tag = 0
                .Text = "Add New User"
                .LoadData()
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' A new user's role comes only from the manager box, "M" or "U", so this path
                    ' never produces the ADMIN key.
                    Dim item As ListViewItem = lstView.Items.Add(.txtDisplayName.Text, GetGenderKey(CStr(IIf(.optMale.Checked, "M", "F")), CStr(IIf(.chkManager.Checked, "M", "U"))))
                    item.Tag = .Tag
                    item.SubItems.Add(.txtLoginname.Text)
                    ' The group cell stays blank unless the combo's SelectedValue is above 0.
                    item.SubItems.Add(IIf(.cboGroup.SelectedValue > 0, .cboGroup.Text, ""))
                    item.SubItems.Add(.txtMobilePhone.Text)
                    ResetNewMenu()
                    dispCount()
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Me.Cursor = Cursors.Default
        d = Nothing
    End Sub

    Private Sub mnuUserEdit_Click(sender As System.Object, e As System.EventArgs) Handles mnuUserEdit.Click
        Dim d As New frmUser
        Try
            Me.Cursor = Cursors.WaitCursor

            With d
                .Tag = lstView.SelectedItems(0).Tag
                .Text = "Edit User"
                .LoadData()
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Dim i As ListViewItem = lstView.SelectedItems(0)
                    i.Text = .txtDisplayName.Text
                    ' A disabled manager box is read as role "A", so that user keeps the ADMIN
                    ' image.
                    i.ImageKey = CStr(GetGenderKey(CStr(IIf(.optMale.Checked, "M", "F")), CStr(IIf(.chkManager.Enabled, IIf(.chkManager.Checked, "M", "U"), "A"))))
                    i.SubItems(1).Text = .txtLoginname.Text
                    i.SubItems(2).Text = CStr(IIf(.cboGroup.SelectedValue > 0, .cboGroup.Text, ""))
                    i.SubItems(3).Text = .txtMobilePhone.Text
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Me.Cursor = Cursors.Default
        d = Nothing
    End Sub

    ''' <summary>
    ''' Deletes every selected user except rows whose image key is ADMIN. Those rows are neither
    ''' sent to the server nor removed.
    ''' </summary>
    Private Sub mnuUserDelete_Click(sender As System.Object, e As System.EventArgs) Handles mnuUserDelete.Click
        If lstView.Items.Count = 0 Then Exit Sub
        If lstView.SelectedItems.Count = 0 Then Exit Sub

        Try
            If MsgBox("Are you sure to delete this item(s) ?", MsgBoxStyle.YesNo, "Delete") = MsgBoxResult.Yes Then
                Dim deleteIDs As List(Of Int32) = New List(Of Integer)
                Dim deleteItems As New List(Of ListViewItem)
                For Each itm As ListViewItem In lstView.SelectedItems
                    If itm.ImageKey.Equals("ADMIN") Then
                        Continue For
                    Else
                        deleteIDs.Add(CInt(itm.Tag))
                        deleteItems.Add(itm)
                    End If
                Next
                ' If every selected row is an admin, no call is made and nothing is removed, but
                ' the menu and count are still refreshed.
                If deleteIDs.Count > 0 Then gLS.DeleteUser(deleteIDs)
                ' Rows go only after the server delete succeeded.
                For Each itm As ListViewItem In deleteItems
                    itm.Remove()
                Next
                ResetNewMenu()
                dispCount()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnUsers_Click(sender As System.Object, e As System.EventArgs) Handles btnUsers.Click
        resetButtons()
        lblBtnUsers.BorderStyle = BorderStyle.FixedSingle
        ' Multi-select is turned on for users so that several can be deleted at once.
        lstView.MultiSelect = True
        If Not lstView.Visible Then lstView.Visible = True
        LoadUsers()
    End Sub

    Private Sub mnuFileNewUser_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileNewUser.Click
        resetButtons()
        lblBtnUsers.BorderStyle = BorderStyle.FixedSingle
        If Not lstView.Visible Then lstView.Visible = True
        If lstView.Tag <> "USER" Then LoadUsers()
        mnuUserNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' MaxUsers of -1 means no limit. Otherwise New is disabled once the row count reaches the
    ''' limit: with MaxUsers 10 and 10 rows it is off, and with 9 rows it is on.
    ''' </summary>
    Private Sub ResetNewMenu()
        If MaxUsers = -1 Then Exit Sub
        If lstView.Items.Count >= MaxUsers Then
            mnuUserNew.Enabled = False
        Else
            mnuUserNew.Enabled = True
        End If
    End Sub

#End Region

#Region "Client Settings"

    ''' <summary>
    ''' Shows the client settings dialog. An OK result triggers nothing further here.
    ''' </summary>
    Private Sub btnClientSettings_Click(sender As System.Object, e As System.EventArgs) Handles btnClientSettings.Click
        Dim d As New frmClientSettings
        Try
            Me.Cursor = Cursors.WaitCursor
            With d
                .Text = "Client Settings"
                .LoadData()
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Me.Cursor = Cursors.Default
        d = Nothing
    End Sub

#End Region

#Region "Licensing Server"

    ''' <summary>
    ''' Appends one line to cs.log in the current directory. mutexFile serializes writers, and the
    ''' attribute keeps the method from being inlined or optimized. Each line is the current time
    ''' followed directly by the product name, ":" and the text.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
    Public Sub AppendFile(s As String)
        Dim li As String = CurDir() & "\cs.log"
        Dim sw As StreamWriter = Nothing

        Try
            mutexFile.WaitOne()
            Dim fs As New FileStream(li, FileMode.Append, FileAccess.Write)
            sw = New StreamWriter(fs)
            ' FileMode.Append already opens the file at its end. The seek keeps the writer there
            ' explicitly.
            sw.BaseStream.Seek(0, SeekOrigin.End)
            sw.WriteLine(Now & My.Application.Info.ProductName & ":" & s)
            sw.Close()
        Catch ex As Exception
            If sw IsNot Nothing Then sw.Close()
        Finally
            ' Releasing the mutex in Finally lets the next writer proceed even when the write
            ' throws.
            mutexFile.ReleaseMutex()
        End Try

    End Sub

    ''' <summary>
    ''' Fills the licensing panel from the registry and ConfigOpt and tags the view "LS". Stored
    ''' values are passed through DecryptStr with "OM" before they are shown.
    ''' </summary>
    Private Sub LoadLS()
        If Not pnlLS.Visible Then pnlLS.Visible = True

        lstView.Tag = "LS"
        Dim oE As String
        Dim LDAPHostName As String

        ' The key is opened writable. When the key is absent, the registration field is blanked.
        Dim oKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Mtqsn", True)

        If Not oKey Is Nothing Then
            txtLSRegID.Text = modSettingEnc.DecryptStr(CType(oKey.GetValue("MTN", ""), String), "OM")
            oKey.Close()
        Else
            txtLSRegID.Text = ""
        End If

        txtCompanyName.Text = modSettingEnc.DecryptStr(ConfigOpt.GetOption("CompanyName", ""), "OM")
        txtOMRegID.Text = modSettingEnc.DecryptStr(ConfigOpt.GetOption("OMRegID", ""), "OM")
        chkLog.Checked = CBool(ConfigOpt.GetOption("ChatLog", "false"))
        ' An unchanged Checked raises no CheckedChanged, so the fields are set to follow it here.
        chkLog_CheckedChanged(Nothing, Nothing)
        txtLogPath.Text = ConfigOpt.GetOption("ChatLogPath", "")

        ' "Y" turns the chat-server option on. EnableChatServer then brings the related controls
        ' into line with it.
        If ConfigOpt.GetOption("CS", "") = "Y" Then chkCSConnect.Checked = True Else chkCSConnect.Checked = False
        EnableChatServer()

        txtChatServer.Text = ConfigOpt.GetOption("CSServer", "")
        txtAccessKey.Text = modSettingEnc.DecryptStr(ConfigOpt.GetOption("Access", ""), "OM")

        LDAPHostName = ConfigOpt.GetOption("LDAPHOSTNAME", "")
        chkADAuthentication.Checked = False
        txtLDAPHostName.Text = String.Empty
        ' AD authentication is checked only when an LDAP host name is stored. The handler is
        ' called explicitly for the same reason as chkLog's.
        If Not String.IsNullOrEmpty(LDAPHostName) Then
            chkADAuthentication.Checked = True
            txtLDAPHostName.Text = LDAPHostName
        End If
        chkADAuthentication_CheckedChanged(Nothing, Nothing)

        ' An empty EncType turns encryption off. "S" selects the system key, and any other value
        ' selects a custom key decrypted from EncText.
        oE = ConfigOpt.GetOption("EncType", "")
        If oE = "" Then
            chkEncryption.Checked = False
            gbEncrypt.Enabled = False
            txtCustomKey.Text = ""
            optSystemKey.Checked = True
            optCustomKey.Checked = False
        Else
            chkEncryption.Checked = True
            gbEncrypt.Enabled = True
            If oE = "S" Then
                optSystemKey.Checked = True
                txtCustomKey.Text = ""
                txtCustomKey.Enabled = False
            Else
                optCustomKey.Checked = True
                txtCustomKey.Text = modSettingEnc.DecryptStr(ConfigOpt.GetOption("EncText", ""), "OM")
                txtCustomKey.Enabled = True
            End If
        End If

        Dim oP As String = ConfigOpt.GetOption("Proxy", "")

        ' With no proxy setting, the group is disabled and the port defaults to 1180. The other
        ' proxy fields are left as they are.
        If oP = "" Then
            chkProxy.Checked = False
            gbProxy.Enabled = False
            txtProxyPort.Text = CStr(1180)
        Else
            chkProxy.Checked = True
            gbProxy.Enabled = True
            txtProxyServer.Text = ConfigOpt.GetOption("ProxyServer", "")
            ' Val parses the stored port, so "8080" gives 8080. Text that is not a number gives 0
            ' and is reset to 1180 on the next line.
            txtProxyPort.Text = CStr(Val(ConfigOpt.GetOption("ProxyPort", "1180")))
            If Val(txtProxyPort.Text) = 0 Then txtProxyPort.Text = CStr(1180)
            txtProxyUser.Text = ConfigOpt.GetOption("ProxyUser", "")
            txtProxyPassword.Text = modSettingEnc.DecryptStr(ConfigOpt.GetOption("ProxyPw", ""), "OM")
        End If

        SetDBCaption()

        txtCompanyName.Focus()
        dispCount()
    End Sub

    ''' <summary>
    ''' DatabaseType "D", the default, shows the compact edition text, and any other value shows the
    ''' server text. The switch link is placed at the label's right edge so it sits just after the
    ''' caption.
    ''' </summary>
    Private Sub SetDBCaption()
        Dim dbType As String = ConfigOpt.GetOption("DatabaseType", "D")
        Dim s As String = "Current Database: "

        If dbType = "D" Then
            s = s & "Microsoft SQL Compact Edition"
        Else
            s = s & "Microsoft SQL Server"
        End If
        lblDatabase.Text = s
        lnkSwitchDatabase.Left = lblDatabase.Left + lblDatabase.Width
    End Sub

#End Region

End Class
