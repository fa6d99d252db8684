<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatabaseSettings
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
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.rdoCustomServer = New System.Windows.Forms.RadioButton()
        Me.rdoDefaultServer = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.gbCustomServer = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtSQLConn = New System.Windows.Forms.TextBox()
        Me.lblTestConnection = New System.Windows.Forms.LinkLabel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPassw = New System.Windows.Forms.TextBox()
        Me.txtDatabase = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.btnCSReset = New System.Windows.Forms.Button()
        Me.btnCSSave = New System.Windows.Forms.Button()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbCustomServer.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Panel1.Controls.Add(Me.rdoCustomServer)
        Me.SplitContainer1.Panel1.Controls.Add(Me.rdoDefaultServer)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label10)
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbCustomServer)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SplitContainer1.Panel2.Controls.Add(Me.Cancel_Button)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnCSReset)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnCSSave)
        Me.SplitContainer1.Size = New System.Drawing.Size(507, 321)
        Me.SplitContainer1.SplitterDistance = 278
        Me.SplitContainer1.TabIndex = 0
        '
        'rdoCustomServer
        '
        Me.rdoCustomServer.AutoSize = True
        Me.rdoCustomServer.Location = New System.Drawing.Point(31, 96)
        Me.rdoCustomServer.Name = "rdoCustomServer"
        Me.rdoCustomServer.Size = New System.Drawing.Size(394, 17)
        Me.rdoCustomServer.TabIndex = 52
        Me.rdoCustomServer.TabStop = True
        Me.rdoCustomServer.Text = "MS SQL Server  (Requires MS SQL Server to be already installed and running)"
        Me.rdoCustomServer.UseVisualStyleBackColor = True
        '
        'rdoDefaultServer
        '
        Me.rdoDefaultServer.AutoSize = True
        Me.rdoDefaultServer.Checked = True
        Me.rdoDefaultServer.Location = New System.Drawing.Point(31, 62)
        Me.rdoDefaultServer.Name = "rdoDefaultServer"
        Me.rdoDefaultServer.Size = New System.Drawing.Size(255, 17)
        Me.rdoDefaultServer.TabIndex = 51
        Me.rdoDefaultServer.TabStop = True
        Me.rdoDefaultServer.Text = "Built-in Microsoft SQL Compact Edition Database"
        Me.rdoDefaultServer.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(12, 22)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(205, 25)
        Me.Label10.TabIndex = 50
        Me.Label10.Text = "Database Settings"
        '
        'gbCustomServer
        '
        Me.gbCustomServer.Controls.Add(Me.Label8)
        Me.gbCustomServer.Controls.Add(Me.txtSQLConn)
        Me.gbCustomServer.Controls.Add(Me.lblTestConnection)
        Me.gbCustomServer.Controls.Add(Me.Label5)
        Me.gbCustomServer.Controls.Add(Me.txtPassw)
        Me.gbCustomServer.Controls.Add(Me.txtDatabase)
        Me.gbCustomServer.Controls.Add(Me.Label9)
        Me.gbCustomServer.Controls.Add(Me.Label6)
        Me.gbCustomServer.Controls.Add(Me.txtUsername)
        Me.gbCustomServer.Enabled = False
        Me.gbCustomServer.Location = New System.Drawing.Point(16, 98)
        Me.gbCustomServer.Name = "gbCustomServer"
        Me.gbCustomServer.Size = New System.Drawing.Size(470, 162)
        Me.gbCustomServer.TabIndex = 53
        Me.gbCustomServer.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(31, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(65, 13)
        Me.Label8.TabIndex = 42
        Me.Label8.Text = "SQL Sever: "
        '
        'txtSQLConn
        '
        Me.txtSQLConn.Location = New System.Drawing.Point(148, 24)
        Me.txtSQLConn.MaxLength = 100
        Me.txtSQLConn.Name = "txtSQLConn"
        Me.txtSQLConn.Size = New System.Drawing.Size(187, 20)
        Me.txtSQLConn.TabIndex = 37
        '
        'lblTestConnection
        '
        Me.lblTestConnection.AutoSize = True
        Me.lblTestConnection.Location = New System.Drawing.Point(341, 123)
        Me.lblTestConnection.Name = "lblTestConnection"
        Me.lblTestConnection.Size = New System.Drawing.Size(85, 13)
        Me.lblTestConnection.TabIndex = 46
        Me.lblTestConnection.TabStop = True
        Me.lblTestConnection.Text = "Test Connection"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(31, 54)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(59, 13)
        Me.Label5.TabIndex = 43
        Me.Label5.Text = "Database: "
        '
        'txtPassw
        '
        Me.txtPassw.Location = New System.Drawing.Point(148, 117)
        Me.txtPassw.MaxLength = 100
        Me.txtPassw.Name = "txtPassw"
        Me.txtPassw.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassw.Size = New System.Drawing.Size(187, 20)
        Me.txtPassw.TabIndex = 40
        '
        'txtDatabase
        '
        Me.txtDatabase.Location = New System.Drawing.Point(148, 54)
        Me.txtDatabase.MaxLength = 100
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.Size = New System.Drawing.Size(187, 20)
        Me.txtDatabase.TabIndex = 38
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(31, 117)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(59, 13)
        Me.Label9.TabIndex = 45
        Me.Label9.Text = "Password: "
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(31, 85)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(61, 13)
        Me.Label6.TabIndex = 44
        Me.Label6.Text = "Username: "
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(148, 85)
        Me.txtUsername.MaxLength = 100
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(187, 20)
        Me.txtUsername.TabIndex = 39
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(415, 7)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(82, 23)
        Me.Cancel_Button.TabIndex = 54
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'btnCSReset
        '
        Me.btnCSReset.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnCSReset.Location = New System.Drawing.Point(327, 6)
        Me.btnCSReset.Name = "btnCSReset"
        Me.btnCSReset.Size = New System.Drawing.Size(82, 24)
        Me.btnCSReset.TabIndex = 53
        Me.btnCSReset.Text = "Reset"
        Me.btnCSReset.UseVisualStyleBackColor = False
        '
        'btnCSSave
        '
        Me.btnCSSave.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnCSSave.Location = New System.Drawing.Point(239, 6)
        Me.btnCSSave.Name = "btnCSSave"
        Me.btnCSSave.Size = New System.Drawing.Size(82, 24)
        Me.btnCSSave.TabIndex = 52
        Me.btnCSSave.Text = "Save"
        Me.btnCSSave.UseVisualStyleBackColor = False
        '
        'frmDatabaseSettings
        '
        Me.AcceptButton = Me.btnCSSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(507, 321)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDatabaseSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Database Settings"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbCustomServer.ResumeLayout(False)
        Me.gbCustomServer.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents btnCSReset As System.Windows.Forms.Button
    Friend WithEvents btnCSSave As System.Windows.Forms.Button
    Friend WithEvents rdoCustomServer As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDefaultServer As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents gbCustomServer As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtSQLConn As System.Windows.Forms.TextBox
    Friend WithEvents lblTestConnection As System.Windows.Forms.LinkLabel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPassw As System.Windows.Forms.TextBox
    Friend WithEvents txtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
