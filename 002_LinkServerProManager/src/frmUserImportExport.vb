Imports System.DirectoryServices
Imports System.Text
Imports OM.OMLSDB.DTO
Imports System.IO

''' <summary>
''' Runs a modal wizard that exports the application's users to CSV, or imports users from a CSV
''' file or an Active Directory search. Me.Tag holds the current WizardEnum step. btnNext_Click
''' first loads the step's data (the CSV table or the directory results), then ChangeNextSection
''' switches panels and turns that data into the shared _ImportUsers list shown in the grid.
''' btnImport_Click writes the checked rows through gLS: it adds new logins, overwrites or skips
''' existing ones, creates missing groups and counts each outcome in the three counter fields.
''' Export and the sample-template download each write a CSV beside the executable, then copy it to
''' a path picked in a save dialog, while a progress bar is shown, stepped and hidden around each
''' long loop.
''' </summary>
Public Class frmUserImportExport
    ''' <summary>
    ''' Tallies from the last ImportUsers() run; it resets them at its start, and btnImport_Click
    ''' reads them into the success labels.
    ''' </summary>
    Private _newUsers As Integer
    Private _overwrittedUsers As Integer
    Private _skippedUsers As Integer
    ''' <summary>
    ''' Select-all box drawn over the grid's first header cell; ResetHeaderCheckBoxLocation
    ''' dereferences it, so it must exist before the grid first paints.
    ''' </summary>
    Private HeaderCheckBox As CheckBox = Nothing
    Private Delegate Sub HeaderCheckBoxMouseClick()
    Public Enum WizardEnum
        Main = 0
        Export = 1
        ActiveDirectoryImport = 2
        UsersList = 3
        Done = 4
    End Enum
    ''' <summary>
    ''' Filled by LoadImportUsersFromCSV when Next is clicked, then read by ImportUsers(DataTable)
    ''' inside ChangeNextSection.
    ''' </summary>
    Private _CSVDataTable As DataTable
    ''' <summary>
    ''' Results of the last successful directory search; kept until the list step reads them and
    ''' disposed before the next search replaces them.
    ''' </summary>
    Private _ADResultCollection As SearchResultCollection
    ''' <summary>
    ''' Candidate users bound to the grid; either ImportUsers overload rebuilds it, and importing
    ''' filters it by IsSelect.
    ''' </summary>
    Private _ImportUsers As New List(Of ImportUser)
    ''' <summary>
    ''' Set by Show_Dialog; a successful directory search copies the working host name into this
    ''' form's txtLDAPHostName.
    ''' </summary>
    Private _parent As Main
    ''' <summary>
    ''' Keeps the caller so LoadActiveDirectoryUsers can push the host name back to it, then shows
    ''' this form modally with the caller as owner.
    ''' </summary>
    Public Function Show_Dialog(ByVal parent As Main) As DialogResult
        _parent = parent
        Return Me.ShowDialog(_parent)
    End Function

    Private Sub frmUserImportExport_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The stored option may hold several hosts separated by semicolons; only the first is
        ' prefilled, e.g. "dc1.corp.local;dc2.corp.local" gives "dc1.corp.local".
        txtLDAPHostName.Text = ConfigOpt.GetOption("LDAPHOSTNAME", "")
        If Not String.IsNullOrEmpty(txtLDAPHostName.Text) Then
            txtLDAPHostName.Text = Split(txtLDAPHostName.Text, ";")(0).Trim()
        End If
        ' Must run before the grid paints, because the CellPainting handler repositions
        ' HeaderCheckBox and would fail while it is still Nothing.
        AddHeaderCheckBox()
        ResetPanel()
        ShowMainSection()
    End Sub
#Region "Wizard Controls"
    Private Sub ShowMainSection()
        pnlMain.Visible = True
        btnNext.Enabled = True
        ' The step is kept in Tag; ChangeNextSection, ChangePrevSection and btnNext_Click branch
        ' on it through CInt.
        Me.Tag = WizardEnum.Main
    End Sub

    ''' <summary>
    ''' Hides every panel and action button and disables navigation, so each Show method turns on
    ''' only what its step needs; it never sets btnPrev.Visible back after the success sections hide
    ''' it.
    ''' </summary>
    Private Sub ResetPanel()
        pnlMain.Visible = False
        pnlImportSuccess.Visible = False
        pnlExportSuccess.Visible = False
        pnlADImportMain.Visible = False
        pnlACDirectoryUserList.Visible = False
        btnPrev.Enabled = False
        btnNext.Enabled = False
        btnNext.Visible = True
        btnExport.Visible = False
        btnImport.Visible = False
        btnDone.Visible = False
    End Sub

    Private Sub ShowADImportSection()
        pnlADImportMain.Visible = True
        btnPrev.Enabled = True
        btnNext.Visible = True
        btnNext.Enabled = True
        btnImport.Visible = False
        txtLDAPHostName.Focus()
        Me.Tag = WizardEnum.ActiveDirectoryImport
    End Sub

    ''' <summary>
    ''' On the list step, Next is hidden and Import becomes the forward action.
    ''' </summary>
    Private Sub ShowImportUsersList()
        pnlACDirectoryUserList.Visible = True
        btnPrev.Enabled = True
        btnNext.Visible = False
        btnNext.Enabled = False
        btnImport.Visible = True
        btnImport.Enabled = True
        Me.Tag = WizardEnum.UsersList
    End Sub

    ''' <summary>
    ''' Final step after a successful import; only Done remains, and it closes the form with
    ''' DialogResult.OK.
    ''' </summary>
    Private Sub ShowImportSuccessSection()
        ResetPanel()
        pnlImportSuccess.Visible = True
        btnPrev.Visible = False
        btnNext.Visible = False
        btnExport.Visible = False
        btnImport.Visible = False
        btnDone.Visible = True
        Me.Tag = WizardEnum.Done
    End Sub
    Private Sub ShowExportSuccessSection()
        ResetPanel()
        pnlExportSuccess.Visible = True
        btnPrev.Visible = False
        btnNext.Visible = False
        btnExport.Visible = False
        btnImport.Visible = False
        btnDone.Visible = True
        Me.Tag = WizardEnum.Done
    End Sub
    ' Changes the current section to the next screen.
    Private Sub ChangeNextSection()
        ' The Main branch depends on the checked radio; for a CSV import, btnNext_Click has
        ' already parsed the file, so _CSVDataTable is ready here.
        Select Case CInt(Me.Tag)
            Case WizardEnum.Main
                If rdoUserExport.Checked Then
                    ' Export has no intermediate panel; it runs at once, and on success jumps
                    ' straight to the export success section.
                    btnExport_Click(Nothing, Nothing)
                ElseIf rdoADUserImport.Checked Then
                    ResetPanel()
                    ShowADImportSection()
                ElseIf rdoUserImport.Checked Then
                    ResetPanel()
                    ShowImportUsersList()
                    ' The list panel is shown before it is filled, so the grid is visible while
                    ' the progress bar steps.
                    ImportUsers(_CSVDataTable)
                End If
            ' Reached only after LoadActiveDirectoryUsers succeeded in btnNext_Click, so
            ' _ADResultCollection holds results.
            Case WizardEnum.ActiveDirectoryImport
                ResetPanel()
                ShowImportUsersList()
                ImportUsers(_ADResultCollection)
        End Select
    End Sub

    ' Changes the current section to the previous screen.
    Private Sub ChangePrevSection()
        ResetPanel()
        ' From the list, Back returns to the step that produced it: the directory settings for an
        ' AD import, or the main choice for a CSV import.
        Select Case CInt(Me.Tag)
            Case WizardEnum.Export, WizardEnum.ActiveDirectoryImport
                ShowMainSection()
            Case WizardEnum.UsersList
                If rdoADUserImport.Checked Then
                    ShowADImportSection()
                ElseIf rdoUserImport.Checked Then
                    ShowMainSection()
                End If
        End Select
    End Sub


#End Region

#Region "Download Sample CSV file"
    Private Sub lnkDownloadTemplate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDownloadTemplate.LinkClicked
        DownloadSampleTemplate()
    End Sub


    Private Function DownloadSampleTemplate() As Boolean
        Try
            ' Two anonymous-type rows whose property names match the column names that
            ' ImportUsers(DataTable) recognises.
            Dim KeyList(1) As Object
            KeyList(0) = New With {.DisplayName = "John", .GroupName = "Administrator", .Gender = "M", .LoginName = "admin", .Password = "admin", .Role = "A", .Email = "admin@company.example", .Phone = "000000000001"}
            KeyList(1) = New With {.DisplayName = "Sam", .GroupName = "Accounts", .Gender = "M", .LoginName = "sam", .Password = "1234", .Role = "U", .Email = "sam@company.example", .Phone = "000000000002"}

            ' A fixed file beside the executable is rebuilt each time; SaveFile then copies it to
            ' the location the user picks.
            Dim targetFile As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "UserTemplate.csv")
            If (File.Exists(targetFile)) Then
                File.Delete(targetFile)
            End If

            ShowProgress(KeyList.Count())
            Dim csvSupport As New CSVImportExport()
            ' Each ExportProgress event steps the bar, which ShowProgress sized to the row count.
            AddHandler csvSupport.ExportProgress, AddressOf UpdateProgress

            Using sw As StreamWriter = New StreamWriter(targetFile)
                sw.Write(csvSupport.CsvFromDatatable(KeyList))
            End Using

            HideProgress()
            Me.SaveFile(targetFile)
            Return True
        Catch ex As Exception
            MsgBox("DownloadSampleTemplate: " + ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
        End Try
    End Function

    ''' <summary>
    ''' Copies an already written file to a path picked in a save dialog. The source text is read
    ''' before the target is opened, so picking the source path itself still works. destFile
    ''' receives the chosen path; Cancel returns False and leaves destFile unchanged.
    ''' </summary>
    Private Function SaveFile(fileName As String, Optional ByRef destFile As String = "") As Boolean
        Dim fd = New SaveFileDialog()

        With fd
            .AddExtension = True
            .CheckPathExists = True
            .ValidateNames = True
            .ShowHelp = True
            .DefaultExt = "csv"
            .FileName = fileName
            .Filter = "CSV files(*.csv)|*.csv"
            If .ShowDialog() = DialogResult.OK Then
                Dim strField As String = My.Computer.FileSystem.ReadAllText(fileName)
                destFile = .FileName
                Using sw As New StreamWriter(.FileName)
                    sw.Write(strField)
                End Using
                Return True
            Else
                Return False
            End If
        End With
    End Function
#End Region

#Region "Next & Prev button event"
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        ' Disabled so a double click cannot start a second load; the Finally block enables it
        ' again even when a Return below exits early or an error is shown.
        btnNext.Enabled = False
        Try
            Select Case CInt(Me.Tag)
                Case WizardEnum.ActiveDirectoryImport
                    ' A failed directory search keeps the wizard on the same step;
                    ' LoadActiveDirectoryUsers has already reported why.
                    If LoadActiveDirectoryUsers() = False Then Return
                Case WizardEnum.Main
                    ' Only the CSV import needs loading here; export and the AD choice go straight
                    ' to ChangeNextSection.
                    If rdoUserImport.Checked Then
                        If LoadImportUsersFromCSV() = False Then Return
                    End If
            End Select

            ChangeNextSection()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
        Finally
            btnNext.Enabled = True
        End Try

    End Sub

    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrev.Click
        ChangePrevSection()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click
        ' Done is visible only on the success sections, so OK tells the caller that an import or
        ' export finished.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region


#Region "Export Users"
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' ExportUsers fills this ByRef variable with the saved path; the link label shows it so
        ' the file can be opened from the success section.
        Dim exportFilePath As String = String.Empty
        btnExport.Enabled = False
        lnkExportFile.Text = String.Empty
        If ExportUsers(exportFilePath) Then
            lnkExportFile.Text = exportFilePath
            btnExport.Enabled = True
            ShowExportSuccessSection()
        End If
    End Sub

    Private Function ExportUsers(ByRef exportFilePath As String) As Boolean
        Try
            ' The rows come from gLS as plain objects and are handed unchanged to
            ' CsvFromDatatable.
            Dim exUsers As Object() = gLS.GetExportUserList()
            If exUsers.Count() <= 0 Then
                MsgBox("No Users to export!")
                Return False
            End If

            ShowProgress(exUsers.Count())

            ' The name is "LSproUsers_" plus an eight-digit year-month-day stamp, so a second
            ' export on the same day replaces the earlier temp file.
            Dim fileName As String = String.Format("LSproUsers_{0}", Now.ToString("yyyyMMdd"))
            Dim exportDirectory As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Temp")
            fileName = Path.Combine(exportDirectory, String.Format("{0}.csv", fileName))

            If Not Directory.Exists(exportDirectory) Then Directory.CreateDirectory(exportDirectory)
            If File.Exists(fileName) Then File.Delete(fileName)

            Dim csvSupport As New CSVImportExport()
            AddHandler csvSupport.ExportProgress, AddressOf UpdateProgress

            Using sw As StreamWriter = New StreamWriter(fileName)
                sw.Write(csvSupport.CsvFromDatatable(exUsers))
            End Using

            HideProgress()
            ' The result follows the save dialog: True only when the user confirmed a target; the
            ' temp copy stays in the Temp folder either way.
            Return SaveFile(fileName, exportFilePath)
        Catch ex As Exception
            MsgBox("ExportUsers: " + ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
        End Try
    End Function

#End Region

#Region "Import Users"
    Private Sub btnImportBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportBrowse.Click
        Dim openFileDialog As New OpenFileDialog
        With openFileDialog
            .Filter = "CSV files(*.csv)|*.csv"
            If .ShowDialog() = DialogResult.OK Then
                txtImportPath.Text = .FileName
            End If
        End With
    End Sub

    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim recordSelected As Integer = 0
        ' Counts the rows whose grid checkbox set IsSelect; an empty list also gives zero and the
        ' same message.
        If _ImportUsers.Count > 0 Then
            recordSelected = _ImportUsers.Where(Function(u) u.IsSelect = True).Count()
        End If

        If recordSelected = 0 Then
            MsgBox("Select any one user", MsgBoxStyle.Critical, "Linkserver Promanager")
            Exit Sub
        End If
        btnImport.Enabled = False
        ' ImportUsers returns False after any row validation error or unexpected exception; the
        ' success section is then skipped and Import is enabled again for another try.
        If ImportUsers() Then
            ShowImportSuccessSection()
            lblNewUsers.Text = _newUsers
            ' The second count follows the overwrite choice, matching the counter that ImportUsers
            ' increments for existing logins.
            If rdoOverwrite.Checked Then
                lblProcessUser.Text = "Updated Users:"
                lblProcessUserCount.Text = _overwrittedUsers
            Else
                lblProcessUser.Text = "Skipped Users:"
                lblProcessUserCount.Text = _skippedUsers
            End If

        End If
        btnImport.Enabled = True
    End Sub

    Private Function LoadImportUsersFromCSV() As Boolean
        ' Cleared first so a failed load cannot leave the previous file's table for
        ' ChangeNextSection.
        _CSVDataTable = Nothing
        If String.IsNullOrEmpty(txtImportPath.Text.Trim()) Then
            MsgBox("CSV file is required", MsgBoxStyle.Critical, "Linkserver Promanager")
            Return False
        End If
        Try
            Dim csvSupport As New CSVImportExport()
            _CSVDataTable = csvSupport.CsvToDataTable(txtImportPath.Text)
            ' A Nothing table counts as failure, and so does any exception, which also clears the
            ' path box and returns the default False.
            Return _CSVDataTable IsNot Nothing
        Catch ex As Exception
            txtImportPath.Text = String.Empty
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
        End Try
    End Function

    ''' <summary>
    ''' Builds a password with RandomKeyGenerator limited to lowercase letters and digits; used when
    ''' a CSV row has no password and for every directory user.
    ''' </summary>
    Private Function RandomPassword() As String
        Dim sPassword As String = String.Empty
        Dim passwordLen As Integer = 20
        Dim kg As RandomKeyGenerator = New RandomKeyGenerator
        kg.KeyLetters = "abcdefghijklmnopqrstuvwxyz"
        kg.KeyNumbers = "0123456789"
        kg.KeyChars = 6
        For i As Integer = 1 To passwordLen
            sPassword = kg.Generate
        Next
        Return sPassword
    End Function


    ''' <summary>
    ''' Treats a value as already hashed when splitting on "-" gives exactly 16 parts, i.e. it has
    ''' 15 dashes; a letters-and-digits password from RandomPassword has no dash, splits into 1 part
    ''' and so gets hashed.
    ''' </summary>
    Private Function CheckMD5HashPassword(ByVal password As String) As Boolean
        Dim hashPassword As String() = Split(password, "-")
        If hashPassword.Length = 16 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function ImportUsers() As Boolean
        Dim sbMessage As New StringBuilder()
        Try
            ' The counters restart on each run, so the success labels reflect only this import.
            _newUsers = 0
            _overwrittedUsers = 0
            _skippedUsers = 0
            ' Works on a snapshot of the checked rows; the bar's maximum equals their count.
            Dim ImportSelectedUsers As List(Of ImportUser) = _ImportUsers.Where(Function(u) u.IsSelect = True).ToList
            ShowProgress(ImportSelectedUsers.Count)
            For Each _user In ImportSelectedUsers
                Try
                    Dim user As New OM.OMLSDB.DTO.User
                    ' Logins are cut to 100 characters before the lookup, so two logins that
                    ' differ only after that point refer to the same account.
                    user.LoginName = Strings.Left(_user.LoginName, 100)
                    If gLS.CheckUserNameExists(user.LoginName) Then
                        ' For an existing login the stored record is loaded, so any field this
                        ' loop does not set keeps its stored value when overwritten.
                        user = gLS.GetUser(user.LoginName)
                    End If

                    '  this in condition under try catch line of execution so we can track user what user line has error.
                    If String.IsNullOrEmpty(user.LoginName) Then Continue For
                    ' Every imported or overwritten user is made active.
                    user.Active = True
                    user.DisplayName = Strings.Left(_user.DisplayName, 50)
                    If String.IsNullOrEmpty(user.DisplayName) Then user.DisplayName = user.LoginName
                    user.GroupName = _user.GroupName
                    user.Gender = IIf(String.IsNullOrEmpty(_user.Gender), "M", _user.Gender)
                    user.Email = _user.Email
                    ' Only "M" is kept; any other value, including the "A" in the sample template,
                    ' is stored as "U".
                    If _user.Role = "M" Then
                        user.Role = "M"
                    Else
                        user.Role = "U"
                    End If
                    user.IsActiveDirectoryUser = _user.IsActiveDirectoryUser
                    ' The generated password is written back to the ImportUser, so it is the value
                    ' checked and hashed below.
                    If String.IsNullOrEmpty(_user.Password) Then _user.Password = RandomPassword()

                    ' Values that pass CheckMD5HashPassword are stored unchanged; every other
                    ' value goes through gLS.Md5AddSecret.
                    If CheckMD5HashPassword(_user.Password) Then
                        user.Password = _user.Password
                    Else
                        user.Password = gLS.Md5AddSecret(_user.Password)
                    End If

                    ' The single phone value from the CSV or the directory fills both phone
                    ' fields.
                    user.MobilePhone = _user.Phone
                    user.BusinessPhone = _user.Phone
                    ' An empty group name leaves GroupId untouched: unset for a new user, the
                    ' stored value for an existing one.
                    If Not String.IsNullOrEmpty(_user.GroupName) Then

                        Dim dtoGroup As OM.OMLSDB.DTO.Group = gLS.GetGroup(_user.GroupName)
                        If dtoGroup IsNot Nothing Then
                            user.GroupId = dtoGroup.GroupID
                        Else
                            ' A missing group is created with ID 0 and its name cut to 100
                            ' characters, and the user gets the ID that AddGroup returns.
                            dtoGroup = New Group
                            dtoGroup.GroupID = 0
                            dtoGroup.GroupName = Strings.Left(_user.GroupName, 100)
                            user.GroupId = gLS.AddGroup(dtoGroup)
                        End If
                    End If

                    ' Existence is checked again after the group step; a new login gets a creation
                    ' time and counts as new, and an existing one is updated or skipped according
                    ' to the overwrite option.
                    If Not gLS.CheckUserNameExists(user.LoginName) Then
                        user.CreatedDate = Now()
                        gLS.AddUser(user)
                        _newUsers = _newUsers + 1
                    Else
                        If rdoOverwrite.Checked Then
                            gLS.UpdateUser(user, True)
                            _overwrittedUsers = _overwrittedUsers + 1
                        Else
                            _skippedUsers = _skippedUsers + 1
                        End If
                    End If

                    UpdateProgress()
                Catch e As Data.Entity.Validation.DbEntityValidationException
                    sbMessage.AppendFormat("Username: {0}{1}", _user.LoginName, vbNewLine)
                    sbMessage.AppendFormat("Displayname: {0}{1}", _user.DisplayName, vbNewLine)
                    For Each ex In e.EntityValidationErrors
                        sbMessage.AppendFormat("Entity of type ""{0}"" in state ""{1}"" has the following validation errors: {2}", ex.Entry.Entity.GetType().Name, ex.Entry.State, vbNewLine)
                        For Each vErr In ex.ValidationErrors
                            sbMessage.AppendFormat("- Property: ""{0}"", Error: ""{1}"" {2}", vErr.PropertyName, vErr.ErrorMessage, vbNewLine)
                        Next
                    Next
                    sbMessage.Append(vbNewLine).Append(vbNewLine)
                End Try
            Next

            HideProgress()
            ' If any row failed validation, all collected messages appear in one box and the
            ' function returns False, so the success section is skipped even though the other rows
            ' were processed.
            If sbMessage.Length > 0 Then
                MsgBox(sbMessage.ToString(), MsgBoxStyle.Critical, "Linkserver Promanager")
                Exit Function
            End If

            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
        End Try
    End Function

    ''' <summary>
    ''' Sizes the bar to maxVal steps of 1; UpdateProgress then moves it forward once per processed
    ''' item.
    ''' </summary>
    Private Sub ShowProgress(ByVal maxVal As Integer)
        ProgressBar1.Visible = True
        ProgressBar1.Maximum = maxVal
        ProgressBar1.Step = 1
    End Sub
    Private Sub HideProgress()
        ' The value is reset so the next ShowProgress starts from an empty bar.
        ProgressBar1.Value = 0
        ProgressBar1.Visible = False
    End Sub

    Private Sub UpdateProgress()
        ' Lets the form repaint and handle input during long synchronous loops before the bar
        ' advances.
        Application.DoEvents()
        ProgressBar1.PerformStep()
    End Sub

    ''' <summary>
    ''' Checks the host and credential inputs, then tries a series of directory paths until one
    ''' search succeeds. It returns True and stores the host only when results were fetched; a logon
    ''' failure stops all further attempts at once.
    ''' </summary>
    Private Function LoadActiveDirectoryUsers() As Boolean
        Dim LDAPHostName As String = txtLDAPHostName.Text.Trim()
        Dim GetUsers As Boolean = False
        Dim msg As String = String.Empty
        Dim ldapPath As String = String.Empty
        Dim bLogonFailure As Boolean = False
        ' Earlier results are released before a new search, so each Next click keeps only one
        ' collection.
        If _ADResultCollection IsNot Nothing Then _ADResultCollection.Dispose()
        _ADResultCollection = Nothing

        Try

            ' The grid is emptied so rows from an earlier search are not shown while this one
            ' runs.
            ClearUserList()
            ' With the specified-account option, both login and password must be non-blank;
            ' otherwise the entry is created without explicit credentials.
            Dim isSpecifiedAccount As Boolean = rdoADSpecifiedAccount.Checked, valid As Boolean = True

            If String.IsNullOrEmpty(LDAPHostName) Then
                MsgBox("LDAP Host Name is required", MsgBoxStyle.Critical, "Linkserver Promanager")
                Return False
            Else
                If isSpecifiedAccount Then
                    Dim strErrMsg As String = String.Empty

                    If String.IsNullOrEmpty(txtADLoginID.Text.Trim()) Then
                        valid = False
                        strErrMsg += "Login ID is required" + Environment.NewLine
                        txtADLoginID.Focus()
                    End If
                    If String.IsNullOrEmpty(txtADPassword.Text.Trim()) Then
                        valid = False
                        strErrMsg += "Password is required" + Environment.NewLine
                        ' Focus goes to the login box when it can take focus, and to the password
                        ' box otherwise.
                        If Not txtADLoginID.Focus() Then
                            txtADPassword.Focus()
                        End If
                    End If
                    If (Not valid) Then
                        MsgBox(strErrMsg, MsgBoxStyle.Critical, "Linkserver Promanager")
                        Return False
                    End If
                End If
            End If

            ' The dot-separated parts of the host name feed both the DN built below and the
            ' candidate paths.
            Dim sDomain As String() = Split(LDAPHostName, ".")
            Dim sDomainDN As String = String.Empty
            Dim substrcnt As Integer = 0
            ' The first pass uses the LDAP scheme and the second the GC scheme; each tries the
            ' same set of paths.
            For icnt As Integer = 1 To 2
                If icnt = 1 Then
                    ldapPath = "LDAP"
                Else
                    ldapPath = "GC"
                End If
                ' substr runs from -2 to the last part index. For -2, -1 and 0 the DN uses every
                ' part, and larger values drop leading parts: "dc1.corp.local" gives
                ' "DC=dc1,DC=corp,DC=local", then "DC=corp,DC=local" at 1 and "DC=local" at 2.
                For substr As Integer = -2 To sDomain.Length - 1
                    substrcnt = 0
                    sDomainDN = String.Empty
                    For Each dcStr In sDomain
                        If substrcnt >= substr Then
                            ' The last part is found by comparing text, and it gets no trailing
                            ' comma.
                            If sDomain(sDomain.Length - 1).Equals(dcStr) Then
                                sDomainDN &= "DC=" & dcStr
                            Else
                                sDomainDN &= "DC=" & dcStr & ","
                            End If
                        End If
                        substrcnt += 1
                    Next


                    ' For each DN, i = 1 targets the base path and i = 2 its cn=Users container.
                    For i As Integer = 1 To 2
                        ldapPath = IIf(icnt = 1, "LDAP", "GC")
                        Select Case substr
                            Case -2
                                If i = 1 Then
                                    ldapPath = String.Format("{0}://{1}", ldapPath, LDAPHostName)
                                Else
                                    ldapPath = String.Format("{0}://{1}/cn=Users", ldapPath, LDAPHostName)
                                End If
                            Case -1
                                If i = 1 Then
                                    ldapPath = String.Format("{0}://{1}", ldapPath, sDomainDN)
                                Else
                                    ldapPath = String.Format("{0}://cn=Users,{1}", ldapPath, sDomainDN)
                                End If
                            Case Else
                                If i = 1 Then
                                    ldapPath = String.Format("{0}://{1}/{2}", ldapPath, LDAPHostName, sDomainDN)
                                Else
                                    ldapPath = String.Format("{0}://{1}/cn=Users,{2}", ldapPath, LDAPHostName, sDomainDN)
                                End If
                        End Select

                        Dim entry As DirectoryEntry = Nothing
                        If isSpecifiedAccount Then
                            entry = New DirectoryEntry(ldapPath, txtADLoginID.Text, txtADPassword.Text)
                        Else
                            entry = New DirectoryEntry(ldapPath)
                        End If

                        ' Searches the whole subtree, follows all referrals and limits results to
                        ' person user objects with a further userAccountControl condition; only
                        ' the listed attributes are requested.
                        Dim mySearcher As New DirectorySearcher(entry)
                        mySearcher.SearchScope = SearchScope.Subtree
                        mySearcher.ReferralChasing = ReferralChasingOption.All
                        mySearcher.Filter = "(&(objectClass=user)(objectCategory=person)(!(userAccountControl:1.2.840.113556.1.4.803:=2)))"
                        mySearcher.PropertiesToLoad.Add("samaccountname")
                        mySearcher.PropertiesToLoad.Add("displayname")
                        mySearcher.PropertiesToLoad.Add("department")
                        mySearcher.PropertiesToLoad.Add("mail")
                        mySearcher.PropertiesToLoad.Add("mobile")
                        mySearcher.PropertiesToLoad.Add("telephonenumber")
                        mySearcher.PropertiesToLoad.Add("gender")

                        Try

                            ' The first path whose FindAll succeeds ends every loop, and its
                            ' results stay in _ADResultCollection for the list step.
                            _ADResultCollection = mySearcher.FindAll()

                            msg = String.Empty
                            GetUsers = True
                            Exit For
                        Catch ex As Exception
                            ' A failed path has its searcher and entry disposed, and the next path
                            ' is tried; only error text containing "Logon failure:" stops the
                            ' search, since every path uses the same credentials.
                            msg = ex.Message
                            mySearcher.Dispose()
                            entry.Dispose()
                            If InStr(msg, "Logon failure:") > 0 Then
                                bLogonFailure = True
                                Exit For
                            End If
                        End Try
                    Next
                    If GetUsers = True Then Exit For
                    If bLogonFailure = True Then Exit For
                Next
                If GetUsers = True Then Exit For
                ' A logon failure jumps past the catch straight to errorlabel, where the stored
                ' message is shown.
                If bLogonFailure = True Then GoTo errorlabel
            Next

        Catch ex As Exception
            ' Unexpected errors are logged to file with the path being tried, then shown.
            Func.AppendFile(String.Format("*** Error in LoadActiveDirectoryUsers: {0} - {1}", ldapPath, ex.Message))
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Linkserver Promanager")
        End Try

errorlabel:

        ' Success stores this single host as LDAPHOSTNAME, replacing any semicolon list, and
        ' copies it to the parent form; otherwise the last recorded path error, if any, is shown
        ' and False is returned.
        If GetUsers Then
            ConfigOpt.SetOption("LDAPHOSTNAME", LDAPHostName)
            ConfigOpt.Store()
            If _parent IsNot Nothing Then
                _parent.txtLDAPHostName.Text = LDAPHostName
            End If
            Return True
        Else
            If Not String.IsNullOrEmpty(msg) Then
                MsgBox(msg, MsgBoxStyle.Critical, "Linkserver Promanager")
            End If

            Return False
        End If

    End Function

#End Region

#Region "Show ADUserList"
    Private Sub ClearUserList()
        dgvADUsersList.DataSource = Nothing
    End Sub

    Private Sub SetUserList()
        dgvADUsersList.AutoGenerateColumns = False
        ' The designer's columns are used instead of generated ones, and the rows are shown sorted
        ' by login name.
        dgvADUsersList.DataSource = _ImportUsers.OrderBy(Function(u) u.LoginName).ToList()
    End Sub

    ''' <summary>
    ''' Builds one candidate per directory result and skips entries without a samaccountname. Role
    ''' is always "U", Gender defaults to "M", Phone falls back from telephonenumber to mobile, the
    ''' department becomes the group name, and a random password is assigned because directory
    ''' passwords are not read.
    ''' </summary>
    Private Function ImportUsers(ByVal oResults As DirectoryServices.SearchResultCollection) As Boolean
        _ImportUsers.Clear()
        ClearUserList()
        ShowProgress(oResults.Count)
        ' DoEvents lets the list panel that was just shown paint before the loop over the results
        ' starts.
        Application.DoEvents()
        For Each oResult As SearchResult In oResults
            Dim oUser As New ImportUser
            oUser.LoginName = oResult.GetDirectoryEntry.Properties("samaccountname").Value
            If String.IsNullOrEmpty(oUser.LoginName) Then
                Continue For
            End If
            oUser.DisplayName = oResult.GetDirectoryEntry.Properties("displayname").Value
            oUser.Email = oResult.GetDirectoryEntry.Properties("mail").Value
            oUser.Gender = oResult.GetDirectoryEntry.Properties("gender").Value
            If String.IsNullOrEmpty(oUser.Gender) Then oUser.Gender = "M"
            oUser.Role = "U"
            oUser.Phone = oResult.GetDirectoryEntry.Properties("telephonenumber").Value
            If String.IsNullOrEmpty(oUser.Phone) Then oUser.Phone = oResult.GetDirectoryEntry.Properties("mobile").Value
            oUser.GroupName = oResult.GetDirectoryEntry.Properties("department").Value
            oUser.IsActiveDirectoryUser = True
            oUser.Password = RandomPassword()

            If String.IsNullOrEmpty(oUser.DisplayName) Then oUser.DisplayName = oUser.LoginName

            _ImportUsers.Add(oUser)
            UpdateProgress()
            Application.DoEvents()
        Next
        HideProgress()
        SetUserList()
        Return True
    End Function

    ''' <summary>
    ''' Maps CSV columns to ImportUser fields by lower-cased header name, so "LoginName" and
    ''' "LOGINNAME" both fill LoginName; unknown columns are ignored, and missing ones leave the
    ''' field empty for the defaults applied in ImportUsers().
    ''' </summary>
    Private Function ImportUsers(ByVal dt As DataTable) As Boolean
        _ImportUsers.Clear()
        ClearUserList()
        ShowProgress(dt.Rows.Count)
        For Each dr As DataRow In dt.Rows
            Dim oUser As New ImportUser
            For Each dc As DataColumn In dt.Columns()
                Select Case dc.ColumnName.ToLower()
                    Case "displayname"
                        oUser.DisplayName = Convert.ToString(dr(dc.ColumnName))
                    Case "groupname"
                        oUser.GroupName = Convert.ToString(dr(dc.ColumnName))
                    Case "gender"
                        oUser.Gender = Convert.ToString(dr(dc.ColumnName))
                    Case "loginname"
                        oUser.LoginName = Convert.ToString(dr(dc.ColumnName))
                    Case "password"
                        oUser.Password = Convert.ToString(dr(dc.ColumnName))
                    Case "email"
                        oUser.Email = Convert.ToString(dr(dc.ColumnName))
                    Case "role"
                        oUser.Role = Convert.ToString(dr(dc.ColumnName))
                    Case "phone"
                        oUser.Phone = Convert.ToString(dr(dc.ColumnName))
                End Select
            Next
            ' Rows without a login are dropped but still step the bar, so it always reaches the
            ' row count.
            If Not String.IsNullOrEmpty(oUser.LoginName) Then
                If String.IsNullOrEmpty(oUser.DisplayName) Then
                    oUser.DisplayName = oUser.LoginName
                End If
                _ImportUsers.Add(oUser)
            End If
            UpdateProgress()
        Next
        HideProgress()
        SetUserList()
        Return True
    End Function

    Private Sub rdoADSpecifiedAccount_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoADSpecifiedAccount.CheckedChanged
        ' The credential boxes are usable only with the specified-account option, matching the
        ' checks in LoadActiveDirectoryUsers.
        txtADLoginID.Enabled = rdoADSpecifiedAccount.Checked
        txtADPassword.Enabled = rdoADSpecifiedAccount.Checked
    End Sub

    Private Sub dgvADUsersList_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvADUsersList.CellPainting
        ' Painting the first column's header cell (row -1, column 0) triggers the realignment, so
        ' the select-all box follows column resizing and scrolling.
        If e.RowIndex = -1 AndAlso e.ColumnIndex = 0 Then ResetHeaderCheckBoxLocation(e.ColumnIndex, e.RowIndex)
    End Sub

    Private Sub ResetHeaderCheckBoxLocation(ByVal ColumnIndex As Integer, ByVal RowIndex As Integer)
        Dim oRectangle As Rectangle = dgvADUsersList.GetCellDisplayRectangle(ColumnIndex, RowIndex, True)
        Dim oPoint As New Point
        ' Centres the box in the header cell, shifted by one pixel; for a cell at X 0 and 40 wide,
        ' (40 - 15) / 2 + 1 = 13.5, which CInt rounds to 14.
        oPoint.X = CInt(oRectangle.Location.X + (oRectangle.Width - HeaderCheckBox.Width) / 2 + 1)
        oPoint.Y = CInt(oRectangle.Location.Y + (oRectangle.Height - HeaderCheckBox.Height) / 2 + 1)
        HeaderCheckBox.Location = oPoint
    End Sub

    ''' <summary>
    ''' The box is a 15 by 15 child control of the grid, so it moves with the grid and sits over the
    ''' header cell that CellPainting tracks.
    ''' </summary>
    Private Sub AddHeaderCheckBox()
        HeaderCheckBox = New CheckBox
        HeaderCheckBox.Size = New Size(15, 15)
        AddHandler HeaderCheckBox.Click, AddressOf HeaderCheckBox_MouseClick
        dgvADUsersList.Controls.Add(HeaderCheckBox)
    End Sub

    Private Sub HeaderCheckBox_MouseClick(ByVal sender As Object, ByVal e As EventArgs)
        HeaderCheckBoxClick(CType(sender, CheckBox))
    End Sub

    ''' <summary>
    ''' Copies the header box's state into every row's dcSelect cell; RefreshEdit makes a cell that
    ''' is being edited show the new value.
    ''' </summary>
    Private Sub HeaderCheckBoxClick(ByVal HCheckBox As CheckBox)
        For Each Row As DataGridViewRow In dgvADUsersList.Rows
            CType(Row.Cells("dcSelect"), DataGridViewCheckBoxCell).Value = HCheckBox.Checked
        Next
        dgvADUsersList.RefreshEdit()
    End Sub

#End Region

#Region "Choose Import Users from"
    Private Sub rdoUserImport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoUserImport.CheckedChanged
        txtImportPath.Enabled = rdoUserImport.Checked
        btnImportBrowse.Enabled = rdoUserImport.Checked
    End Sub
#End Region

#Region "Open Export file location"
    Private Sub lnkExportFile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkExportFile.LinkClicked
        ' Opens the exported file with the shell's default handler for its type.
        Process.Start(lnkExportFile.Text)
    End Sub
#End Region

End Class
