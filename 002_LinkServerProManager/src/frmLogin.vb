''' <summary>
''' Login form that, on load, reads the config file next to the executable, opens the database
''' connection and restores the saved username and, if chosen, the saved password from the user's
''' settings. A restored non-empty password triggers the OK handler at once, so login can happen
''' without user input. The OK handler stores the entered choices, validates them, and either opens
''' Main and closes itself or asks the user to try again. Errors in both paths are logged through
''' Func.AppendFile and shown in a message box.
''' </summary>
Public Class frmLogin
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Try
            ' Settings are saved before validation, so a failed login still remembers the username
            ' and checkbox state.
            SaveSetting(Application.ProductName, "Screen", "Login", UsernameTextBox.Text)
            SaveSetting(Application.ProductName, "Screen", "SavePassw", CStr(chkSavePassword.Checked))

            If chkSavePassword.Checked Then
                SaveSetting(Application.ProductName, "Screen", "Passw", modSettingEnc.EncryptStr(PasswordTextBox.Text, "OM"))
            End If

            If gLS.ValidateAdminLogin(UsernameTextBox.Text, PasswordTextBox.Text) Then
                My.Forms.Main.Show()
                Me.Close()
            Else
                MsgBox("Invalid Login!")
                UsernameTextBox.Focus()
            End If

        Catch ex As Exception
            Func.AppendFile("*** Error in OK_Click: " + ex.Message)
            If ex.StackTrace IsNot Nothing Then
                Func.AppendFile(ex.StackTrace.ToString())
            End If
            If ex.InnerException IsNot Nothing Then
                MsgBox(String.Format("{0}{1}{2}", ex.Message, vbNewLine, ex.InnerException))
            Else
                MsgBox(ex.Message)
            End If
        End Try
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ConfigOpt.Initialize(IO.Path.GetDirectoryName(Application.ExecutablePath) + "\ls.cfg")
            OpenDBConnection()

            UsernameTextBox.Text = GetSetting(Application.ProductName, "Screen", "Login", "").ToString
            ' CStr(True) stores "True", which CBool reads back; the "False" default leaves the box
            ' unchecked when nothing is stored yet.
            chkSavePassword.Checked = CBool(GetSetting(Application.ProductName, "Screen", "SavePassw", "False"))
            If chkSavePassword.Checked Then
                PasswordTextBox.Text = modSettingEnc.DecryptStr(GetSetting(Application.ProductName, "Screen", "Passw", ""), "OM")
                If Not String.IsNullOrEmpty(PasswordTextBox.Text) Then
                    ' Passing Nothing works because the handler never reads sender or e.
                    OK_Click(Nothing, Nothing)
                End If
            End If

        Catch ex As Exception
            Func.AppendFile("*** Error in frmLogin_Load: " + ex.Message)
            If ex.StackTrace IsNot Nothing Then
                Func.AppendFile(ex.StackTrace.ToString())
            End If

            MsgBox(ex.Message)
        End Try
    End Sub
End Class
