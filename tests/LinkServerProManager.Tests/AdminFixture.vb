Imports System.IO

''' <summary>
''' Set-up shared by the admin program's tests: ls.cfg beside the program chooses the custom
''' server "C" with the test database OMLs_admin_test (made anew), as frmDatabaseSettings stores it.
''' </summary>
Public Class AdminFixture
    Public Shared ReadOnly ProgramFolder As String = Path.GetDirectoryName(Application.ExecutablePath)

    Public Sub New()
        Using c As New OM.OMLSEntities(OM.SqlServerConnectionString("localhost", "OMLs_admin_test", "om", "DB_PASSWORD"))
            c.Database.Delete()
        End Using
        File.Delete(Path.Combine(ProgramFolder, "ls.cfg"))
        ConfigOpt.Initialize(Path.Combine(ProgramFolder, "ls.cfg"))
        ConfigOpt.SetOption("DatabaseType", "C")
        ConfigOpt.SetOption("SQLConnection", "localhost")
        ConfigOpt.SetOption("Database", "OMLs_admin_test")
        ConfigOpt.SetOption("Username", "om")
        ConfigOpt.SetOption("Passw", EncryptStr("DB_PASSWORD", "OM"))
        ConfigOpt.Store()
        OpenDBConnection()
    End Sub
End Class

<CollectionDefinition("Admin")>
Public Class AdminCollection
    Implements ICollectionFixture(Of AdminFixture)
End Class

''' <summary>
''' Answers the program's modal windows while an action runs: message boxes are recorded and
''' answered with their first button (OK / Yes); other dialogs go to onDialog, which fills and
''' closes them.
''' </summary>
Public Module UI
    Public Function Run(ByVal action As Action, Optional ByVal onDialog As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim seen As New List(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Modal OrElse seen.Contains(f) OrElse Not f.Visible Then Continue For
                                       seen.Add(f)
                                       Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       If text IsNot Nothing Then
                                           messages.Add(CStr(text.GetValue(f)))
                                           f.DialogResult = If(CStr(f.GetType().GetField("msgbox_buttons", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f).ToString()).StartsWith("Yes"), DialogResult.Yes, DialogResult.OK)
                                       ElseIf onDialog IsNot Nothing Then
                                           onDialog(f)
                                       Else
                                           f.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return messages
    End Function

    ''' <summary>Calls a form's own (private) event handler, as a click would.</summary>
    Public Sub Click(ByVal target As Object, ByVal handler As String)
        target.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(target, {Nothing, EventArgs.Empty})
    End Sub
End Module
