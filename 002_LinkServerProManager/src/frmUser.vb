Imports System.IO
Imports System.Drawing.Drawing2D
''' <summary>
''' Dialog for adding or editing a user; Me.Tag holds the user ID and must be set before LoadData is
''' called, with 0 meaning a new user.
''' </summary>
Public Class frmUser

    Public Enum IMAGE
        [GROUP]
        [USER]
    End Enum

    ''' <summary>
    ''' Folder "Profile" under the application directory, set by CreatePhotoDir; it holds full-size
    ''' photos, with "mini" and "temp" subfolders.
    ''' </summary>
    Private PHOTOPATH As String
    ''' <summary>
    ''' Checks every required field before returning, so each empty one gets its own error marker,
    ''' then saves the user and applies any photo change.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim isError As Boolean = False
        Dim Photo As String = String.Empty
        Dim isSetPhoto As Boolean = False

        If Trim(Me.txtDisplayName.Text).Length = 0 Then
            Me.errP.SetError(Me.txtDisplayName, "Required!")
            isError = True
        Else
            Me.errP.SetError(Me.txtDisplayName, "")
        End If

        ' Index 0 of the combo is the placeholder group whose ID is 0, which LoadData inserts, so
        ' a value of 0 means no group was chosen.
        If Me.cboGroup.SelectedValue = 0 Then
            Me.errP.SetError(Me.cboGroup, "Required!")
            isError = True
        Else
            Me.errP.SetError(Me.cboGroup, "")
        End If

        If Trim(Me.txtLoginname.Text).Length = 0 Then
            Me.errP.SetError(Me.txtLoginname, "Required!")
            isError = True
        Else
            Me.errP.SetError(Me.txtLoginname, "")
        End If

        If Trim(Me.txtPassword.Text).Length = 0 Then
            Me.errP.SetError(Me.txtPassword, "Required!")
            isError = True
        Else
            Me.errP.SetError(Me.txtPassword, "")
        End If

        If Trim(Me.txtCPassword.Text).Length = 0 Then
            Me.errP.SetError(Me.txtCPassword, "Required!")
            isError = True
        Else
            Me.errP.SetError(Me.txtCPassword, "")
        End If

        If isError Then Exit Sub

        If txtPassword.Text <> txtCPassword.Text Then
            MsgBox("Password & Confirm Password are not matching!")
            Exit Sub
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            Dim Password As String
            Dim p As OM.OMLSDB.DTO.User

            ' For an existing user, LoadData puts the stored password into both the text and the
            ' Tag. If the text is unchanged, the stored value is kept as it is rather than passed
            ' through Md5AddSecret a second time. A new user has no Tag, so the typed password
            ' always goes through Md5AddSecret.
            If txtPassword.Tag <> txtPassword.Text Then
                Password = gLS.Md5AddSecret(txtPassword.Text)
            Else
                Password = txtPassword.Text
            End If


            p = New OM.OMLSDB.DTO.User
            With p
                .UserID = Me.Tag
                .DisplayName = Me.txtDisplayName.Text
                .Email = Me.txtEmail.Text
                .GroupId = Me.cboGroup.SelectedValue
                .GroupName = IIf(.GroupId > 0, Me.cboGroup.Text, "")
                .LoginName = Me.txtLoginname.Text
                .Password = Password
                .Gender = IIf(optMale.Checked, "M", "F")
                .MobilePhone = txtMobilePhone.Text
                ' The checkbox is disabled only when the loaded role was "A", so an administrator
                ' keeps "A". Otherwise checked gives "M" and unchecked gives "U".
                .Role = IIf(Me.chkManager.Enabled, IIf(Me.chkManager.Checked, "M", "U"), "A")

                ' Tag 0 takes the insert path, and the ID returned by AddUser replaces it. The
                ' photo step below then uses the real ID, and if it fails, a later OK goes down
                ' the update path.
                If Me.Tag = 0 Then
                    .CreatedDate = Now
                    .LastLoggedIN = Now
                    Me.Tag = gLS.AddUser(p)
                Else
                    gLS.UpdateUser(p, False)
                End If
            End With

            'Update Photo

            If String.IsNullOrEmpty(picbUserPhoto.Tag) Then
                ' An empty picture Tag means no new file was picked. The delete icon's Tag is True
                ' only after the user removed the photo, and Convert.ToBoolean treats an unset Tag
                ' as False.
                If Convert.ToBoolean(picDeleteUPhoto.Tag) Then
                    Photo = ""
                    isSetPhoto = True
                End If
            Else
                isSetPhoto = True
                ' The name is the user ID, "U", a 14-digit timestamp and the source extension. For
                ' example, user 7 with a .png file gives "7U" followed by the digits and ".png",
                ' so each save gets a new name.
                Photo = String.Concat(CStr(Me.Tag), "U", Now.ToString("yyyyMMddHHmmss"), Path.GetExtension(picbUserPhoto.Tag))

                ' The full-size copy comes from the original file, and the "mini" copy comes from
                ' the 50x50 resized file in "temp" that is shown in the picture box.
                System.IO.File.Copy(picbUserPhoto.Tag, Path.Combine(PHOTOPATH, Photo))
                System.IO.File.Copy(picbUserPhoto.ImageLocation, Path.Combine(Path.Combine(PHOTOPATH, "mini"), Photo))
            End If

            If isSetPhoto Then
                ' The caption Tag holds the previously stored file name, set by LoadData. The old
                ' file is removed from both folders only after the new copies succeed.
                If Not String.IsNullOrEmpty(lblPhotoCaption.Tag) Then
                    Dim picA As String = Path.Combine(PHOTOPATH, lblPhotoCaption.Tag)

                    If File.Exists(picA) Then
                        File.Delete(Path.Combine(PHOTOPATH, lblPhotoCaption.Tag))
                    End If

                    picA = Path.Combine(Path.Combine(PHOTOPATH, "mini"), lblPhotoCaption.Tag)

                    If File.Exists(picA) Then
                        File.Delete(picA)
                    End If
                End If

                ' An empty Photo clears the stored photo. Otherwise the record points to the new
                ' file name.
                gLS.UpdatePhoto(Me.Tag, Photo)
            End If

            Me.Cursor = Cursors.Default
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            If ex.InnerException Is Nothing Then
                MsgBox(ex.Message)

            Else
                MsgBox(ex.Message & "-" & ex.InnerException.Message)
            End If
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the photo folders, which empties "temp", fills the group list, and stops there for
    ''' a new user. For an existing user it copies the stored values into the controls and seeds the
    ''' Tags that btnOk_Click compares against.
    ''' </summary>
    Public Sub LoadData()
        CreatePhotoDir()

        Dim u As OM.OMLSDB.DTO.User

        Dim slG As Collections.Generic.List(Of OM.OMLSDB.DTO.Group) = New List(Of OM.OMLSDB.DTO.Group)(gLS.GetGroupList)

        slG.Insert(0, New OM.OMLSDB.DTO.Group() With {.GroupID = 0, .GroupName = "-- Select One --"})
        Me.cboGroup.DisplayMember = "GroupName"
        Me.cboGroup.ValueMember = "GroupId"
        Me.cboGroup.DataSource = slG
        Me.cboGroup.SelectedIndex = 0
        Me.UserTabControl.SelectedIndex = 0

        Me.txtDisplayName.Select()

        If Me.Tag = 0 Then Exit Sub

        u = gLS.GetUser(Me.Tag)
        If u Is Nothing Then
            ' An ID with no matching user raises an error to the caller instead of showing an
            ' empty form.
            Throw New Exception("Load User Failed!")
        Else
            Me.txtDisplayName.Text = u.DisplayName
            Me.txtEmail.Text = u.Email
            Me.cboGroup.SelectedValue = u.GroupId
            ' If the user's group is not in the list, nothing is selected, so the placeholder is
            ' forced and OK will then ask for a group.
            If Me.cboGroup.SelectedValue Is Nothing Then Me.cboGroup.SelectedValue = 0
            Me.txtLoginname.Text = u.LoginName
            Me.txtPassword.Text = u.Password
            Me.txtCPassword.Text = u.Password
            Me.txtPassword.Tag = u.Password
            Me.txtMobilePhone.Text = u.MobilePhone

            If u.Gender = "M" Then
                Me.optMale.Checked = True
            Else
                Me.optFemale.Checked = True
            End If

            If Not String.IsNullOrEmpty(u.Photo) Then
                picbUserPhoto.ImageLocation = Path.Combine(Path.Combine(PHOTOPATH, "mini"), u.Photo)
                lblPhotoCaption.Tag = u.Photo
                lblPhotoCaption.Visible = False
                picDeleteUPhoto.Visible = True
            End If


            Dim Role As String = u.Role

            Select Case Role
                Case "M"
                    chkManager.Text = "Manager"
                    chkManager.Checked = True
                Case "A"
                    chkManager.Text = "Administrator"
                    chkManager.Checked = True
                    chkManager.Enabled = False
                Case Else
                    chkManager.Checked = False
            End Select
        End If
    End Sub

    Private Sub picbUserPhoto_Click(sender As System.Object, e As System.EventArgs) Handles picbUserPhoto.Click, lblPhotoCaption.Click
        Dim OpenImage As New OpenFileDialog
        Dim srcFile As String
        Dim destFile As String

        With OpenImage
            .Filter = "All Files|*.*|Bitmaps|*.bmp|GIFs|*.gif|JPEGs|*.jpg"
            ' FilterIndex is 1-based, so 4 preselects the JPEGs filter.
            .FilterIndex = 4
        End With

        If OpenImage.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim ResizeImage As New SX_ResizeImage.SX_ResizeImage


            srcFile = OpenImage.FileName
            destFile = Path.Combine(Path.Combine(PHOTOPATH, "temp"), Path.GetFileName(srcFile))
            ' Only a 50x50 copy goes to "temp" for display, and the Tag keeps the source path for
            ' the full-size copy made on OK.
            ResizeImage.Resize_Image(srcFile, destFile, 50, 50)
            picbUserPhoto.ImageLocation = destFile
            picbUserPhoto.SizeMode = PictureBoxSizeMode.CenterImage
            picbUserPhoto.Tag = srcFile
            lblPhotoCaption.Visible = False
            picDeleteUPhoto.Visible = True
            ' A new pick cancels any earlier delete, so saving stores the new photo instead of
            ' clearing it.
            picDeleteUPhoto.Tag = False
        End If
    End Sub
    Private Sub picDeleteUPhoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picDeleteUPhoto.Click
        picbUserPhoto.ImageLocation = ""
        ' Mono keeps the shown image when ImageLocation is emptied, so it is cleared as well.
        picbUserPhoto.Image = Nothing
        picbUserPhoto.Tag = ""
        lblPhotoCaption.Visible = True
        picDeleteUPhoto.Visible = False
        ' Marks the photo for removal. Nothing is deleted on disk or in the record until OK is
        ' pressed.
        picDeleteUPhoto.Tag = True
    End Sub


    Private Sub CreatePhotoDir()
        PHOTOPATH = Path.Combine(My.Application.Info.DirectoryPath, "Profile")

        If Not Directory.Exists(PHOTOPATH) Then
            Directory.CreateDirectory(PHOTOPATH)
        End If

        If Not Directory.Exists(Path.Combine(PHOTOPATH, "mini")) Then
            Directory.CreateDirectory(Path.Combine(PHOTOPATH, "mini"))
        End If

        ' Resized previews from earlier sessions are discarded by deleting and recreating "temp"
        ' each time the form loads.
        If Directory.Exists(Path.Combine(PHOTOPATH, "temp")) Then
            Directory.Delete(Path.Combine(PHOTOPATH, "temp"), True)
        End If

        If Not Directory.Exists(Path.Combine(PHOTOPATH, "temp")) Then
            Directory.CreateDirectory(Path.Combine(PHOTOPATH, "temp"))
        End If

    End Sub
End Class
