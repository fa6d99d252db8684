' Edits one cluster link server through a dialog with two grids. Me.Tag carries the server's ID,
' and zero or an empty tag means a new record. LoadData reads that tag, so the tag must be set
' before LoadData runs; it then fills the IP and name fields, builds dgvUsers from local users and
' builds dgvClusterUsers from the remote users tied to that ID. Grid events keep the row styling
' and a per-row error icon in step with the checkboxes and group combos. Each grid's Tag also
' serves as a flag that makes its DataBindingComplete handler skip work during bulk changes. On OK
' the form saves the link server and its shared local users, plus the remote users' acceptance and
' groups when editing, then leaves a summary in SHAREUSER.
Imports OM.OMLSDB.DTO

Public Class frmLinkServer

    Public Sub New()
        InitializeComponent()
        AddHandler btnOk.Click, AddressOf btnOk_Click
    End Sub

#Region "ENUM"
    ''' <summary>
    ''' Member order is the column order of both dgvClusterUsers and its table, because
    ''' LoadClusterUsers builds both from these names in sequence. The values (ClusterUserID 0
    ''' through ErrorImage 9) are also used as cell indexes, so reordering or inserting a member
    ''' shifts every index.
    ''' </summary>
    Enum REMOTE_SHARE_USER
        ClusterUserID
        UserId
        GroupName
        IsMemberUser
        Accept
        LoginName
        DisplayName
        Group
        ErrorMessage
        ErrorImage
    End Enum

    ''' <summary>
    ''' Values are cell indexes into dgvUsers and must follow the column order built in
    ''' LoadLocalShareUsers.
    ''' </summary>
    Enum LOCAL_SHARE_USER
        UserId
        IsAccepted
        Checkbox
        DisplayName
        GroupName
    End Enum

    ''' <summary>
    ''' Indexes into SmallIconImageList; only ERROR_IMG (2) is read in this form.
    ''' </summary>
    Enum IMAGE
        GROUP
        USER
        ERROR_IMG
    End Enum

#End Region

    ''' <summary>
    ''' Checks only that the trimmed IP text is not blank, with no format check. The error mark is
    ''' set or cleared each time, so a later valid call removes an earlier "Required!".
    ''' </summary>
    Private Function ValidateLinkserverIP() As Boolean
        Dim isValid As Boolean = False

        If Trim(txtLinkserverIP.Text).Length = 0 Then
            errP.SetError(txtLinkserverIP, "Required!")
        Else
            errP.SetError(txtLinkserverIP, "")
            isValid = True
        End If

        Return isValid
    End Function

#Region "CANCEL / OK"
    ''' <summary>
    ''' Adds or updates the cluster link server with the local users shared with it; when editing,
    ''' the remote users' acceptance and groups are saved too.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A blank IP stops here, and the form stays open showing the error mark.
        If Not ValidateLinkserverIP() Then Return
        Try
            Dim userType As String = GetUserType()
            ' Val turns an empty or non-numeric tag into 0, which selects the add branch below.
            Dim ls As New ClusterLinkServer With {.ClusterLinkserverID = CInt(Val(Me.Tag)), .LinkserverIP = Trim(txtLinkserverIP.Text),
                                                  .UniqueIdentificationName = txtIdentificationName.Text, .UserType = userType,
                                                  .AcceptAllUsers = chkAllUserAccept.Checked, .ShareUser = CollectShareUser(userType)}
            If ls.ClusterLinkserverID > 0 Then
                gLS.UpdateClusterLinkserver(ls)
                ' Remote users are saved only on the update branch.
                SaveClusterUser()
            Else
                ' The ID returned by the add call is stored in Tag, so the reload below reads the
                ' new record.
                Me.Tag = gLS.AddClusterLinkserver(ls)
            End If

            ' Reloads the stored record so the summary counts what was saved rather than what the
            ' grid held.
            ls = gLS.GetClusterLinkserver(CShort(Me.Tag))
            ' For example, selected-users mode with three saved shares gives "Local: 3"; all-users
            ' mode gives "Local: All".
            SHAREUSER = If(userType = "A", "Local: All", String.Format("Local: {0}", ls.ShareUser.Count))
            If ls.LoginSuccess Then
                ' The remote part is appended only after a successful login. For example, two
                ' remote users with this ID and AcceptAllUsers off give "Local: 3, Remote: 2".
                SHAREUSER &= If(ls.AcceptAllUsers, ", Remote: All", String.Format(", Remote: {0}", gLS.GetClusterUserList().Count(Function(x) x.ClusterLinkserverID = ls.ClusterLinkserverID)))
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' Any failure in the save calls is shown and the dialog stays open, because
            ' DialogResult is set only after every call has succeeded.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region


#Region "GENERAL"
    ''' <summary>
    ''' Summary text set only by a successful OK; it remains Nothing after Cancel.
    ''' </summary>
    Public SHAREUSER As String

    ''' <summary>
    ''' Resets the form, then fills it from the record whose ID is in Me.Tag when that ID is
    ''' positive. For a new record, the fresh ClusterLinkServer's share list is what the local grid
    ''' is matched against.
    ''' </summary>
    Public Sub LoadData()
        Dim ls As New ClusterLinkServer()
        Dim isLoginSuccess As Boolean = False
        LinkserverTabControl.SelectedIndex = 0
        txtLinkserverIP.Select()

        'For Cluster Selection list to show frmLinkserver and load undeleted clusterLinkServer
        gboxRemoteShareUser.Visible = False

        ' Starts with editable text boxes; the branch below switches to read-only labels once a
        ' login has succeeded.
        ShowTextbox(True)

        'Load Record if have Cluster Server record
        If Val(Me.Tag) > 0 Then
            gboxRemoteShareUser.Visible = True

            ls = gLS.GetClusterLinkserver(CShort(Me.Tag))

            txtLinkserverIP.Text = ls.LinkserverIP
            ' Tag keeps the last saved IP so btnCancelLSIP_Click can restore it.
            txtLinkserverIP.Tag = txtLinkserverIP.Text
            txtLinkserverIP.MaxLength = 100
            txtLinkserverIP.SelectAll()
            txtIdentificationName.Text = ls.UniqueIdentificationName

            'linkserver txtbox
            lblLinkserverIP.Text = txtLinkserverIP.Text
            lblIdentificationName.Text = txtIdentificationName.Text
            'gboxRemoteShareUser
            chkAllUserAccept.Checked = ls.AcceptAllUsers
            ' Any other user type leaves both option buttons as they were.
            Select Case ls.UserType
                Case "A" : optAllUser.Checked = True
                Case "S" : optSelectedUser.Checked = True
            End Select

            isLoginSuccess = ls.LoginSuccess

            ' After a successful login the IP text box is hidden, and the IP is changed only
            ' through the Edit/Update button.
            If isLoginSuccess Then
                btnEditLSIP.Visible = True
                ChangeLSIPEditPosition()
            End If

            ShowTextbox(Not isLoginSuccess)

            ' Only the part before the first colon is shown, so a host:port value shows just the
            ' host.
            gboxRemoteShareUser.Text = String.Format("Remote LinkServer ({0})  Shared Users", ls.LinkserverIP.Split(":"c)(0))
        End If

        'Resize Window if txtbox is visible
        ResizeWindow(isLoginSuccess)

        'Local User
        LoadLocalShareUsers(ls.ShareUser)


        'Remote Cluster Users
        LoadClusterUsers()
    End Sub
    ''' <summary>
    ''' Applies a fixed layout only when isValid is False. With a height of 474, the tab control
    ''' becomes 400 high and both buttons sit at 408; when isValid is True, the current size is
    ''' kept.
    ''' </summary>
    Private Sub ResizeWindow(ByVal isValid As Boolean)
        If Not isValid Then
            Me.Height = 474
            LinkserverTabControl.Height = Me.Height - 74
            btnOk.Top = LinkserverTabControl.Height + 8
            btnCancel.Top = btnOk.Top
        End If
    End Sub
    ''' <summary>
    ''' Maps the option buttons to the stored code: "A" for all users, "S" for selected users, and
    ''' empty when neither is checked.
    ''' </summary>
    Public Function GetUserType() As String
        If optAllUser.Checked Then
            Return "A"
        ElseIf optSelectedUser.Checked Then
            Return "S"
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Text boxes and their labels are shown in turn: the editable fields when isShow is True, the
    ''' read-only labels otherwise.
    ''' </summary>
    Private Sub ShowTextbox(ByVal isShow As Boolean)
        txtLinkserverIP.Visible = isShow
        txtIdentificationName.Visible = isShow

        lblLinkserverIP.Visible = Not isShow
        lblIdentificationName.Visible = Not isShow

    End Sub
#End Region

#Region "LOCAL SHARE USER"
    ''' <summary>
    ''' Lists only local users (no link server ID, or 0), ordered by display name. A user is checked
    ''' when su holds an entry with the same UserID, and that entry's IsAccepted is copied into the
    ''' hidden column. su may be Nothing, which leaves every row unchecked.
    ''' </summary>
    Private Sub LoadLocalShareUsers(ByVal su As List(Of ShareUser))
        Dim userList As User() = (From ul In gLS.GetUserList() Where ul.ClusterLinkserverID Is Nothing OrElse ul.ClusterLinkserverID = 0 Order By ul.DisplayName).ToArray()

        Dim table As New DataTable()

        'For CellContent Click
        dgvUsers.Tag = String.Empty
        ' Column order must match LOCAL_SHARE_USER, since the rows below are filled by enum index.
        table.Columns.Add("UserID", GetType(Integer))
        table.Columns.Add("IsAccepted", GetType(Boolean))
        table.Columns.Add("Checkbox", GetType(Boolean))
        table.Columns.Add("DisplayName", GetType(String))
        table.Columns.Add("GroupName", GetType(String))

        For Each ul As User In userList
            Dim row As DataRow = table.NewRow()
            row(LOCAL_SHARE_USER.UserId) = ul.UserID
            row(LOCAL_SHARE_USER.IsAccepted) = False
            row(LOCAL_SHARE_USER.Checkbox) = False
            row(LOCAL_SHARE_USER.DisplayName) = ul.DisplayName
            row(LOCAL_SHARE_USER.GroupName) = ul.GroupName

            If Not su Is Nothing Then
                ' If su holds duplicate UserIDs, the first match wins.
                Dim matchedUser As ShareUser = (From s As ShareUser In su Where s.UserID = ul.UserID).FirstOrDefault()

                If Not matchedUser Is Nothing Then
                    row(LOCAL_SHARE_USER.Checkbox) = True
                    row(LOCAL_SHARE_USER.IsAccepted) = matchedUser.IsAccepted
                End If
            End If

            table.Rows.Add(row)
        Next

        ' Columns are built by hand and bound by DataPropertyName. Their positions must also match
        ' LOCAL_SHARE_USER, because every handler reads cells by that index.
        dgvUsers.AutoGenerateColumns = False
        dgvUsers.Columns.Clear()

        Dim colValue As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
        ' UserID and IsAccepted are hidden but kept in the grid so CollectShareUser can read them
        ' back.
        colValue.DataPropertyName = "UserID"
        colValue.Name = "UserID"
        colValue.Visible = False
        dgvUsers.Columns.Add(colValue)

        colValue = New DataGridViewTextBoxColumn()
        colValue.DataPropertyName = "IsAccepted"
        colValue.Name = "IsAccepted"
        colValue.Visible = False
        dgvUsers.Columns.Add(colValue)

        Dim col As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn()
        col.DataPropertyName = "Checkbox"
        col.Name = "Select"
        col.HeaderText = " "
        col.Visible = True
        col.Width = 50

        col.SortMode = DataGridViewColumnSortMode.NotSortable
        dgvUsers.Columns.Add(col)

        colValue = New DataGridViewTextBoxColumn()
        colValue.DataPropertyName = "DisplayName"
        colValue.HeaderText = "Display Name"
        colValue.Name = "User"
        colValue.Width = 285
        colValue.ReadOnly = True
        colValue.SortMode = DataGridViewColumnSortMode.Automatic
        dgvUsers.Columns.Add(colValue)

        colValue = New DataGridViewTextBoxColumn()
        colValue.DataPropertyName = "GroupName"
        colValue.HeaderText = "Group"
        colValue.Name = "Group"
        colValue.ReadOnly = True
        colValue.Width = 250
        colValue.SortMode = DataGridViewColumnSortMode.Automatic
        dgvUsers.Columns.Add(colValue)

        ' Checked users come first, then the rest by name.
        table.DefaultView.Sort = " Checkbox DESC, DisplayName ASC"

        dgvUsers.DataSource = Nothing
        ' ToTable copies the view in sorted order, so the grid binds to a detached, pre-sorted
        ' table. Clearing DataSource first forces a fresh bind, which raises DataBindingComplete
        ' for the bolding pass.
        dgvUsers.DataSource = table.DefaultView.ToTable()
    End Sub


    ''' <summary>
    ''' Builds the share list from the grid. With type "A", every row is shared whatever its
    ''' checkbox says; otherwise only checked rows are shared. IsAccepted is carried over from the
    ''' hidden column, so a previously shared user keeps its loaded acceptance, and GroupID is
    ''' always left Nothing.
    ''' </summary>
    Private Function CollectShareUser(ByVal userType As String) As List(Of ShareUser)
        Dim shareUsers As New List(Of ShareUser)
        Dim isAutoAccept As Boolean

        If userType = "A" Then
            isAutoAccept = True
        Else
            isAutoAccept = False
        End If

        For i As Integer = 0 To dgvUsers.RowCount - 1
            Dim row As DataGridViewRow = dgvUsers.Rows(i)

            ' OrElse skips reading the checkbox in all-users mode.
            If isAutoAccept OrElse CBool(row.Cells(LOCAL_SHARE_USER.Checkbox).Value) Then
                shareUsers.Add(New ShareUser With {.UserID = CInt(row.Cells(LOCAL_SHARE_USER.UserId).Value),
                                                   .DisplayName = CStr(row.Cells(LOCAL_SHARE_USER.DisplayName).Value),
                                                   .GroupID = Nothing,
                                                   .IsAccepted = CType(row.Cells(LOCAL_SHARE_USER.IsAccepted).Value, Boolean?)})
            End If
        Next

        Return shareUsers
    End Function

    ''' <summary>
    ''' Applies the option choice to every row. In all-users mode each row is checked, bolded,
    ''' grayed and locked. In selected mode rows are unlocked and whitened, but their check and bold
    ''' state stay as they were.
    ''' </summary>
    Private Sub EnableShareUser()
        ' The non-empty tag makes dgvUsers_DataBindingComplete return early if it fires while
        ' cells change here; the tag is cleared at the end.
        dgvUsers.Tag = "OPT_CHANGE"
        If optAllUser.Checked Then
            For Each row As DataGridViewRow In dgvUsers.Rows
                row.DefaultCellStyle.BackColor = Color.FromKnownColor(KnownColor.ControlLight)
                row.Cells(LOCAL_SHARE_USER.Checkbox).Value = True
                row.Cells(LOCAL_SHARE_USER.DisplayName).Style.Font = New System.Drawing.Font(dgvUsers.Font, System.Drawing.FontStyle.Bold)
                row.Cells(LOCAL_SHARE_USER.GroupName).Style.Font = New System.Drawing.Font(dgvUsers.Font, System.Drawing.FontStyle.Bold)
                row.Cells(LOCAL_SHARE_USER.Checkbox).ReadOnly = True
            Next
        Else
            For Each row As DataGridViewRow In dgvUsers.Rows
                row.DefaultCellStyle.BackColor = Color.FromKnownColor(KnownColor.White)
                row.Cells(LOCAL_SHARE_USER.Checkbox).ReadOnly = False
            Next
        End If
        dgvUsers.Tag = String.Empty
    End Sub

    ''' <summary>
    ''' Commits a checkbox click at once, so CellValueChanged fires on the click itself rather than
    ''' when the cell loses focus.
    ''' </summary>
    Private Sub dgvUsers_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUsers.CellContentClick
        If e.ColumnIndex <> LOCAL_SHARE_USER.Checkbox Then
            Return
        End If

        dgvUsers.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' Keeps the bold style of the name and group cells in step with the checkbox. For example,
    ''' unchecking a row in selected mode turns both cells back to regular.
    ''' </summary>
    Private Sub dgvUsers_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvUsers.CellValueChanged
        If e.ColumnIndex <> LOCAL_SHARE_USER.Checkbox Then
            Exit Sub
        End If

        Dim row As DataGridViewRow = dgvUsers.Rows(e.RowIndex)

        'LoadData() required this code to change Bold of Checked User
        row.Cells(LOCAL_SHARE_USER.DisplayName).Style.Font = New System.Drawing.Font(dgvUsers.Font, IIf(CBool(row.Cells(e.ColumnIndex).Value), System.Drawing.FontStyle.Bold, System.Drawing.FontStyle.Regular))
        row.Cells(LOCAL_SHARE_USER.GroupName).Style.Font = New System.Drawing.Font(dgvUsers.Font, IIf(CBool(row.Cells(e.ColumnIndex).Value), System.Drawing.FontStyle.Bold, System.Drawing.FontStyle.Regular))
    End Sub

    ''' <summary>
    ''' Sets each cell's back color from the option buttons every time it is formatted, so the color
    ''' drawn is decided here rather than by the row styles set in EnableShareUser.
    ''' </summary>
    Private Sub dgvUsers_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvUsers.CellFormatting
        If optAllUser.Checked Then
            e.CellStyle.BackColor = Color.FromKnownColor(KnownColor.ControlLight)

        Else
            e.CellStyle.BackColor = Color.FromKnownColor(KnownColor.White)

        End If
    End Sub
    ''' <summary>
    ''' Bolds checked rows after each bind and, in all-users mode, locks their checkbox. Skipped
    ''' while dgvUsers.Tag is non-empty.
    ''' </summary>
    Private Sub dgvUsers_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvUsers.DataBindingComplete
        If Not String.IsNullOrEmpty(dgvUsers.Tag) Then Return
        'LoadData() required this code to change Bold of Checked User
        For Each row As DataGridViewRow In dgvUsers.Rows

            If CBool(row.Cells(LOCAL_SHARE_USER.Checkbox).Value) Then
                row.Cells(LOCAL_SHARE_USER.DisplayName).Style.Font = New System.Drawing.Font(dgvUsers.Font, System.Drawing.FontStyle.Bold)
                row.Cells(LOCAL_SHARE_USER.GroupName).Style.Font = New System.Drawing.Font(dgvUsers.Font, System.Drawing.FontStyle.Bold)
                If optAllUser.Checked Then
                    row.Cells(LOCAL_SHARE_USER.Checkbox).ReadOnly = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking, so switching to the other option also
    ''' runs EnableShareUser.
    ''' </summary>
    Private Sub optAllUser_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAllUser.CheckedChanged
        EnableShareUser()
    End Sub
#End Region

#Region "REMOTE CLUSTER USER"

    ''' <summary>
    ''' Fills dgvClusterUsers with this link server's remote users, in REMOTE_SHARE_USER column order.
    ''' </summary>
    Private Sub LoadClusterUsers()
        ' Column types: the two flags are Boolean, Group is an Integer ID for the combo, and all
        ' others are Object.
        Dim table As New DataTable()
        For Each name As String In [Enum].GetNames(GetType(REMOTE_SHARE_USER))
            table.Columns.Add(name, If(name = "Accept" OrElse name = "IsMemberUser", GetType(Boolean), If(name = "Group", GetType(Integer), GetType(Object))))
        Next
        ' Only remote users that belong to this link server ID are listed.
        For Each cu As ClusterUser In gLS.GetClusterUserList().Where(Function(x) x.ClusterLinkserverID = CInt(Val(Me.Tag)))
            ' Values follow REMOTE_SHARE_USER order. Accept starts as a copy of IsMemberUser,
            ' ErrorMessage starts empty and ErrorImage starts as Nothing.
            table.Rows.Add(cu.ClusterUserID, cu.UserID, cu.GroupName, cu.IsMemberUser, cu.IsMemberUser, cu.LoginName, cu.DisplayName, cu.GroupID, String.Empty, Nothing)
        Next

        Dim groups As New DataTable()
        groups.Columns.Add("GroupID", GetType(Integer))
        groups.Columns.Add("GroupName", GetType(String))
        ' Row 0 with a blank name stands for "no group"; a Group value of 0 is what the error
        ' checks treat as missing.
        groups.Rows.Add(0, String.Empty)
        For Each g As Group In GetGroupList()
            groups.Rows.Add(g.GroupID, g.GroupName)
        Next

        dgvClusterUsers.AutoGenerateColumns = False
        dgvClusterUsers.Columns.Clear()
        For Each name As String In [Enum].GetNames(GetType(REMOTE_SHARE_USER))
            Dim col As DataGridViewColumn
            Select Case name
                Case "Accept" : col = New DataGridViewCheckBoxColumn()
                ' The combo shows group names and stores the GroupID values from the table above.
                Case "Group" : col = New DataGridViewComboBoxColumn() With {.DataSource = groups, .ValueMember = "GroupID", .DisplayMember = "GroupName"}
                Case "ErrorImage" : col = New DataGridViewImageColumn()
                Case Else : col = New DataGridViewTextBoxColumn() With {.ReadOnly = True}
            End Select
            col.Name = name
            ' ErrorImage is left unbound; its icon is set by code.
            If name <> "ErrorImage" Then col.DataPropertyName = name
            col.HeaderText = If(name = "GroupName", "Remote Group", If(name = "ErrorMessage" OrElse name = "ErrorImage", " ", name))
            ' ClusterUserID, UserId and IsMemberUser are hidden but are read back by
            ' SaveClusterUser.
            col.Visible = Not (name = "ClusterUserID" OrElse name = "UserId" OrElse name = "IsMemberUser")
            dgvClusterUsers.Columns.Add(col)
        Next
        dgvClusterUsers.DataSource = table
    End Sub


    ''' <summary>
    ''' Sorts every remote row into four lists, by current membership and by whether the row has
    ''' both Accept and a group. Members with both go to selectedUsers and other members to
    ''' pendingAcceptedUsers. Non-members with both go to acceptUsers and other non-members to
    ''' unselectedUsers. For example, a non-member with Accept on but Group 0 lands in
    ''' unselectedUsers.
    ''' </summary>
    Private Sub SaveClusterUser()

        Dim selectedUsers As New List(Of User)
        Dim unselectedUsers As New List(Of User)
        Dim pendingAcceptedUsers As New List(Of User)
        Dim acceptUsers As New List(Of User)
        Dim usr As User

        For i As Integer = 0 To dgvClusterUsers.RowCount - 1
            Dim row As DataGridViewRow = dgvClusterUsers.Rows(i)

            usr = New User()
            usr.ClusterUserID = row.Cells(REMOTE_SHARE_USER.ClusterUserID).Value
            usr.UserID = row.Cells(REMOTE_SHARE_USER.UserId).Value
            usr.DisplayName = row.Cells(REMOTE_SHARE_USER.DisplayName).Value
            ' 0 means no group was chosen.
            usr.GroupId = CInt(row.Cells(REMOTE_SHARE_USER.Group).Value)
            usr.IsAccept = row.Cells(REMOTE_SHARE_USER.Accept).Value

            If CBool(row.Cells(REMOTE_SHARE_USER.IsMemberUser).Value) Then
                If usr.GroupId = 0 Then
                    pendingAcceptedUsers.Add(usr)
                Else
                    If usr.IsAccept Then
                        selectedUsers.Add(usr)
                    Else
                        pendingAcceptedUsers.Add(usr)
                    End If
                End If
            Else
                If usr.GroupId = 0 Then
                    unselectedUsers.Add(usr)
                Else
                    If usr.IsAccept Then
                        acceptUsers.Add(usr)
                    Else
                        unselectedUsers.Add(usr)
                    End If
                End If
            End If

        Next

        gLS.UpdateClusterUser(CShort(Me.Tag), selectedUsers, unselectedUsers, pendingAcceptedUsers, acceptUsers)
    End Sub
    ''' <summary>
    ''' Commits an Accept click immediately, so CellValueChanged refreshes the error icon on the
    ''' same click.
    ''' </summary>
    Private Sub dgvClusterUsers_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvClusterUsers.CellContentClick
        If e.ColumnIndex <> REMOTE_SHARE_USER.Accept Then
            Return
        End If

        dgvClusterUsers.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' Only Accept changes refresh the icon here; group changes go through GroupSelectionChanged.
    ''' </summary>
    Private Sub dgvClusterUsers_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvClusterUsers.CellValueChanged
        If e.ColumnIndex <> REMOTE_SHARE_USER.Accept Then
            Return
        End If
        ChangeErrorImage(e.RowIndex)

    End Sub

    ''' <summary>
    ''' Opens the entered cell's editor in code, so the group combo is already in edit mode and its
    ''' EditingControlShowing has run without a second click.
    ''' </summary>
    Private Sub dgvClusterUsers_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvClusterUsers.CellEnter
        '1st click triger events
        dgvClusterUsers.EditMode = DataGridViewEditMode.EditProgrammatically
        dgvClusterUsers.CurrentCell = dgvClusterUsers.CurrentCell


        dgvClusterUsers.BeginEdit(True)

    End Sub

    Private Sub dgvClusterUsers_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvClusterUsers.CellFormatting
        Select Case e.ColumnIndex
            Case REMOTE_SHARE_USER.LoginName
                e.CellStyle.BackColor = Color.FromKnownColor(KnownColor.ControlLight)
            Case REMOTE_SHARE_USER.ErrorMessage
                e.CellStyle.ForeColor = Color.FromKnownColor(KnownColor.Red)
            Case REMOTE_SHARE_USER.Group
                ' Mono shows a combo cell's value (the group ID) instead of its DisplayMember.
                e.Value = GetGroupList().Where(Function(g) g.GroupID = CInt(e.Value)).Select(Function(g) g.GroupName).FirstOrDefault()
                ' A group ID that no group has, such as 0, yields Nothing from the lookup, so the
                ' cell shows blank.
                e.FormattingApplied = True
            Case REMOTE_SHARE_USER.ErrorImage
                ' Mono draws its missing-image cross for an empty image cell whatever NullValue says.
                If e.Value Is Nothing Then e.Value = NO_IMAGE : e.FormattingApplied = True
        End Select
    End Sub


    ''' <summary>
    ''' After a bind, shows the error icon on each accepted row that has an error message or no
    ''' group, with the message as the tooltip; other rows get no placeholder. Skipped while the
    ''' grid's Tag is set.
    ''' </summary>
    Private Sub dgvClusterUsers_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvClusterUsers.DataBindingComplete

        Dim itemSelect As Boolean
        Dim msg As String
        Dim cell As DataGridViewCell

        If Not String.IsNullOrEmpty(dgvClusterUsers.Tag) Then Return

        For Each row As DataGridViewRow In dgvClusterUsers.Rows
            itemSelect = CBool(row.Cells(REMOTE_SHARE_USER.Accept).Value)
            msg = row.Cells(REMOTE_SHARE_USER.ErrorMessage).Value
            'Collect value
            If String.IsNullOrEmpty(msg) AndAlso row.Cells(REMOTE_SHARE_USER.Group).Value = 0 Then
                ' For example, Accept on, Group 0 and an empty message show the icon with "Group
                ' required!".
                msg = NO_GROUP_MESSAGE
            End If

            cell = row.Cells(REMOTE_SHARE_USER.ErrorImage)

            If itemSelect AndAlso Not String.IsNullOrEmpty(msg) Then
                cell.Value = SmallIconImageList.Images(IMAGE.ERROR_IMG)
                cell.ToolTipText = msg
            Else
                ' Clearing NullValue removes the default placeholder; CellFormatting then
                ' substitutes NO_IMAGE for the empty cell.
                cell.Style.NullValue = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs only for the Group column. The handler is removed before SelectedValue is synced and
    ''' added back afterwards, so the sync does not fire GroupSelectionChanged. The remove-then-add
    ''' pair also keeps a single subscription on an editing control that the grid reuses.
    ''' </summary>
    Private Sub dgvClusterUsers_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvClusterUsers.EditingControlShowing
        If dgvClusterUsers.CurrentCell.ColumnIndex <> REMOTE_SHARE_USER.Group Then Return

        If TypeOf e.Control Is ComboBox Then
            Dim combo As ComboBox = DirectCast(e.Control, ComboBox)
            'SelectedValueChanged
            RemoveHandler combo.SelectedValueChanged, New EventHandler(AddressOf GroupSelectionChanged)
            ' Mono selects the cell's formatted text, which is no item of the bound combo.
            combo.SelectedValue = dgvClusterUsers.CurrentCell.Value
            AddHandler combo.SelectedValueChanged, New EventHandler(AddressOf GroupSelectionChanged)
            RemoveHandler combo.Leave, New EventHandler(AddressOf RemoveGroupSelectionChangedHandler)
            ' Remove-then-add keeps a single Leave subscription as well.
            AddHandler combo.Leave, New EventHandler(AddressOf RemoveGroupSelectionChangedHandler)
        End If
    End Sub

    ''' <summary>
    ''' Writes the chosen group ID into the row of the first selected cell, then applies the same
    ''' icon rule as ChangeErrorImage using the newly chosen value. Any exception is swallowed
    ''' silently.
    ''' </summary>
    Private Sub GroupSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim combo As ComboBox = DirectCast(sender, ComboBox)
            If (combo Is Nothing) Then
                Return
            End If

            ' A combo with no selected item changes nothing.
            If combo.SelectedValue Is Nothing Then Return

            Dim rowIndex As Integer = dgvClusterUsers.SelectedCells(0).RowIndex
            Dim colIndex As Integer = dgvClusterUsers.SelectedCells(0).ColumnIndex
            ' Mono commits the combo's text, not its SelectedValue, so the group ID is stored here.
            dgvClusterUsers.Rows(rowIndex).Cells(REMOTE_SHARE_USER.Group).Value = combo.SelectedValue

            Dim chkCell As DataGridViewCheckBoxCell = dgvClusterUsers.Rows(rowIndex).Cells(REMOTE_SHARE_USER.Accept)
            Dim msg As String = CStr(dgvClusterUsers.Rows(rowIndex).Cells(REMOTE_SHARE_USER.ErrorMessage).Value)
            Dim cell As DataGridViewCell = dgvClusterUsers.Rows(rowIndex).Cells(REMOTE_SHARE_USER.ErrorImage)

            ' For example, Accept on with the blank group (0) selected shows the icon; picking a
            ' real group on a row with no message removes it.
            If CBool(chkCell.Value) AndAlso
               (combo.SelectedValue = 0 OrElse Not String.IsNullOrEmpty(msg)) Then
                cell.Value = SmallIconImageList.Images(IMAGE.ERROR_IMG)
                cell.ToolTipText = IIf(String.IsNullOrEmpty(msg), NO_GROUP_MESSAGE, msg)
            Else
                cell.Value = Nothing
                cell.Style.NullValue = Nothing
                cell.ToolTipText = String.Empty
            End If
        Catch ex As Exception
        End Try
    End Sub
    'Call when clicked each mouse
    Private Sub ChangeErrorImage(ByVal rowIndex As Integer)
        ' The icon is shown only when Accept is on and either the group is 0 or the row has an
        ' error message; the message, or "Group required!" when it is empty, becomes the tooltip.
        ' Otherwise the image, placeholder and tooltip are all cleared.
        Dim chkCell As DataGridViewCheckBoxCell = dgvClusterUsers.Rows(rowIndex).Cells(REMOTE_SHARE_USER.Accept)
        Dim comboCell As DataGridViewComboBoxCell = dgvClusterUsers.Rows(rowIndex).Cells(REMOTE_SHARE_USER.Group)
        Dim msg As String = dgvClusterUsers.Rows(rowIndex).Cells(REMOTE_SHARE_USER.ErrorMessage).Value

        Dim cell As DataGridViewCell = dgvClusterUsers.Rows(rowIndex).Cells(REMOTE_SHARE_USER.ErrorImage)

        If CBool(chkCell.Value) AndAlso (comboCell.Value = 0 OrElse Not String.IsNullOrEmpty(msg)) Then
            cell.Value = SmallIconImageList.Images(IMAGE.ERROR_IMG)
            cell.ToolTipText = IIf(String.IsNullOrEmpty(msg), NO_GROUP_MESSAGE, msg)
        Else
            cell.Value = Nothing
            cell.Style.NullValue = Nothing
            cell.ToolTipText = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Detaches the selection handler when the combo loses focus, so the combo reports selections
    ''' only while EditingControlShowing has the handler attached.
    ''' </summary>
    Private Sub RemoveGroupSelectionChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf sender Is ComboBox Then
            RemoveHandler DirectCast(sender, ComboBox).SelectedValueChanged, New EventHandler(AddressOf GroupSelectionChanged)
        End If
    End Sub
#End Region

#Region "Auto Accept all user"

    ''' <summary>
    ''' Acts only when the box becomes checked; unchecking leaves every row as it is. It sets Accept
    ''' on every row and, for rows with no group, picks the local group whose name equals the remote
    ''' GroupName.
    ''' </summary>
    Private Sub chkAllUserAccept_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAllUserAccept.CheckedChanged
        If Not chkAllUserAccept.Checked Then Return

        Dim grpList As List(Of Group) = GetGroupList()

        ' The tag makes dgvClusterUsers_DataBindingComplete skip while cells change here.
        dgvClusterUsers.Tag = "AUTO_ACCEPT"
        For i As Integer = 0 To dgvClusterUsers.RowCount - 1
            Dim row As DataGridViewRow = dgvClusterUsers.Rows(i)
            ' Setting Accept raises CellValueChanged, which runs ChangeErrorImage. A row with
            ' Group 0 gets the error icon there and keeps it unless a matching group is found
            ' below.
            CType(row.Cells(REMOTE_SHARE_USER.Accept), DataGridViewCheckBoxCell).Value = True

            Dim groupName As String = CStr(row.Cells(REMOTE_SHARE_USER.GroupName).Value)
            ' If several groups share the name, the first one in the list wins.
            Dim matchedGroup As Group = (From g As Group In grpList Where g.GroupName = groupName).FirstOrDefault()

            If Not matchedGroup Is Nothing Then
                Dim cellGroup As DataGridViewCell = row.Cells(REMOTE_SHARE_USER.Group)

                'If user group is none
                If CInt(cellGroup.Value) = 0 Then
                    'Auto change the matching group
                    cellGroup.Value = matchedGroup.GroupID
                    'Remove error message and image
                    Dim cell As DataGridViewCell = row.Cells(REMOTE_SHARE_USER.ErrorImage)
                    cell.Value = Nothing
                    cell.Style.NullValue = Nothing
                    cell.ToolTipText = String.Empty
                End If
            End If
        Next
        dgvClusterUsers.Tag = String.Empty

    End Sub
#End Region

    Private Sub frmLinkServer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IdentificationNameToolTip.SetToolTip(txtIdentificationName, "This identification name should match with the Remote Link Server.")
    End Sub

#Region "GroupList"

    ''' <summary>
    ''' Tooltip text used whenever an accepted row has no group.
    ''' </summary>
    Dim NO_GROUP_MESSAGE As String = "Group required!"
    ''' <summary>
    ''' A 1x1 blank bitmap shown in place of an empty error-image cell.
    ''' </summary>
    Dim NO_IMAGE As New Bitmap(1, 1)
    Dim PREVIOUS_SORT_ORDER As SortOrder
    Dim PREVIOUS_COLUMN As DataGridViewColumn

    ''' <summary>
    ''' Filled on first use by GetGroupList and kept for the life of the form, so groups changed
    ''' elsewhere in the meantime are not seen here.
    ''' </summary>
    Dim GROUPS_LIST As List(Of Group)

    Private Function GetGroupList() As List(Of Group)
        If GROUPS_LIST Is Nothing Then
            GROUPS_LIST = gLS.GetGroupList().ToList()
        End If

        Return GROUPS_LIST
    End Function
#End Region

#Region "LinkServer IP Edit Mode"
    ''' <summary>
    ''' The button toggles on its caption. "Edit" opens the IP text box and relabels the button
    ''' "Update". "Update" validates the IP, saves only the IP through UpdateClusterLinkserverIP,
    ''' and returns to the label view. On invalid input or an exception, the text box stays open and
    ''' the caption stays "Update", so the next click retries.
    ''' </summary>
    Private Sub btnEditLSIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditLSIP.Click
        Try
            Dim isEditMode As Boolean = btnEditLSIP.Text.Equals("Edit")
            btnCancelLSIP.Visible = isEditMode

            txtLinkserverIP.Visible = isEditMode
            lblLinkserverIP.Visible = Not isEditMode

            If Not isEditMode Then
                'Update mode
                If ValidateLinkserverIP() Then
                    btnEditLSIP.Visible = False
                    btnCancelLSIP.Visible = False

                    lblLinkserverIP.ForeColor = Color.Gray
                    lblLinkserverIP.Text = "Updating..."
                    lblLinkserverIP.Visible = True
                    ' Lets the "Updating..." label paint before the blocking update call.
                    Application.DoEvents()

                    gLS.UpdateClusterLinkserverIP(CShort(Me.Tag), txtLinkserverIP.Text)

                    'Successfully change linkserver ip, update view
                    txtLinkserverIP.Tag = txtLinkserverIP.Text
                    lblLinkserverIP.Text = txtLinkserverIP.Text
                    lblLinkserverIP.ForeColor = Color.Black
                    btnEditLSIP.Text = "Edit"

                    'Update datagrid in frmmain
                    Main.UpdateClusterLinkserver(CLng(Me.Tag), txtLinkserverIP.Text)
                Else
                    btnCancelLSIP.Visible = True
                    txtLinkserverIP.Visible = True
                    lblLinkserverIP.Visible = False
                End If
            Else
                'Edit mode
                txtLinkserverIP.Focus()

                btnEditLSIP.Text = "Update"

            End If

            ChangeLSIPEditPosition()

        Catch ex As Exception
            lblLinkserverIP.Visible = False
            txtLinkserverIP.Visible = True

            btnEditLSIP.Visible = True
            btnCancelLSIP.Visible = True

            ' Appends the inner exception's message when there is one.
            If ex.InnerException Is Nothing Then
                MsgBox(ex.Message)
            Else
                MsgBox(ex.Message & "-" & ex.InnerException.Message)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Places the button 20 pixels right of the label in view mode, or 8 pixels right of the text
    ''' box in edit mode. It also makes the button visible again, which undoes the hiding done
    ''' during a successful update.
    ''' </summary>
    Private Sub ChangeLSIPEditPosition()
        If btnEditLSIP.Visible = False Then btnEditLSIP.Visible = True

        Dim txtLeft As Short

        If btnEditLSIP.Text.Equals("Edit") Then
            txtLeft = CShort(lblLinkserverIP.Left + lblLinkserverIP.Width + 20)
        Else
            txtLeft = CShort(txtLinkserverIP.Left + txtLinkserverIP.Width + 8)
        End If

        btnEditLSIP.Left = txtLeft
    End Sub

    ''' <summary>
    ''' Discards the edit: the IP reverts to the last saved value held in txtLinkserverIP.Tag, and
    ''' the view returns to the label.
    ''' </summary>
    Private Sub btnCancelLSIP_Click(sender As Object, e As EventArgs) Handles btnCancelLSIP.Click

        btnEditLSIP.Text = "Edit"

        btnCancelLSIP.Visible = False

        txtLinkserverIP.Visible = False

        lblLinkserverIP.ForeColor = Color.Black
        lblLinkserverIP.Visible = True

        txtLinkserverIP.Text = txtLinkserverIP.Tag
        lblLinkserverIP.Text = txtLinkserverIP.Text

        ChangeLSIPEditPosition()
    End Sub
#End Region

End Class
