' Manages the cluster link server list on the main form. The add and edit handlers open
' frmLinkServer, delete asks for confirmation and removes the entry through gLS, and refresh
' rebuilds both the new-user count label and the list. Each list item keeps the value from the
' dialog's Tag in its own Tag, the IP as its text, the share user in subitem 1 and a status text
' in subitem 2. The identification name is stored encrypted in ConfigOpt. While it is empty, a
' selection change disables add, edit and delete, and only saving a name enables add again.
Imports System.IO
Imports System.Threading
Imports OM.IceService
Imports OM.IceService.IceCLS
Imports OM.IceService.IceLS
Imports OM.Istartd.Config
Imports OM.LinkServerPro.Plugin.Common
Imports OM.OMLSDB
Imports OM.OMLSDB.DTO
Imports OM.Threading
Imports ZetaLongPasswords

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region " Form Level Variables "
    Private m_services(0, 4) As String
    Private _refreshInterval As Integer = 600000
    ''' <summary>
    ''' Named Windows mutex, created without taking ownership, so any process that opens the name
    ''' "LogMutex" shares it.
    ''' </summary>
    Private mutexFile As New Mutex(False, "LogMutex")
    ''' <summary>
    ''' Plugins and TempPlugins are folders next to the running executable.
    ''' </summary>
    Private PluginPhysicalPath As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Plugins")
    Dim MaxUsers As Long = 0
    Private PluginExtractPath As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "TempPlugins")
    Dim PluginUpdateServerPort As Integer = 14250

    Private Delegate Sub SetColorDelegate(ByVal ctl As Control, ByVal clr As Color)
    Private Delegate Sub SetTextDelegate(ByVal ctl As Control, ByVal text As String)

#End Region
    'most of the functions of forms
    ' functions listed below:
    'New_Click
    'Edit_Click
    'Delete_Click
    'ItemSelectionChanged
    'double click
    'save identification name

    Private Sub mnuClusterLinkserverNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuClusterLinkserverNew.Click

        Dim frm As New frmLinkServer
        Dim lvi As ListViewItem

        Try
            Me.Cursor = Cursors.WaitCursor
            With frm
                ' Tag 0 is set before LoadData. After OK, whatever the dialog's Tag then holds is
                ' copied to the new item, and delete later passes it through CInt to
                ' gLS.DeleteClusterLinkserver.
                .Tag = 0
                .LoadData()
                If .ShowDialog(Me) = DialogResult.OK Then
                    ' The new item gets an empty third column so it has the same three columns as
                    ' loaded items, since ResetClusterLinkserverStatus writes SubItems(2).
                    lvi = lstvClusterLinkserver.Items.Add(.txtLinkserverIP.Text, "DISCONNECT_LS")
                    lvi.Tag = .Tag
                    lvi.SubItems.Add(.SHAREUSER)
                    lvi.SubItems.Add(String.Empty)
                    dispCount()

                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Reset outside the Try, so the cursor is restored even after an exception has been shown.
        Me.Cursor = Cursors.Default
        frm = Nothing

    End Sub
    Private Sub mnuClusterLinkserverEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuClusterLinkserverEdit.Click
        If lstvClusterLinkserver.Items.Count = 0 Then Return
        If lstvClusterLinkserver.SelectedItems.Count = 0 Then Return

        Dim frm As New frmLinkServer
        Dim lvi As ListViewItem = lstvClusterLinkserver.SelectedItems(0)

        Try
            Me.Cursor = Cursors.WaitCursor
            With frm
                ' Passes the selected item's id so the dialog loads that record instead of a blank
                ' one.
                .Tag = lstvClusterLinkserver.SelectedItems(0).Tag
                .LoadData()
                If .ShowDialog(Me) = DialogResult.OK Then
                    lvi.Text = .txtLinkserverIP.Text
                    lvi.SubItems(1).Text = .SHAREUSER

                    ' After a successful edit, a bold item is switched to regular. The new-user
                    ' label is then recomputed from the server list.
                    If lvi.Font.Bold = True Then
                        lvi.Font = New Drawing.Font(lvi.Font, FontStyle.Regular)
                    End If
                    SetNewClusterUserAvailableCount()

                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Me.Cursor = Cursors.Default
        frm = Nothing

    End Sub
    ''' <summary>
    ''' Writes the IP into whichever item is currently selected, and does nothing when no item is
    ''' selected.
    ''' </summary>
    Public Sub UpdateClusterLinkserver(ByVal clusterLinkserverID As Long, ByVal clusterLinkserverIP As String)

        If lstvClusterLinkserver.SelectedItems.Count = 0 Then Return
        Dim lvi As ListViewItem = lstvClusterLinkserver.SelectedItems(0)
        If lvi Is Nothing Then Return

        lvi.Text = clusterLinkserverIP


    End Sub
    Private Sub mnuClusterLinkserverDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuClusterLinkserverDelete.Click
        If lstvClusterLinkserver.Items.Count = 0 Then Return
        If lstvClusterLinkserver.SelectedItems.Count = 0 Then Return

        Try
            If MsgBox("Are you sure to delete this cluster linkserver ?", vbYesNo, "Cluster LinkServer") = MsgBoxResult.Yes Then
                ' The row is removed only when gLS returns True; on False it stays in the list
                ' with no message.
                If gLS.DeleteClusterLinkserver(CInt(lstvClusterLinkserver.SelectedItems(0).Tag)) = True Then
                    lstvClusterLinkserver.SelectedItems(0).Remove()
                    dispCount()

                    SetNewClusterUserAvailableCount()
                    dispCount()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Cluster LinkServer")
        End Try

    End Sub
    Private Sub mnuClusterLinkserverRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuClusterLinkserverRefresh.Click
        SetNewClusterUserAvailableCount()
        LoadClusterLinkserver()
    End Sub
    Private Sub ResetClusterLinkserverStatus()
        ' Acts only when the status bar text matches the stopped message exactly; every row is
        ' then shown as disconnected.
        If Not ToolStripLSStatus.Text.Equals("Link Server Status: STOPPED!") Then Return
        For Each lvi As ListViewItem In lstvClusterLinkserver.Items
            lvi.ImageKey = "DISCONNECT_LS"
            lvi.SubItems(2).Text = "Disconnected"
        Next
    End Sub

    Private Sub SetNewClusterUserAvailableCount()
        Dim dtoClusterLS() As DTO.ClusterLinkServer = gLS.GetClusterLinkserverList()

        ' Counts only entries whose nullable AvailableNewUser is True. For example, True, Nothing
        ' and False give 1, so the label shows "1"; a count of 0 hides the label.
        Dim count = dtoClusterLS.Where(Function(ls) ls.AvailableNewUser.HasValue AndAlso ls.AvailableNewUser = True).Count()
        If count > 0 Then
            lblCLSNewUserCount.Visible = True
            lblCLSNewUserCount.Text = (count)
        Else
            lblCLSNewUserCount.Visible = False
        End If

    End Sub

    Private Sub btnSaveIdentification_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveIdentification.Click
        If Trim(txtIdentificationName.Text).Length = 0 Then
            MsgBox("Identification Name is required!")
            txtIdentificationName.Focus()
            Return
        End If
        Me.Cursor = Cursors.WaitCursor

        SaveIdentificationName()
        mnuClusterLinkserverNew.Enabled = True

        ' Tag holds the name as last loaded or saved, so the restart prompt appears only when the
        ' text changed. Updating Tag stops a second save of the same text from prompting again.
        If Not txtIdentificationName.Tag.ToString().Equals(txtIdentificationName.Text) Then
            MsgBox("You will need to restart Link Server Pro Service for the changes to take effect.", MsgBoxStyle.Information, "Linkserver Promanager")
            txtIdentificationName.Tag = txtIdentificationName.Text
        End If

        Me.Cursor = Cursors.Default

    End Sub
    Private Sub SaveIdentificationName()
        ' The name is encrypted with key "OM" before it is written; Store then persists the
        ' options.
        ConfigOpt.SetOption("IdentificationName", EncryptStr(txtIdentificationName.Text, "OM"))
        ConfigOpt.Store()
    End Sub
    Public Sub LoadIdentificationName()
        'get the name or IP
        txtIdentificationName.Select()
        ' A missing option decrypts from the "" default. Any empty result falls back to the host
        ' name cut to 12 characters, so a 15-character host name keeps its first 12. The result is
        ' saved at once, so the next load finds a stored value.
        txtIdentificationName.Text = DecryptStr(ConfigOpt.GetOption("IdentificationName", ""), "OM")
        If String.IsNullOrEmpty(txtIdentificationName.Text) Then
            'they get  the host name
            txtIdentificationName.Text = System.Net.Dns.GetHostName
            'they set the host name only 12 later
            If Len(txtIdentificationName.Text) > 12 Then
                txtIdentificationName.Text = Mid(txtIdentificationName.Text, 1, 12)
            End If
            SaveIdentificationName()
        End If

        txtIdentificationName.Tag = txtIdentificationName.Text
        ' MaxLength 12 matches the truncation applied to the host name fallback.
        txtIdentificationName.MaxLength = 12
        txtIdentificationName.SelectAll()
    End Sub

    Private Sub ResizeClusterLinkserverCtrl()
        ' Keeps the list 35 px narrower than its panel and 15 px clear of the panel's bottom edge.
        lstvClusterLinkserver.Width = pnlClusterLinkserver.Width - 35
        lstvClusterLinkserver.Height = pnlClusterLinkserver.Height - lstvClusterLinkserver.Top - 15

    End Sub
    Private Sub lstvClusterLinkserver_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) _
        Handles lstvClusterLinkserver.ColumnClick
        SortingListView(Me.lstvClusterLinkserver, e)
    End Sub

    Private Sub lstvClusterLinkserver_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstvClusterLinkserver.DoubleClick
        ' Reuses the edit handler, which itself returns when nothing is selected.
        Call mnuClusterLinkserverEdit_Click(Nothing, Nothing)
    End Sub
    Private Sub lstvClusterLinkserver_ItemSelectionChanged(ByVal sender As Object, ByVal e As ListViewItemSelectionChangedEventArgs) Handles lstvClusterLinkserver.ItemSelectionChanged
        'This mean IdentificationName must be fill first before user create any new LS
        Dim selectedItemsCount As Integer = lstvClusterLinkserver.SelectedItems.Count
        Dim selected = selectedItemsCount > 0
        ' Checks the stored, still-encrypted option rather than the textbox, so an unsaved name
        ' does not enable the menus.
        If (String.IsNullOrEmpty(ConfigOpt.GetOption("IdentificationName", ""))) Then
            mnuClusterLinkserverNew.Enabled = False
            mnuClusterLinkserverEdit.Enabled = False
            mnuClusterLinkserverDelete.Enabled = False
        Else
            mnuClusterLinkserverEdit.Enabled = selected
            mnuClusterLinkserverDelete.Enabled = selected
        End If
    End Sub
    'for the add CLS
    Private Sub picAddClusterLinkserver_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picAddClusterLinkserver.Click
        ' The picture button just runs the same add handler as the menu item.
        mnuClusterLinkserverNew_Click(Nothing, Nothing)
    End Sub
    Private Sub picAddClusterLinkserver_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles picAddClusterLinkserver.MouseHover
        ' The tooltip is assigned again on every hover instead of once at load.
        ToolTip.SetToolTip(picAddClusterLinkserver, "Add Cluster Linkserver")
    End Sub
End Class
