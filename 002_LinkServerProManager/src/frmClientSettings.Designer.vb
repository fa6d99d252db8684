<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmClientSettings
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
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.chkChangePassword = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboIdle = New System.Windows.Forms.ComboBox()
        Me.chkIdle = New System.Windows.Forms.CheckBox()
        Me.txtVoiceServerIP = New System.Windows.Forms.TextBox()
        Me.lnlVoiceServerIP = New System.Windows.Forms.Label()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.btnHideOffilneUsers = New System.Windows.Forms.Button()
        Me.chkHideOfflineUsers = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.BackColor = System.Drawing.Color.WhiteSmoke
        Me.OK_Button.Location = New System.Drawing.Point(349, 6)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(82, 24)
        Me.OK_Button.TabIndex = 37
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(437, 6)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(82, 24)
        Me.Cancel_Button.TabIndex = 38
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'chkChangePassword
        '
        Me.chkChangePassword.AutoSize = True
        Me.chkChangePassword.Location = New System.Drawing.Point(26, 138)
        Me.chkChangePassword.Name = "chkChangePassword"
        Me.chkChangePassword.Size = New System.Drawing.Size(184, 17)
        Me.chkChangePassword.TabIndex = 36
        Me.chkChangePassword.Text = "Allow clients to change Password"
        Me.chkChangePassword.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(342, 105)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(43, 13)
        Me.Label6.TabIndex = 35
        Me.Label6.Text = "minutes"
        '
        'cboIdle
        '
        Me.cboIdle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIdle.Enabled = False
        Me.cboIdle.FormattingEnabled = True
        Me.cboIdle.Location = New System.Drawing.Point(278, 101)
        Me.cboIdle.Name = "cboIdle"
        Me.cboIdle.Size = New System.Drawing.Size(58, 21)
        Me.cboIdle.TabIndex = 34
        '
        'chkIdle
        '
        Me.chkIdle.AutoSize = True
        Me.chkIdle.Location = New System.Drawing.Point(26, 101)
        Me.chkIdle.Name = "chkIdle"
        Me.chkIdle.Size = New System.Drawing.Size(225, 17)
        Me.chkIdle.TabIndex = 33
        Me.chkIdle.Text = "Show my Status as  'Idle' if I'm inactive for "
        Me.chkIdle.UseVisualStyleBackColor = True
        '
        'txtVoiceServerIP
        '
        Me.txtVoiceServerIP.Location = New System.Drawing.Point(236, 65)
        Me.txtVoiceServerIP.Name = "txtVoiceServerIP"
        Me.txtVoiceServerIP.Size = New System.Drawing.Size(257, 20)
        Me.txtVoiceServerIP.TabIndex = 32
        '
        'lnlVoiceServerIP
        '
        Me.lnlVoiceServerIP.AutoSize = True
        Me.lnlVoiceServerIP.Location = New System.Drawing.Point(23, 68)
        Me.lnlVoiceServerIP.Name = "lnlVoiceServerIP"
        Me.lnlVoiceServerIP.Size = New System.Drawing.Size(186, 13)
        Me.lnlVoiceServerIP.TabIndex = 31
        Me.lnlVoiceServerIP.Text = "Voice Server IP Address/Host Name: "
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnHideOffilneUsers)
        Me.SplitContainer1.Panel1.Controls.Add(Me.chkHideOfflineUsers)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label10)
        Me.SplitContainer1.Panel1.Controls.Add(Me.chkChangePassword)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label6)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lnlVoiceServerIP)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cboIdle)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtVoiceServerIP)
        Me.SplitContainer1.Panel1.Controls.Add(Me.chkIdle)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.OK_Button)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Cancel_Button)
        Me.SplitContainer1.Size = New System.Drawing.Size(528, 255)
        Me.SplitContainer1.SplitterDistance = 214
        Me.SplitContainer1.TabIndex = 6
        '
        'btnHideOffilneUsers
        '
        Me.btnHideOffilneUsers.AutoSize = True
        Me.btnHideOffilneUsers.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnHideOffilneUsers.Location = New System.Drawing.Point(163, 171)
        Me.btnHideOffilneUsers.Name = "btnHideOffilneUsers"
        Me.btnHideOffilneUsers.Size = New System.Drawing.Size(65, 23)
        Me.btnHideOffilneUsers.TabIndex = 53
        Me.btnHideOffilneUsers.Text = "Options ..."
        Me.btnHideOffilneUsers.UseVisualStyleBackColor = False
        '
        'chkHideOfflineUsers
        '
        Me.chkHideOfflineUsers.AutoSize = True
        Me.chkHideOfflineUsers.Location = New System.Drawing.Point(26, 175)
        Me.chkHideOfflineUsers.Name = "chkHideOfflineUsers"
        Me.chkHideOfflineUsers.Size = New System.Drawing.Size(111, 17)
        Me.chkHideOfflineUsers.TabIndex = 52
        Me.chkHideOfflineUsers.Text = "Hide Offline Users"
        Me.chkHideOfflineUsers.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(21, 20)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(166, 25)
        Me.Label10.TabIndex = 51
        Me.Label10.Text = "Client Settings"
        '
        'frmClientSettings
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(528, 255)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmClientSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Client Settings"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cboIdle As System.Windows.Forms.ComboBox
    Friend WithEvents chkIdle As System.Windows.Forms.CheckBox
    Friend WithEvents txtVoiceServerIP As System.Windows.Forms.TextBox
    Friend WithEvents lnlVoiceServerIP As System.Windows.Forms.Label
    Friend WithEvents chkChangePassword As System.Windows.Forms.CheckBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkHideOfflineUsers As System.Windows.Forms.CheckBox
    Friend WithEvents btnHideOffilneUsers As System.Windows.Forms.Button
End Class
