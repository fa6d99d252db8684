' Lets the user choose between the default database server and a custom MySQL server, and keeps
' that choice and its connection details in ConfigOpt. LoadClientSettings fills the controls from
' the stored options and copies each field's value into its Tag as a baseline. Save compares the
' fields against those Tags to spot edits, tests the connection through CheckDBConnection, and
' only then writes the options. The test link uses the same validation and check but saves
' nothing.
Imports System.Data.SqlClient
Public Class frmDatabaseSettings
    Private Sub frmDatabaseSettings_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        LoadClientSettings()
    End Sub
    ''' <summary>
    ''' Save path: validate the fields, detect changes, test the connection, write the options, and
    ''' then refresh the cache and connection if anything changed.
    ''' </summary>
    Private Sub btnCSSave_Click(sender As System.Object, e As System.EventArgs) Handles btnCSSave.Click
        Dim connectionOK As Boolean, cSaveResult As Boolean
        Try
            btnCSSave.Enabled = False
            ' "D" means default and "C" means custom; a missing DatabaseType option counts as "D".
            Dim databaseType As String = "D", oldDatabaseType As String = ConfigOpt.GetOption("DatabaseType", "D")
            If (Me.rdoCustomServer.Checked) Then databaseType = "C"

            If databaseType = "C" Then
                ' Exit Sub still runs the Finally block, so the button is re-enabled and the
                ' config stored, but connectionOK is False and the dialog stays open.
                If Not ValidateDBConfig() Then Exit Sub
                If oldDatabaseType <> databaseType Then cSaveResult = True


                ' Each field is compared with its Tag baseline, and once the flag is set the later
                ' checks are skipped. Example: username loaded as "a" and edited to "b" sets the
                ' flag on this check.
                If cSaveResult = 0 Then If txtSQLConn.Text <> txtSQLConn.Tag Then cSaveResult = True
                If cSaveResult = 0 Then If txtDatabase.Text <> txtDatabase.Tag Then cSaveResult = True
                If cSaveResult = 0 Then If txtUsername.Text <> txtUsername.Tag Then cSaveResult = True
                If cSaveResult = 0 Then If txtPassw.Text <> txtPassw.Tag Then cSaveResult = True

                ' Passing False suppresses the success box; failures are reported inside
                ' CheckDBConnection.
                connectionOK = CheckDBConnection(Me.txtSQLConn.Text, Me.txtDatabase.Text, Me.txtUsername.Text, Me.txtPassw.Text, False)

                If connectionOK = False Then Exit Sub


                ' Options are written only after a successful connection, so a failed test leaves
                ' the stored custom settings untouched.
                ConfigOpt.SetOption("SQLConnection", Me.txtSQLConn.Text)
                ConfigOpt.SetOption("Database", Me.txtDatabase.Text)
                ConfigOpt.SetOption("Username", Me.txtUsername.Text)
                ' DecryptStr in LoadClientSettings uses the same key, and the two must stay in
                ' step.
                ConfigOpt.SetOption("Passw", EncryptStr(Me.txtPassw.Text, "OM"))

                ' Resetting the baselines makes a second save without edits count as unchanged.
                txtSQLConn.Tag = txtSQLConn.Text
                txtDatabase.Tag = txtDatabase.Text
                txtUsername.Tag = txtUsername.Text
                txtPassw.Tag = txtPassw.Text
            Else
                ' The default server is not tested, so the dialog closes after the type is stored.
                connectionOK = True
            End If

            ConfigOpt.SetOption("DatabaseType", databaseType)
            ConfigOpt.Store()
            ' The model cache is cleared and the connection reopened only when the type or a
            ' custom server field actually changes.
            If cSaveResult Or oldDatabaseType <> databaseType Then
                ClearDbCompiledModelCache()
                OpenDBConnection()
                MsgBox("You will need to restart Link Server Pro Service for the changes to take effect.", MsgBoxStyle.Information, "Linkserver Promanager")
            End If

        Catch ex As Exception
            ' If the exception comes after a successful test, connectionOK is already True and the
            ' Finally block still closes the dialog with OK.
            MsgBox(ex.Message, MsgBoxStyle.Critical, Nothing)
        Finally
            btnCSSave.Enabled = True

            ' This runs on every exit path, including validation and connection failures.
            ConfigOpt.Store()
            If connectionOK = True Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Both radio handlers fire when the selection switches, and each sets the group box to the
    ''' same state.
    ''' </summary>
    Private Sub rdoCustomServer_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoCustomServer.CheckedChanged
        gbCustomServer.Enabled = rdoCustomServer.Checked

        If rdoCustomServer.Checked Then txtSQLConn.Focus()
    End Sub

    Private Sub rdoDefaultServer_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdoDefaultServer.CheckedChanged
        gbCustomServer.Enabled = Not rdoDefaultServer.Checked
    End Sub

    ''' <summary>
    ''' Reloading restores both the field values and their Tag baselines, discarding unsaved edits.
    ''' </summary>
    Private Sub btnCSReset_Click(sender As System.Object, e As System.EventArgs) Handles btnCSReset.Click
        LoadClientSettings()
    End Sub
    Private Sub lblTestConnection_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblTestConnection.LinkClicked
        ' The link is disabled while the connection attempt runs, so it cannot be clicked again
        ' mid-test.
        lblTestConnection.Enabled = False
        If ValidateDBConfig() Then CheckDBConnection(Me.txtSQLConn.Text, Me.txtDatabase.Text, Me.txtUsername.Text, Me.txtPassw.Text, True)
        lblTestConnection.Enabled = True

    End Sub
    ''' <summary>
    ''' Checks server, database and username in that order after trimming, and the first empty one
    ''' gets a message and focus. The password may be empty.
    ''' </summary>
    Private Function ValidateDBConfig() As Boolean

        If Trim(txtSQLConn.Text).Length = 0 Then
            MsgBox("SQL Server is required!")
            txtSQLConn.Focus()
        ElseIf Trim(txtDatabase.Text).Length = 0 Then
            MsgBox("Database is required!")
            txtDatabase.Focus()
        ElseIf Trim(txtUsername.Text).Length = 0 Then
            MsgBox("Username is required!")
            txtUsername.Focus()
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Uses the MySQL builder, which quotes values containing separators such as ";" rather than
    ''' letting them split the string.
    ''' </summary>
    Private Function SqlServerConnectionString(ByVal HostName As String, ByVal DataBase As String, ByVal UserName As String, ByVal PassWord As String) As String
        Dim builder As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder()
        builder.Server = HostName
        builder.Database = DataBase
        builder.UserID = UserName
        builder.Password = PassWord
        Return builder.ToString()
    End Function


    ''' <summary>
    ''' Returns True only when Open succeeds. Error messages are always shown, the success message
    ''' only on request.
    ''' </summary>
    Public Function CheckDBConnection(sqlConn As String, dbName As String, uName As String, passW As String, ByVal isShowSuccessMessage As Boolean) As Boolean

        Try
            Dim retval As Boolean, errMsg As String = String.Empty

            ' Only MySqlException is caught here; other errors reach the outer handler, which
            ' returns False.
            Try '--- Get our connection string
                Using testConnection As New MySql.Data.MySqlClient.MySqlConnection(SqlServerConnectionString(sqlConn, dbName, uName, passW))
                    ' open the connection
                    testConnection.Open()
                    ' Set only after Open returns, so any failure leaves retval False.
                    retval = True
                    testConnection.Close()
                End Using

            Catch ex As MySql.Data.MySqlClient.MySqlException
                '--- Set friendly name
                ' MySql.Data reports the server's error on the InnerException of its own.
                Select Case If(TryCast(ex.InnerException, MySql.Data.MySqlClient.MySqlException), ex).Number
                    ' MySQL error 1049 is an unknown database (1044 one the user may not open), 1045 is a login failure.
                    Case 1049, 1044
                        errMsg = "Invalid Database"
                    Case 1045
                        errMsg = "Login Failed"
                    Case Else
                        errMsg = ex.Message
                End Select
            End Try

            If retval Then
                If isShowSuccessMessage Then MsgBox("Test Connection Succeeded.", MsgBoxStyle.Information, "Linkserver Promanager")
            Else
                If Not String.IsNullOrEmpty(errMsg) Then
                    MsgBox(errMsg, MsgBoxStyle.Information, "Linkserver Promanager")
                End If
            End If
            Return retval
        Catch ex As Exception
            ' On this path the function reaches End Function without a Return, so it yields the
            ' Boolean default False.
            Dim errormsg As String = ex.Message
            If ex.InnerException IsNot Nothing Then errormsg &= vbCrLf & ex.InnerException.Message
            MsgBox(errormsg, MsgBoxStyle.Critical, "Linkserver Promanager")
        End Try

    End Function

    Private Sub LoadClientSettings()
        ' Any stored value other than "D" selects the custom server.
        If ConfigOpt.GetOption("DatabaseType", "D") = "D" Then
            rdoDefaultServer.Checked = True
            rdoCustomServer.Checked = False
        Else
            rdoDefaultServer.Checked = False
            rdoCustomServer.Checked = True
        End If

        ' Each Tag keeps the value as loaded, which is the baseline for Save's change detection.
        txtSQLConn.Text = ConfigOpt.GetOption("SQLConnection", "")
        txtSQLConn.Tag = txtSQLConn.Text
        txtDatabase.Text = ConfigOpt.GetOption("Database", "")
        txtDatabase.Tag = txtDatabase.Text
        txtUsername.Text = ConfigOpt.GetOption("Username", "")
        txtUsername.Tag = txtUsername.Text
        txtPassw.Text = DecryptStr(ConfigOpt.GetOption("Passw", ""), "OM")
        txtPassw.Tag = txtPassw.Text
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        ' Nothing is written until Save, so closing here leaves the stored options as they were.
        Me.Close()
    End Sub
End Class
