<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLinkServer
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLinkServer))
        Me.txtLinkserverIP = New System.Windows.Forms.TextBox()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optAllUser = New System.Windows.Forms.RadioButton()
        Me.optSelectedUser = New System.Windows.Forms.RadioButton()
        Me.dgvUsers = New System.Windows.Forms.DataGridView()
        Me.SmallIconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.errP = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.LinkserverTabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lblLinkserverIP = New System.Windows.Forms.Label()
        Me.lblIdentificationName = New System.Windows.Forms.Label()
        Me.gboxRemoteShareUser = New System.Windows.Forms.GroupBox()
        Me.chkAllUserAccept = New System.Windows.Forms.CheckBox()
        Me.dgvClusterUsers = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtIdentificationName = New System.Windows.Forms.TextBox()
        Me.IdentificationNameToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnEditLSIP = New System.Windows.Forms.Button()
        Me.btnCancelLSIP = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LinkserverTabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.gboxRemoteShareUser.SuspendLayout()
        CType(Me.dgvClusterUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtLinkserverIP
        '
        Me.txtLinkserverIP.Location = New System.Drawing.Point(173, 17)
        Me.txtLinkserverIP.MaxLength = 40
        Me.txtLinkserverIP.Name = "txtLinkserverIP"
        Me.txtLinkserverIP.Size = New System.Drawing.Size(237, 20)
        Me.txtLinkserverIP.TabIndex = 3
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.Location = New System.Drawing.Point(16, 21)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(147, 13)
        Me.lblCaption.TabIndex = 4
        Me.lblCaption.Text = "Remote LinkServer IP / Host:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optAllUser)
        Me.GroupBox1.Controls.Add(Me.optSelectedUser)
        Me.GroupBox1.Controls.Add(Me.dgvUsers)
        Me.GroupBox1.Location = New System.Drawing.Point(19, 92)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(658, 262)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Share Local Users"
        '
        'optAllUser
        '
        Me.optAllUser.AutoSize = True
        Me.optAllUser.Location = New System.Drawing.Point(21, 25)
        Me.optAllUser.Name = "optAllUser"
        Me.optAllUser.Size = New System.Drawing.Size(36, 17)
        Me.optAllUser.TabIndex = 8
        Me.optAllUser.Text = "All"
        Me.optAllUser.UseVisualStyleBackColor = True
        '
        'optSelectedUser
        '
        Me.optSelectedUser.AutoSize = True
        Me.optSelectedUser.Checked = True
        Me.optSelectedUser.Location = New System.Drawing.Point(121, 25)
        Me.optSelectedUser.Name = "optSelectedUser"
        Me.optSelectedUser.Size = New System.Drawing.Size(97, 17)
        Me.optSelectedUser.TabIndex = 9
        Me.optSelectedUser.TabStop = True
        Me.optSelectedUser.Text = "Selected Users"
        Me.optSelectedUser.UseVisualStyleBackColor = True
        '
        'dgvUsers
        '
        Me.dgvUsers.AllowUserToAddRows = False
        Me.dgvUsers.AllowUserToDeleteRows = False
        Me.dgvUsers.AllowUserToResizeRows = False
        Me.dgvUsers.BackgroundColor = System.Drawing.Color.White
        Me.dgvUsers.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUsers.Location = New System.Drawing.Point(21, 49)
        Me.dgvUsers.Name = "dgvUsers"
        Me.dgvUsers.RowHeadersVisible = False
        Me.dgvUsers.Size = New System.Drawing.Size(615, 195)
        Me.dgvUsers.TabIndex = 14
        '
        'SmallIconImageList
        '
        Me.SmallIconImageList.ImageStream = CType(resources.GetObject("SmallIconImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallIconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallIconImageList.Images.SetKeyName(0, "Group.gif")
        Me.SmallIconImageList.Images.SetKeyName(1, "Man.gif")
        Me.SmallIconImageList.Images.SetKeyName(2, "warning.png")
        Me.SmallIconImageList.Images.SetKeyName(3, "warning_2.gif")
        Me.SmallIconImageList.Images.SetKeyName(4, "xwarning.png")
        Me.SmallIconImageList.Images.SetKeyName(5, "warning.png")
        Me.SmallIconImageList.Images.SetKeyName(6, "noatunstop.png")
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(619, 672)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(79, 25)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(534, 672)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(79, 25)
        Me.btnOk.TabIndex = 11
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'errP
        '
        Me.errP.ContainerControl = Me
        '
        'LinkserverTabControl
        '
        Me.LinkserverTabControl.Controls.Add(Me.TabPage1)
        Me.LinkserverTabControl.Location = New System.Drawing.Point(2, 2)
        Me.LinkserverTabControl.Name = "LinkserverTabControl"
        Me.LinkserverTabControl.SelectedIndex = 0
        Me.LinkserverTabControl.Size = New System.Drawing.Size(708, 664)
        Me.LinkserverTabControl.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnCancelLSIP)
        Me.TabPage1.Controls.Add(Me.btnEditLSIP)
        Me.TabPage1.Controls.Add(Me.lblLinkserverIP)
        Me.TabPage1.Controls.Add(Me.lblIdentificationName)
        Me.TabPage1.Controls.Add(Me.gboxRemoteShareUser)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.txtIdentificationName)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.lblCaption)
        Me.TabPage1.Controls.Add(Me.txtLinkserverIP)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(700, 638)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lblLinkserverIP
        '
        Me.lblLinkserverIP.AutoSize = True
        Me.lblLinkserverIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLinkserverIP.Location = New System.Drawing.Point(170, 21)
        Me.lblLinkserverIP.Name = "lblLinkserverIP"
        Me.lblLinkserverIP.Size = New System.Drawing.Size(82, 13)
        Me.lblLinkserverIP.TabIndex = 13
        Me.lblLinkserverIP.Text = "Linkserver IP"
        '
        'lblIdentificationName
        '
        Me.lblIdentificationName.AutoSize = True
        Me.lblIdentificationName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIdentificationName.Location = New System.Drawing.Point(170, 58)
        Me.lblIdentificationName.Name = "lblIdentificationName"
        Me.lblIdentificationName.Size = New System.Drawing.Size(117, 13)
        Me.lblIdentificationName.TabIndex = 12
        Me.lblIdentificationName.Text = "Identification Name"
        '
        'gboxRemoteShareUser
        '
        Me.gboxRemoteShareUser.Controls.Add(Me.chkAllUserAccept)
        Me.gboxRemoteShareUser.Controls.Add(Me.dgvClusterUsers)
        Me.gboxRemoteShareUser.Location = New System.Drawing.Point(19, 372)
        Me.gboxRemoteShareUser.Name = "gboxRemoteShareUser"
        Me.gboxRemoteShareUser.Size = New System.Drawing.Size(658, 245)
        Me.gboxRemoteShareUser.TabIndex = 11
        Me.gboxRemoteShareUser.TabStop = False
        Me.gboxRemoteShareUser.Text = "Remote Shared Users"
        '
        'chkAllUserAccept
        '
        Me.chkAllUserAccept.AutoSize = True
        Me.chkAllUserAccept.Location = New System.Drawing.Point(21, 22)
        Me.chkAllUserAccept.Name = "chkAllUserAccept"
        Me.chkAllUserAccept.Size = New System.Drawing.Size(136, 17)
        Me.chkAllUserAccept.TabIndex = 14
        Me.chkAllUserAccept.Text = "Auto accept ALL Users"
        Me.chkAllUserAccept.UseVisualStyleBackColor = True
        '
        'dgvClusterUsers
        '
        Me.dgvClusterUsers.AllowUserToAddRows = False
        Me.dgvClusterUsers.AllowUserToDeleteRows = False
        Me.dgvClusterUsers.AllowUserToResizeRows = False
        Me.dgvClusterUsers.BackgroundColor = System.Drawing.Color.White
        Me.dgvClusterUsers.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvClusterUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvClusterUsers.Location = New System.Drawing.Point(21, 42)
        Me.dgvClusterUsers.Name = "dgvClusterUsers"
        Me.dgvClusterUsers.RowHeadersVisible = False
        Me.dgvClusterUsers.Size = New System.Drawing.Size(615, 185)
        Me.dgvClusterUsers.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 31)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Remote LinkServer Identification Name:"
        '
        'txtIdentificationName
        '
        Me.txtIdentificationName.Location = New System.Drawing.Point(173, 55)
        Me.txtIdentificationName.MaxLength = 12
        Me.txtIdentificationName.Name = "txtIdentificationName"
        Me.txtIdentificationName.Size = New System.Drawing.Size(114, 20)
        Me.txtIdentificationName.TabIndex = 4
        '
        'btnEditLSIP
        '
        Me.btnEditLSIP.Location = New System.Drawing.Point(416, 14)
        Me.btnEditLSIP.Name = "btnEditLSIP"
        Me.btnEditLSIP.Size = New System.Drawing.Size(79, 25)
        Me.btnEditLSIP.TabIndex = 4
        Me.btnEditLSIP.Text = "Edit"
        Me.btnEditLSIP.UseVisualStyleBackColor = True
        Me.btnEditLSIP.Visible = False
        '
        'btnCancelLSIP
        '
        Me.btnCancelLSIP.Location = New System.Drawing.Point(501, 14)
        Me.btnCancelLSIP.Name = "btnCancelLSIP"
        Me.btnCancelLSIP.Size = New System.Drawing.Size(79, 25)
        Me.btnCancelLSIP.TabIndex = 5
        Me.btnCancelLSIP.Text = "Cancel"
        Me.btnCancelLSIP.UseVisualStyleBackColor = True
        Me.btnCancelLSIP.Visible = False
        '
        'frmLinkServer
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(712, 705)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.LinkserverTabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLinkServer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cluster LinkServer"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LinkserverTabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.gboxRemoteShareUser.ResumeLayout(False)
        Me.gboxRemoteShareUser.PerformLayout()
        CType(Me.dgvClusterUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtLinkserverIP As System.Windows.Forms.TextBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optSelectedUser As System.Windows.Forms.RadioButton
    Friend WithEvents optAllUser As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents errP As System.Windows.Forms.ErrorProvider
    Friend WithEvents SmallIconImageList As System.Windows.Forms.ImageList
    Friend WithEvents LinkserverTabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtIdentificationName As System.Windows.Forms.TextBox
    Friend WithEvents gboxRemoteShareUser As System.Windows.Forms.GroupBox
    Friend WithEvents dgvClusterUsers As System.Windows.Forms.DataGridView
    Friend WithEvents chkAllUserAccept As System.Windows.Forms.CheckBox
    Friend WithEvents lblLinkserverIP As System.Windows.Forms.Label
    Friend WithEvents lblIdentificationName As System.Windows.Forms.Label
    Friend WithEvents dgvUsers As System.Windows.Forms.DataGridView
    Friend WithEvents IdentificationNameToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents btnEditLSIP As System.Windows.Forms.Button
    Friend WithEvents btnCancelLSIP As System.Windows.Forms.Button
End Class
