Imports System.IO

''' <summary>Tools > Central Log, and the CSV parts of Tools > User Import Export.</summary>
<Collection("Admin")>
Public Class CentralLogImportExportTests
    ''' <summary>
    ''' Each test gets its own folder, because xUnit builds a new instance of the class for each
    ''' test; the GUID in the name keeps runs from sharing files.
    ''' </summary>
    Private ReadOnly _dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cl9_" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>Answers the save dialog (Mono shows it as a modal form): file name, then Save.</summary>
    Private Shared Function SaveAs(file As String) As Action(Of Form)
        ' The whole control tree is searched because the name box and the Save button can sit
        ' inside panels. The first combo box whose text ends in ".csv" is taken to be the file
        ' name box, and its text is replaced before Save is pressed.
        Return Sub(f)
                   Descendants(f).OfType(Of ComboBox).First(Function(c) c.Text.EndsWith(".csv")).Text = file
                   Descendants(f).OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Returns every direct child first and then, child by child, each child's own descendants. For
    ''' example, form → panel → combo gives [panel, combo]. A control with no children gives an
    ''' empty list, which ends the recursion.
    ''' </summary>
    Private Shared Function Descendants(c As Control) As List(Of Control)
        Dim list = c.Controls.Cast(Of Control).ToList()
        Return list.Concat(list.SelectMany(AddressOf Descendants)).ToList()
    End Function

    ''' <summary>
    ''' Shown modelessly, so handlers can be invoked directly and controls read while the form stays
    ''' open.
    ''' </summary>
    Private Shared Function Wizard() As frmUserImportExport
        Wizard = New frmUserImportExport
        Wizard.Show()
    End Function

    ''' <summary>The wizard after Next on "Import users from CSV" with this file.</summary>
    Private Shared Function OpenCsv(csv As String, ParamArray messages As String()) As frmUserImportExport
        Dim f = Wizard()
        f.rdoUserImport.Checked = True
        f.txtImportPath.Text = csv
        ' The messages must match exactly and in order, so passing none asserts that Next raised
        ' no message box at all.
        Assert.Equal(messages, UI.Run(Sub() UI.Click(f, "btnNext_Click")))
        Return f
    End Function

    <Fact>
    Public Sub CentralLogShowsTheUsersDaysInRange()
        ' day(n) creates and returns the folder named yyyyMMdd for today plus n days; for example,
        ' n = -1 gives yesterday's folder.
        Dim day = Function(n As Integer) Directory.CreateDirectory(Path.Combine(_dir, Today.AddDays(n).ToString("yyyyMMdd"))).FullName
        File.WriteAllLines(Path.Combine(day(0), "admin.csv"), {"10:00:00,bob,admin,later"})
        ' The "# log" line is expected to be skipped. The quoted "Hi, Bob" is expected to stay one
        ' message despite its comma. bob.csv and the file two days back must not appear.
        File.WriteAllLines(Path.Combine(day(-1), "admin.csv"), {"# log", "09:00:00,admin,bob,""Hi, Bob""", "09:00:05,bob,admin,Hello", "09:01:00,admin,carol,Lunch?"})
        File.WriteAllLines(Path.Combine(day(-1), "bob.csv"), {"09:00:00,bob,carol,not admin's"})
        File.WriteAllLines(Path.Combine(day(-2), "admin.csv"), {"08:00:00,admin,bob,too old"})
        Dim m As New Main
        ' Showing Main runs under UI.Run so that any window it opens on start is answered instead
        ' of blocking.
        UI.Run(Sub() m.Show())
        ConfigOpt.SetOption("ChatLogPath", _dir)
        UI.Click(m, "CentralLogToolStripMenuItem_Click")
        ' SelectedValue takes the login, while Text shows the display name.
        m.cboCLUser.SelectedValue = "admin"
        Assert.Equal("Administrator", m.cboCLUser.Text)
        m.dtpCLFrom.Value = Today.AddDays(-1)
        m.dtpCLTo.Value = Today
        UI.Click(m, "btnCLGo_Click")
        Dim rows = m.dgvCentralLog.Rows.Cast(Of DataGridViewRow).ToList()
        ' Each day in range is expected to give a header row, "MMM dd, yyyy" followed by three
        ' empty cells, and then that day's lines in file order, oldest day first.
        Assert.Equal({Today.AddDays(-1).ToString("MMM dd, yyyy") & "|||", "09:00:00|admin|bob|Hi, Bob", "09:00:05|bob|admin|Hello", "09:01:00|admin|carol|Lunch?", Today.ToString("MMM dd, yyyy") & "|||", "10:00:00|bob|admin|later"},
                     rows.Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
        ' "0" is the Name of an unset colour. Header rows are yellow, and only the admin-to-carol
        ' line is grey.
        Assert.Equal({"Yellow", "0", "0", "LightGray", "Yellow", "0"}, rows.Select(Function(r) r.DefaultCellStyle.BackColor.Name))
        Assert.True(rows(4).DefaultCellStyle.Font.Bold)
        Assert.False(m.lblCLFailure.Visible)

        ' No day folder exists from five to three days back, so the grid must be empty and the
        ' failure label shown.
        m.dtpCLFrom.Value = Today.AddDays(-5)
        m.dtpCLTo.Value = Today.AddDays(-3)
        UI.Click(m, "btnCLGo_Click")
        Assert.Equal(0, m.dgvCentralLog.Rows.Count)
        Assert.True(m.lblCLFailure.Visible)
        m.Close()
    End Sub

    <Fact>
    Public Sub TemplateIsSavedWhereTheDialogSays()
        Dim target = Path.Combine(_dir, "tpl.csv")
        Dim f = Wizard()
        ' The link handler is invoked through reflection with both arguments Nothing. The save
        ' dialog it opens is answered with SaveAs, and no message box may appear.
        Assert.Empty(UI.Run(Sub() f.GetType().GetMethod("lnkDownloadTemplate_LinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, Nothing}), SaveAs(target)))
        Assert.Equal({"""DisplayName"",""GroupName"",""Gender"",""LoginName"",""Password"",""Role"",""Email"",""Phone""",
                      """John"",""Administrator"",""M"",""admin"",""admin"",""A"",""admin@company.example"",""000000000001""",
                      """Sam"",""Accounts"",""M"",""sam"",""1234"",""U"",""sam@company.example"",""000000000002"""}, File.ReadAllLines(target))
        f.Close()
    End Sub

    <Fact>
    Public Sub ImportMatchesColumnsByNameAndKeepsOrHashesPasswords()
        ' An empty path is rejected before any file access; Call lets the result of the New
        ' expression be discarded.
        Assert.Equal({"File is required!"}, UI.Run(Sub() Call New CSVImportExport().CsvToDataTable("")))
        OpenCsv(Path.Combine(_dir, "none.csv"), "File not exists!").Close()
        Dim md5 = gLS.Md5AddSecret("kept")
        Dim csv = Path.Combine(_dir, "imp.csv")
        ' The header uses other cases and another order, and omits some columns. The row with no
        ' login is expected to be dropped. csv9b's empty display name falls back to its login, and
        ' csv9c's empty group becomes Others.
        File.WriteAllLines(csv, {"PASSWORD,loginname,GroupName,displayName", "secret,csv9a,csv9 grp,Ann", md5 & ",csv9b,csv9 grp,", "x,,csv9 grp,Nobody", ",csv9c,,Carl"})
        Dim f = OpenCsv(csv)
        Dim users = CType(f.dgvADUsersList.DataSource, List(Of ImportUser))
        Assert.Equal({"csv9a Ann", "csv9b csv9b", "csv9c Carl"}, users.Select(Function(u) u.LoginName & " " & u.DisplayName))
        ' The list loads with nothing ticked, so Import without a selection only warns.
        Assert.Equal({"Select any one user"}, UI.Run(Sub() UI.Click(f, "btnImport_Click")))

        ' IsSelect is set on the bound ImportUser objects, which the grid reads as its selection.
        users.ForEach(Sub(u) u.IsSelect = True)
        Assert.Empty(UI.Run(Sub() UI.Click(f, "btnImport_Click")))
        Assert.Equal("3", f.lblNewUsers.Text)
        ' A plain password is hashed on import, while a value that is already a hash is stored
        ' unchanged.
        Assert.Equal({gLS.Md5AddSecret("secret"), md5}, {gLS.GetUser("csv9a").Password, gLS.GetUser("csv9b").Password})
        ' An empty password gets a generated value of 16 parts joined by "-".
        Assert.Equal(16, gLS.GetUser("csv9c").Password.Split("-"c).Length)
        Assert.Equal({"csv9 grp", "csv9 grp", "Others"}, {"csv9a", "csv9b", "csv9c"}.Select(Function(l) gLS.GetUser(l).GroupName))
        f.Close()
    End Sub

    <Fact>
    Public Sub ExportedUsersImportBackSkippedOrOverwritten()
        ' No group and no email are given, so the export is expected to show Others and an empty
        ' field.
        gLS.AddUser(New OM.OMLSDB.DTO.User With {.LoginName = "csv9r", .DisplayName = "Rita", .Password = gLS.Md5AddSecret("pw"), .Gender = "F", .Role = "U", .MobilePhone = "555"})
        Dim target = Path.Combine(_dir, "exp.csv")
        Dim f = Wizard()
        f.rdoUserExport.Checked = True
        Assert.Empty(UI.Run(Sub() UI.Click(f, "btnNext_Click"), SaveAs(target)))
        Assert.Equal(target, f.lnkExportFile.Text)
        f.Close()
        Dim lines = File.ReadAllLines(target)
        ' The export uses its own column order, and the password goes out as the stored hash.
        Assert.Equal("""LoginName"",""DisplayName"",""GroupName"",""Email"",""Phone"",""Gender"",""Password"",""Role""", lines(0))
        Assert.Equal(gLS.GetExportUserList().Length + 1, lines.Length)
        Assert.Contains("""csv9r"",""Rita"",""Others"","""",""555"",""F"",""" & gLS.Md5AddSecret("pw") & """,""U""", lines)
        ' Only the display name changes in the file, so that the two import modes can be told
        ' apart.
        File.WriteAllLines(target, lines.Select(Function(l) l.Replace("""Rita""", """Rita R""")))

        ' Skip has to run before overwrite: run the other way round, the skip pass would already
        ' find "Rita R".
        For Each overwrite In {False, True}
            Dim g = OpenCsv(target)
            g.rdoOverwrite.Checked = overwrite
            CType(g.dgvADUsersList.DataSource, List(Of ImportUser)).Single(Function(u) u.LoginName = "csv9r").IsSelect = True
            Assert.Empty(UI.Run(Sub() UI.Click(g, "btnImport_Click")))
            Assert.Equal({"0", If(overwrite, "Updated Users:", "Skipped Users:"), "1"}, {g.lblNewUsers.Text, g.lblProcessUser.Text, g.lblProcessUserCount.Text})
            ' In both modes the password stays the same, because the file carries the stored hash
            ' and hashes are kept as is on import.
            Assert.Equal({If(overwrite, "Rita R", "Rita"), gLS.Md5AddSecret("pw")}, {gLS.GetUser("csv9r").DisplayName, gLS.GetUser("csv9r").Password})
            g.Close()
        Next
    End Sub
End Class
