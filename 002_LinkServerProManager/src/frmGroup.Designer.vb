<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGroup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGroup))
        Me.txtGroupName = New System.Windows.Forms.TextBox()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.optNoneGroup = New System.Windows.Forms.RadioButton()
        Me.lstUsers = New System.Windows.Forms.ListView()
        Me.SmallIconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.optGrandGroup = New System.Windows.Forms.RadioButton()
        Me.optDeniedGroup = New System.Windows.Forms.RadioButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.errP = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupTabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox1.SuspendLayout()
        CType(Me.errP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupTabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtGroupName
        '
        Me.txtGroupName.Location = New System.Drawing.Point(92, 17)
        Me.txtGroupName.MaxLength = 40
        Me.txtGroupName.Name = "txtGroupName"
        Me.txtGroupName.Size = New System.Drawing.Size(268, 20)
        Me.txtGroupName.TabIndex = 3
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.Location = New System.Drawing.Point(16, 17)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(70, 13)
        Me.lblCaption.TabIndex = 4
        Me.lblCaption.Text = "Group Name:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.optNoneGroup)
        Me.GroupBox1.Controls.Add(Me.lstUsers)
        Me.GroupBox1.Controls.Add(Me.optGrandGroup)
        Me.GroupBox1.Controls.Add(Me.optDeniedGroup)
        Me.GroupBox1.Location = New System.Drawing.Point(19, 50)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(341, 304)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Send Message Restrictions"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(103, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "For selected groups:"
        '
        'optNoneGroup
        '
        Me.optNoneGroup.AutoSize = True
        Me.optNoneGroup.Checked = True
        Me.optNoneGroup.Location = New System.Drawing.Point(151, 41)
        Me.optNoneGroup.Name = "optNoneGroup"
        Me.optNoneGroup.Size = New System.Drawing.Size(92, 17)
        Me.optNoneGroup.TabIndex = 13
        Me.optNoneGroup.TabStop = True
        Me.optNoneGroup.Text = "No Restriction"
        Me.optNoneGroup.UseVisualStyleBackColor = True
        '
        'lstUsers
        '
        Me.lstUsers.CheckBoxes = True
        Me.lstUsers.FullRowSelect = True
        Me.lstUsers.Location = New System.Drawing.Point(21, 66)
        Me.lstUsers.Name = "lstUsers"
        Me.lstUsers.Size = New System.Drawing.Size(296, 216)
        Me.lstUsers.SmallImageList = Me.SmallIconImageList
        Me.lstUsers.TabIndex = 10
        Me.lstUsers.UseCompatibleStateImageBehavior = False
        Me.lstUsers.View = System.Windows.Forms.View.Details
        '
        'SmallIconImageList
        '
        Me.SmallIconImageList.ImageStream = CType(resources.GetObject("SmallIconImageList.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.SmallIconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallIconImageList.Images.SetKeyName(0, "Group.gif")
        Me.SmallIconImageList.Images.SetKeyName(1, "Man.gif")
        '
        'optGrandGroup
        '
        Me.optGrandGroup.AutoSize = True
        Me.optGrandGroup.Location = New System.Drawing.Point(21, 41)
        Me.optGrandGroup.Name = "optGrandGroup"
        Me.optGrandGroup.Size = New System.Drawing.Size(50, 17)
        Me.optGrandGroup.TabIndex = 8
        Me.optGrandGroup.Text = "Allow"
        Me.optGrandGroup.UseVisualStyleBackColor = True
        '
        'optDeniedGroup
        '
        Me.optDeniedGroup.AutoSize = True
        Me.optDeniedGroup.Location = New System.Drawing.Point(86, 41)
        Me.optDeniedGroup.Name = "optDeniedGroup"
        Me.optDeniedGroup.Size = New System.Drawing.Size(50, 17)
        Me.optDeniedGroup.TabIndex = 9
        Me.optDeniedGroup.Text = "Deny"
        Me.optDeniedGroup.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(307, 404)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(79, 25)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(222, 404)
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
        'GroupTabControl
        '
        Me.GroupTabControl.Controls.Add(Me.TabPage1)
        Me.GroupTabControl.Location = New System.Drawing.Point(2, 2)
        Me.GroupTabControl.Name = "GroupTabControl"
        Me.GroupTabControl.SelectedIndex = 0
        Me.GroupTabControl.Size = New System.Drawing.Size(390, 396)
        Me.GroupTabControl.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.lblCaption)
        Me.TabPage1.Controls.Add(Me.txtGroupName)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(382, 370)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Group"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'frmGroup
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(395, 437)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.GroupTabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGroup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Group"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.errP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupTabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtGroupName As System.Windows.Forms.TextBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lstUsers As System.Windows.Forms.ListView
    Friend WithEvents optDeniedGroup As System.Windows.Forms.RadioButton
    Friend WithEvents optGrandGroup As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents errP As System.Windows.Forms.ErrorProvider
    Friend WithEvents SmallIconImageList As System.Windows.Forms.ImageList
    Friend WithEvents optNoneGroup As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupTabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
End Class
