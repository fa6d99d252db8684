''' <summary>
''' Edits one group's name and an optional filter type, "GG" or "DG", along with the other groups
''' checked in a list, then saves the group through gLS. The caller sets Tag to the group ID, or 0
''' for a new group, and calls LoadData to fill the name, the filter options and the checked list.
''' On OK the form builds a Group from the controls and either adds or updates it. After an add, the
''' new ID is stored back in Tag. The checked names are left in RESTRICTIONGROUPS for the caller.
''' </summary>
Public Class frmGroup

    ''' <summary>
    ''' Reset on every OK click and left empty when no filter type is chosen; otherwise it holds the
    ''' checked display names joined by ", ", such as "A, B".
    ''' </summary>
    Public RESTRICTIONGROUPS As String

    Public Enum IMAGE
        GROUP
        USER
    End Enum
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        RESTRICTIONGROUPS = String.Empty
        Dim oGrp As OM.OMLSDB.DTO.Group
        If Trim(txtGroupName.Text).Length = 0 Then
            errP.SetError(txtGroupName, "Required!")
            Exit Sub
        Else
            errP.SetError(txtGroupName, "")

        End If

        Try
            Cursor = Cursors.WaitCursor
            If txtGroupName.Text.Contains(",") Then
                ' Commas become spaces, so "A,B" is saved as "A B" and a name cannot split apart
                ' in the ", "-joined RESTRICTIONGROUPS text.
                txtGroupName.Text = Replace(txtGroupName.Text, ",", " ")
            End If
            oGrp = New OM.OMLSDB.DTO.Group With {.GroupID = Tag, .GroupName = txtGroupName.Text, .FilterType = GetFilterType()}
            ' Restrictions are collected only for "GG" or "DG"; with the none option the new
            ' Group's RestrictionGroups is never assigned.
            If Not String.IsNullOrEmpty(oGrp.FilterType) Then
                oGrp.RestrictionGroups = CollectGroupRestriction()
                RESTRICTIONGROUPS = String.Join(", ", oGrp.RestrictionGroups.Select(Function(r) r.DisplayName).ToArray())
            End If

            ' A Tag of 0 means a new group, and AddGroup's return value replaces Tag so the caller
            ' can read the assigned ID after OK.
            If Tag = 0 Then
                Tag = gLS.AddGroup(oGrp)
            Else
                gLS.UpdateGroup(oGrp)
            End If
            Cursor = Cursors.Default
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Cursor = Cursors.Default
            If ex.InnerException Is Nothing Then
                MsgBox(ex.Message)
            Else
                MsgBox(ex.Message + "-" + ex.InnerException.Message)
            End If

        End Try
    End Sub
    Private Function CollectGroupRestriction() As List(Of OM.OMLSDB.DTO.GroupRestriction)
        If optNoneGroup.Checked Then Return Nothing
        Dim grs As New List(Of OM.OMLSDB.DTO.GroupRestriction)(), chkItems As ListView.CheckedListViewItemCollection = lstUsers.CheckedItems
        For Each item As ListViewItem In chkItems
            grs.Add(New OM.OMLSDB.DTO.GroupRestriction With {.RestrictionGroupID = item.Tag, .DisplayName = item.Text})
        Next
        Return grs
    End Function

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Public Function GetFilterType() As String
        If optGrandGroup.Checked Then
            Return "GG"
        ElseIf optDeniedGroup.Checked Then
            Return "DG"
        Else
            Return String.Empty
        End If

    End Function
    Public Sub LoadData()
        Dim oGrp As New OM.OMLSDB.DTO.Group
        GroupTabControl.SelectedIndex = 0
        txtGroupName.Select()
        ' Only a positive Tag loads a stored group and sets MaxLength; a new group keeps the blank
        ' Group, whose RestrictionGroups is passed to LoadListView.
        If Val(Tag) > 0 Then
            oGrp = gLS.GetGroup(CShort(Tag))
            txtGroupName.Text = oGrp.GroupName
            txtGroupName.MaxLength = 30
            txtGroupName.SelectAll()

            Select Case oGrp.FilterType
                Case "GG"
                    optGrandGroup.Checked = True
                Case "DG"
                    optDeniedGroup.Checked = True
                Case Else
                    optNoneGroup.Checked = True
            End Select

        End If

        LoadListView(oGrp.RestrictionGroups)

    End Sub
    Private Sub LoadListView(gr As List(Of OM.OMLSDB.DTO.GroupRestriction))
        Dim grps As OM.OMLSDB.DTO.Group() = gLS.GetGroupList(), itm As ListViewItem, grp As OM.OMLSDB.DTO.Group
        lstUsers.Columns.Clear()
        lstUsers.Columns.Add("Group", lstUsers.Width - 4, HorizontalAlignment.Left)
        lstUsers.Sorting = SortOrder.None
        lstUsers.Items.Clear()
        For Each grp In grps
            itm = lstUsers.Items.Add(grp.GroupName, IMAGE.GROUP)
            itm.Tag = grp.GroupID
            If gr Is Nothing Then Continue For
            ' An item is checked when any stored restriction has its group ID. With no
            ' restrictions every group is listed unchecked, and the list also includes the group
            ' being edited.
            If gr.Where(Function(r) r.RestrictionGroupID = grp.GroupID).Count > 0 Then
                itm.Checked = True
            End If
        Next

    End Sub
    ''' <summary>
    ''' One handler serves all three options, so the list's enabled state follows every change of
    ''' selection.
    ''' </summary>
    Private Sub optGrandGroup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optGrandGroup.CheckedChanged, optNoneGroup.CheckedChanged, optDeniedGroup.CheckedChanged
        EnableRestriction()
    End Sub

    Private Sub EnableRestriction()
        lstUsers.Enabled = Not optNoneGroup.Checked
    End Sub

    Private Sub lstUsers_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lstUsers.ItemChecked

        ' Checked groups are shown in bold; the replaced font is released unless it is the list's own.
        Dim oldFont As Font = e.Item.Font
        e.Item.Font = New Font(lstUsers.Font, IIf(e.Item.Checked, FontStyle.Bold, FontStyle.Regular))
        If oldFont IsNot lstUsers.Font Then oldFont.Dispose()

    End Sub

End Class
