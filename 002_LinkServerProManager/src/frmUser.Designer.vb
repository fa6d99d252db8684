<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUser))
        Me.SmallIconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.errP = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtMobilePhone = New System.Windows.Forms.TextBox
        Me.picDeleteUPhoto = New System.Windows.Forms.PictureBox
        Me.lblPhotoCaption = New System.Windows.Forms.Label
        Me.picbUserPhoto = New System.Windows.Forms.PictureBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.txtDisplayName = New System.Windows.Forms.TextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtLoginname = New System.Windows.Forms.TextBox
        Me.txtCPassword = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.cboGroup = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkManager = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.optFemale = New System.Windows.Forms.RadioButton
        Me.optMale = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.UserTabControl = New System.Windows.Forms.TabControl
        CType(Me.errP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        CType(Me.picDeleteUPhoto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picbUserPhoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.UserTabControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'SmallIconImageList
        '
        Me.SmallIconImageList.ImageStream = CType(resources.GetObject("SmallIconImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallIconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallIconImageList.Images.SetKeyName(0, "Group.gif")
        Me.SmallIconImageList.Images.SetKeyName(1, "Man.gif")
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(185, 366)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(79, 25)
        Me.btnOk.TabIndex = 10
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(268, 366)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(79, 25)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'errP
        '
        Me.errP.ContainerControl = Me
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.txtMobilePhone)
        Me.TabPage1.Controls.Add(Me.picDeleteUPhoto)
        Me.TabPage1.Controls.Add(Me.lblPhotoCaption)
        Me.TabPage1.Controls.Add(Me.picbUserPhoto)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.txtEmail)
        Me.TabPage1.Controls.Add(Me.txtDisplayName)
        Me.TabPage1.Controls.Add(Me.txtPassword)
        Me.TabPage1.Controls.Add(Me.txtLoginname)
        Me.TabPage1.Controls.Add(Me.txtCPassword)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.cboGroup)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(342, 332)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 115)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(41, 13)
        Me.Label5.TabIndex = 38
        Me.Label5.Text = "Phone:"
        '
        'txtMobilePhone
        '
        Me.txtMobilePhone.Location = New System.Drawing.Point(111, 113)
        Me.txtMobilePhone.MaxLength = 30
        Me.txtMobilePhone.Name = "txtMobilePhone"
        Me.txtMobilePhone.Size = New System.Drawing.Size(202, 20)
        Me.txtMobilePhone.TabIndex = 3
        '
        'picDeleteUPhoto
        '
        Me.picDeleteUPhoto.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picDeleteUPhoto.Image = Global.LinkServerProManager.My.Resources.Resources.Delete2
        Me.picDeleteUPhoto.Location = New System.Drawing.Point(302, 19)
        Me.picDeleteUPhoto.Name = "picDeleteUPhoto"
        Me.picDeleteUPhoto.Size = New System.Drawing.Size(10, 13)
        Me.picDeleteUPhoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picDeleteUPhoto.TabIndex = 36
        Me.picDeleteUPhoto.TabStop = False
        Me.picDeleteUPhoto.Visible = False
        '
        'lblPhotoCaption
        '
        Me.lblPhotoCaption.AutoSize = True
        Me.lblPhotoCaption.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblPhotoCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPhotoCaption.Location = New System.Drawing.Point(268, 38)
        Me.lblPhotoCaption.Name = "lblPhotoCaption"
        Me.lblPhotoCaption.Size = New System.Drawing.Size(39, 9)
        Me.lblPhotoCaption.TabIndex = 35
        Me.lblPhotoCaption.Text = "Add Photo"
        '
        'picbUserPhoto
        '
        Me.picbUserPhoto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picbUserPhoto.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picbUserPhoto.Location = New System.Drawing.Point(263, 18)
        Me.picbUserPhoto.Name = "picbUserPhoto"
        Me.picbUserPhoto.Size = New System.Drawing.Size(50, 50)
        Me.picbUserPhoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picbUserPhoto.TabIndex = 34
        Me.picbUserPhoto.TabStop = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(16, 84)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(35, 13)
        Me.Label9.TabIndex = 33
        Me.Label9.Text = "Email:"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(111, 82)
        Me.txtEmail.MaxLength = 200
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(202, 20)
        Me.txtEmail.TabIndex = 2
        '
        'txtDisplayName
        '
        Me.txtDisplayName.Location = New System.Drawing.Point(111, 18)
        Me.txtDisplayName.MaxLength = 50
        Me.txtDisplayName.Name = "txtDisplayName"
        Me.txtDisplayName.Size = New System.Drawing.Size(132, 20)
        Me.txtDisplayName.TabIndex = 0
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(111, 194)
        Me.txtPassword.MaxLength = 14
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(202, 20)
        Me.txtPassword.TabIndex = 5
        '
        'txtLoginname
        '
        Me.txtLoginname.Location = New System.Drawing.Point(111, 167)
        Me.txtLoginname.MaxLength = 110
        Me.txtLoginname.Name = "txtLoginname"
        Me.txtLoginname.Size = New System.Drawing.Size(202, 20)
        Me.txtLoginname.TabIndex = 4
        '
        'txtCPassword
        '
        Me.txtCPassword.Location = New System.Drawing.Point(111, 224)
        Me.txtCPassword.MaxLength = 14
        Me.txtCPassword.Name = "txtCPassword"
        Me.txtCPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtCPassword.Size = New System.Drawing.Size(202, 20)
        Me.txtCPassword.TabIndex = 6
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label8.Location = New System.Drawing.Point(15, 260)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(298, 2)
        Me.Label8.TabIndex = 31
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label7.Location = New System.Drawing.Point(15, 147)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(298, 2)
        Me.Label7.TabIndex = 30
        '
        'cboGroup
        '
        Me.cboGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroup.FormattingEnabled = True
        Me.cboGroup.Location = New System.Drawing.Point(111, 47)
        Me.cboGroup.Name = "cboGroup"
        Me.cboGroup.Size = New System.Drawing.Size(132, 21)
        Me.cboGroup.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(15, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 13)
        Me.Label6.TabIndex = 29
        Me.Label6.Text = "Group:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkManager)
        Me.GroupBox2.Location = New System.Drawing.Point(181, 265)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(132, 44)
        Me.GroupBox2.TabIndex = 27
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Role"
        '
        'chkManager
        '
        Me.chkManager.AutoSize = True
        Me.chkManager.Location = New System.Drawing.Point(27, 19)
        Me.chkManager.Name = "chkManager"
        Me.chkManager.Size = New System.Drawing.Size(68, 17)
        Me.chkManager.TabIndex = 9
        Me.chkManager.Text = "Manager"
        Me.chkManager.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Display Name:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 201)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 13)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "Password:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optFemale)
        Me.GroupBox1.Controls.Add(Me.optMale)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 265)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(137, 44)
        Me.GroupBox1.TabIndex = 26
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Gender"
        '
        'optFemale
        '
        Me.optFemale.AutoSize = True
        Me.optFemale.Location = New System.Drawing.Point(72, 19)
        Me.optFemale.Name = "optFemale"
        Me.optFemale.Size = New System.Drawing.Size(59, 17)
        Me.optFemale.TabIndex = 8
        Me.optFemale.Text = "Female"
        Me.optFemale.UseVisualStyleBackColor = True
        '
        'optMale
        '
        Me.optMale.AutoSize = True
        Me.optMale.Checked = True
        Me.optMale.Location = New System.Drawing.Point(6, 19)
        Me.optMale.Name = "optMale"
        Me.optMale.Size = New System.Drawing.Size(48, 17)
        Me.optMale.TabIndex = 7
        Me.optMale.TabStop = True
        Me.optMale.Text = "Male"
        Me.optMale.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 170)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Login Name:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 227)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(94, 13)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "Confirm Password:"
        '
        'UserTabControl
        '
        Me.UserTabControl.Controls.Add(Me.TabPage1)
        Me.UserTabControl.Location = New System.Drawing.Point(2, 2)
        Me.UserTabControl.Name = "UserTabControl"
        Me.UserTabControl.SelectedIndex = 0
        Me.UserTabControl.Size = New System.Drawing.Size(350, 358)
        Me.UserTabControl.TabIndex = 18
        Me.UserTabControl.TabStop = False
        '
        'frmUser
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(355, 399)
        Me.Controls.Add(Me.UserTabControl)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUser"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "User"
        CType(Me.errP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.picDeleteUPhoto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picbUserPhoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.UserTabControl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents errP As System.Windows.Forms.ErrorProvider
    Friend WithEvents SmallIconImageList As System.Windows.Forms.ImageList
    Friend WithEvents UserTabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents picbUserPhoto As System.Windows.Forms.PictureBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtDisplayName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtLoginname As System.Windows.Forms.TextBox
    Friend WithEvents txtCPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkManager As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optFemale As System.Windows.Forms.RadioButton
    Friend WithEvents optMale As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblPhotoCaption As System.Windows.Forms.Label
    Friend WithEvents picDeleteUPhoto As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtMobilePhone As System.Windows.Forms.TextBox
End Class
