''' <summary>The program's start: login window, refused and accepted logins.</summary>
<Collection("Admin")>
Public Class StartTests
    <Fact>
    Public Sub StartsWithTheLoginWindow()
        Dim app As New Global.LinkServerProManager.My.MyApplication
        ' Calls the generated OnCreateMainForm via reflection and reads the non-public MainForm,
        ' which must be the login form.
        app.GetType().GetMethod("OnCreateMainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(app, Nothing)
        Dim mainForm = app.GetType().GetProperty("MainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(app)
        Assert.IsType(Of frmLogin)(mainForm)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedAndAdminOpensMain()
        Dim login As New frmLogin
        login.UsernameTextBox.Text = "admin"
        login.PasswordTextBox.Text = "wrong"
        ' A wrong password gives one message and leaves the default Main instance hidden.
        ' admin/admin then shows it, and it is closed so later tests find it hidden.
        Assert.Equal({"Invalid Login!"}, UI.Run(Sub() UI.Click(login, "OK_Click")))
        Assert.False(Global.LinkServerProManager.My.MyProject.Forms.Main.Visible)

        login.PasswordTextBox.Text = "admin"
        Dim messages = UI.Run(Sub() UI.Click(login, "OK_Click"))
        Assert.Empty(messages)
        Assert.True(Global.LinkServerProManager.My.MyProject.Forms.Main.Visible)
        Global.LinkServerProManager.My.MyProject.Forms.Main.Close()
    End Sub

    <Fact>
    Public Sub ViewItemsToggleBarsAndFoldersAndColumnClickSorts()
        Dim main As New Main
        UI.Run(Sub() main.Show())
        ' Hides toolbar and status bar, collapses the folder panel from the button, then reopens
        ' it from the menu item.
        main.ToolBarToolStripMenuItem.PerformClick()
        main.StatusBarToolStripMenuItem.PerformClick()
        main.FoldersToolStripButton.PerformClick()
        Assert.False(main.tStrip.Visible)
        Assert.False(main.StatusStrip.Visible)
        Assert.True(main.SplitContainer.Panel1Collapsed)
        main.FoldersToolStripMenuItem.PerformClick()
        Assert.False(main.SplitContainer.Panel1Collapsed)

        UI.Click(main, "btnServices_Click")
        main.lstView.Items.Add("b") : main.lstView.Items.Add("a")
        ' ListView.OnColumnClick is invoked via reflection to raise ColumnClick on column 0. This
        ' must sort "a" before "b" and prefix the header with "> ".
        GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main.lstView, {New ColumnClickEventArgs(0)})
        Assert.Equal("a", main.lstView.Items(0).Text)
        Assert.StartsWith("> ", main.lstView.Columns(0).Text)
        main.Close()
    End Sub

    <Fact>
    Public Sub SavedPasswordLogsInByItselfUntilCleared()
        Dim login As New frmLogin
        login.UsernameTextBox.Text = "admin"
        login.PasswordTextBox.Text = "admin"
        ' With the password saved, a new login's Load opens Main unaided. After ClearPassword,
        ' Load leaves the password blank and Main hidden.
        login.chkSavePassword.Checked = True
        UI.Run(Sub() UI.Click(login, "OK_Click"))
        Dim main = Global.LinkServerProManager.My.MyProject.Forms.Main
        main.Close()

        UI.Run(Sub() UI.Click(New frmLogin, "frmLogin_Load"))
        main = Global.LinkServerProManager.My.MyProject.Forms.Main
        Assert.True(main.Visible)
        main.ClearPasswordToolStripMenuItem.PerformClick()
        main.Close()

        login = New frmLogin
        UI.Run(Sub() UI.Click(login, "frmLogin_Load"))
        Assert.Equal("", login.PasswordTextBox.Text)
        Assert.False(Global.LinkServerProManager.My.MyProject.Forms.Main.Visible)
    End Sub
End Class
