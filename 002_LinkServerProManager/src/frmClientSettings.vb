' A settings dialog that loads the client settings and the hide-offline state through gLS, lets
' the user edit them, and writes them back on OK. The caller runs LoadData to fill the controls.
' The hide-offline user and group list is built lazily into _HideOfflineUsers. The picker dialog
' may edit that list, and OK turns it into comma-separated ids or clears every hide-offline entry
' on the server.
Imports OM.OMLSDB.DTO

Public Class frmClientSettings

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Cursor = Cursors.WaitCursor


        Dim obj As OM.OMLSDB.DTO.ClientSettings = New OM.OMLSDB.DTO.ClientSettings
        ' Settings are always saved under id 1, whatever id was loaded.
        obj.CilentSettingId = 1
        obj.VoiceServerIp = Me.txtVoiceServerIP.Text
        obj.Idle = Me.chkIdle.Checked
        obj.IdleMinutes = Me.cboIdle.SelectedValue
        obj.ChangePassword = Me.chkChangePassword.Checked
        gLS.SaveClientSettings(obj)

        If chkHideOfflineUsers.Checked Then
            ' If the picker was never opened, the list is built here from the server flags. When
            ' no entry was hidden, that build marks every entry, so saving hides everyone.
            If _HideOfflineUsers Is Nothing Then LoadHideOfflineUsers()

            Dim sbUser As New System.Text.StringBuilder, sbGroup As New System.Text.StringBuilder

            For Each o As HideOfflineUsers In _HideOfflineUsers
                If o.HideOffline Then
                    If o.IsGroup Then
                        sbGroup.Append(o.ID).Append(",")
                    Else
                        sbUser.Append(o.ID).Append(",")
                    End If
                End If
            Next

            ' Drops the trailing comma, so ids 3 and 7 become "3,7" rather than "3,7,". An empty
            ' builder stays an empty string.
            If sbGroup.Length > 0 Then sbGroup.Remove(sbGroup.Length - 1, 1)
            If sbUser.Length > 0 Then sbUser.Remove(sbUser.Length - 1, 1)
            gLS.HideOfflineUsersOrGroups(sbGroup.ToString(), sbUser.ToString())
        Else
            ' Unchecking the box clears every hide-offline entry on the server, whatever the
            ' picker held.
            gLS.RemoveAllHideOffline()
        End If

        Me.Cursor = Cursors.Default
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Public Sub LoadData()
        Me.txtVoiceServerIP.Focus()
        LoadIdle()
        ' The button stays disabled until the checkbox below is set to True, which fires its
        ' CheckedChanged handler and enables it.
        btnHideOffilneUsers.Enabled = False

        Dim obj As OM.OMLSDB.DTO.ClientSettings = gLS.GetClientSettings()
        ' Without stored settings the form keeps its defaults, including idle at 5 minutes, and
        ' still shows the server's hide-offline state below.
        If obj IsNot Nothing Then
            Me.txtVoiceServerIP.Text = obj.VoiceServerIp
            Me.chkIdle.Checked = obj.Idle
            Me.cboIdle.SelectedValue = obj.IdleMinutes
            ' An IdleMinutes value outside 5, 10, 15 and 20 matches no row and leaves
            ' SelectedValue empty. A stored 7, for example, shows as 5.
            If cboIdle.SelectedValue Is Nothing Then cboIdle.SelectedValue = 5
            Me.chkChangePassword.Checked = obj.ChangePassword
        End If

        'load offline users/groups        
        If gLS.GetHideOfflineCount() > 0 Then
            chkHideOfflineUsers.Checked = True
        Else
            chkHideOfflineUsers.Checked = False
        End If

    End Sub
    Private Sub LoadIdle()
        Dim dt As New DataTable()
        Dim row As DataRow
        ' The value column holds 5, 10, 15 and 20 as integers, so SelectedValue = IdleMinutes finds
        ' them (Mono's ComboBox compares with Equals, not converting); the text column holds strings.
        dt.Columns.Add("V", GetType(Integer))
        dt.Columns.Add("T")
        ' Produces the rows 5, 10, 15 and 20.
        For i As Integer = 5 To 20 Step 5
            row = dt.NewRow()
            row.Item("V") = i
            row.Item("T") = i
            dt.Rows.Add(row)
        Next
        cboIdle.DisplayMember = "T"
        cboIdle.ValueMember = "V"
        cboIdle.DataSource = dt
        cboIdle.SelectedValue = 5
    End Sub

    Private Sub chkIdle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIdle.CheckedChanged
        ' The minutes can only be changed while idle is enabled.
        cboIdle.Enabled = chkIdle.Checked
    End Sub

    ''' <summary>
    ''' Stays Nothing until LoadHideOfflineUsers first runs. After that, the same list is reused by
    ''' the picker button and by OK.
    ''' </summary>
    Private _HideOfflineUsers As List(Of HideOfflineUsers)
    Private Sub btnHideOffilneUsers_Click(sender As System.Object, e As System.EventArgs) Handles btnHideOffilneUsers.Click

        Dim frm As New frmHideOfflineUsers
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Loads from the server only on the first click. Later clicks reuse the list as the
            ' picker last left it.
            LoadHideOfflineUsers()
            With frm
                ._HideOfflineUsers = Me._HideOfflineUsers
                ' Only on OK does the field take the list the picker holds.
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then _HideOfflineUsers = ._HideOfflineUsers
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        frm.Dispose()
        frm = Nothing
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub LoadHideOfflineUsers()
        ' Built once per form, so server flags are not re-read.
        If Not _HideOfflineUsers Is Nothing Then Return

        _HideOfflineUsers = New List(Of HideOfflineUsers)
        Dim groups = gLS.GetGroupList()
        For Each g In groups
            ' A missing HideOffline flag counts as not hidden.
            _HideOfflineUsers.Add(New HideOfflineUsers With {.ID = g.GroupID, .Name = g.GroupName, .IsGroup = True, .HideOffline = IIf(IsNothing(g.HideOffline), False, g.HideOffline)})
        Next

        Dim users() = gLS.GetUserList()
        For Each u In users
            _HideOfflineUsers.Add(New HideOfflineUsers With {.ID = u.UserID, .Name = u.DisplayName, .IsGroup = False, .HideOffline = IIf(IsNothing(u.HideOffline), False, u.HideOffline), .IsFemale = IIf(u.Gender = "F", True, False)})
        Next

        If _HideOfflineUsers.Count > 0 Then
            Dim count = (From h As HideOfflineUsers In _HideOfflineUsers Where h.HideOffline = True).Count
            Dim bln As Boolean = False
            ' "All" starts checked when every entry or no entry is hidden. With 3 entries and 1
            ' hidden it is unchecked. With 0 hidden it is checked, and the loop below then marks
            ' every entry.
            If count = _HideOfflineUsers.Count OrElse count = 0 Then bln = True
            _HideOfflineUsers.Insert(0, New HideOfflineUsers With {.ID = 0, .Name = "All", .HideOffline = bln})
            If count = 0 Then
                For Each i In _HideOfflineUsers
                    i.HideOffline = True
                Next
            End If
        End If

    End Sub

    Private Sub chkHideOfflineUsers_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkHideOfflineUsers.CheckedChanged
        ' The picker can only be opened while hide-offline is checked.
        btnHideOffilneUsers.Enabled = chkHideOfflineUsers.Checked
    End Sub
End Class
