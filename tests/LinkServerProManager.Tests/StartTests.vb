''' <summary>The program's start: login window, refused and accepted logins.</summary>
<Collection("Admin")>
Public Class StartTests
    <Fact>
    Public Sub StartsWithTheLoginWindow()
        Dim app As New Global.LinkServerProManager.My.MyApplication
        app.GetType().GetMethod("OnCreateMainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(app, Nothing)
        Dim mainForm = app.GetType().GetProperty("MainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(app)
        Assert.IsType(Of frmLogin)(mainForm)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedAndAdminOpensMain()
        Dim login As New frmLogin
        login.UsernameTextBox.Text = "admin"
        login.PasswordTextBox.Text = "wrong"
        Assert.Equal({"Invalid Login!"}, UI.Run(Sub() UI.Click(login, "OK_Click")))
        Assert.False(Global.LinkServerProManager.My.MyProject.Forms.Main.Visible)

        login.PasswordTextBox.Text = "admin"
        Dim messages = UI.Run(Sub() UI.Click(login, "OK_Click"))
        Assert.Empty(messages)
        Assert.True(Global.LinkServerProManager.My.MyProject.Forms.Main.Visible)
        Global.LinkServerProManager.My.MyProject.Forms.Main.Close()
    End Sub
End Class
