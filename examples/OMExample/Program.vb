' What a caller of the OM library does: validate the administrator, make a group and a user, list the users, then
' log the user in through the link server (the stand-in stubs/LinkServerService must be running), send a message,
' list who is online and log out. The database is the one of ls.cfg in the current directory (built-in "D" if none).
Module Program
    Sub Main()
        Dim stamp = Now.ToString("MMddHHmmss")
        Dim admin = LSPro.ValidateUser("admin", "admin")
        Console.WriteLine("ValidateUser admin: {0}, {1}, group {2}", admin.Status, admin.DisplayName, admin.GroupName)

        Dim groupName = "Sales" & stamp
        LSPro.CreateGroup(admin.AccessToken, groupName, FilterGroupType.None, Nothing)
        Console.WriteLine("CreateGroup: {0}", groupName)

        Dim ann = LSPro.CreateUser(admin.AccessToken, "ann" & stamp, "secret", "ann@example.com", False, groupName, "Ann " & stamp, Gender.Female, "555-0100")
        Console.WriteLine("CreateUser: {0}", ann.UserName)

        For Each u In LSPro.GetAllUsers(admin.AccessToken)
            Console.WriteLine("GetAllUsers: {0} ({1}, {2})", u.DisplayName, u.UserName, u.GroupName)
        Next

        Dim login = LSPro.Login(ann.UserName, "secret")
        Console.WriteLine("Login {0}: {1}, {2}, group {3}", ann.UserName, login.Status, login.DisplayName, login.GroupName)

        Console.WriteLine("SendMessage chat to admin: {0}", LSPro.SendMessage(login.AccessToken, Commands.LS_MODE.Chat, admin.UserKey, "Hello from Ann"))
        Console.WriteLine("SendMessage status busy: {0}", LSPro.SendMessage(login.AccessToken, Commands.LS_MODE.ChangeStatus, "busy"))

        For Each u In LSPro.GetOnlineUsers(login.AccessToken)
            Console.WriteLine("GetOnlineUsers: {0} ({1}) {2}", u.DisplayName, u.GroupName, u.UserStatus)
        Next

        Console.WriteLine("Logout: {0}", LSPro.Logout(login.AccessToken))
    End Sub
End Module
