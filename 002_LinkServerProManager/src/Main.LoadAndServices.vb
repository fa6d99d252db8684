' Runs the console's main form: startup, keyboard shortcuts, status polling and Windows service
' control. On load it fills the service table m_services, opens the database connection when
' needed, checks the license, picks the first view, and starts a background thread and a timer
' that both run PipeServer. PipeServer reads a status message from a named pipe and writes it into
' the toolbar labels, using Invoke because it runs off the UI thread. lstView is shared by several
' views, and its Tag ("SERVICE", "GROUP", "USER", "LS" and others) decides what shortcuts,
' double-clicks, selection changes and refresh do. Starting and stopping a service goes through
' the sc tool, which creates or deletes the service rather than only starting or stopping it.
Imports System.ServiceProcess
Imports System.IO.MemoryMappedFiles
Imports Microsoft.Win32
Imports System.Threading

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ctrl+N creates, and Ctrl+E or Enter edits, in whichever view is visible, checking lstView
    ''' before the cluster panel. Delete removes the selection. The handlers are called with Nothing
    ''' for sender and e, so they must not read either one. Ctrl+Enter and Ctrl+Delete do nothing,
    ''' because the Control branch handles only N and E.
    ''' </summary>
    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Control Then
            Select Case e.KeyCode

                Case Keys.N
                    If lstView.Visible Then
                        ' Only the GROUP and USER views have a "new" action; in the SERVICE or LS
                        ' views Ctrl+N falls through with no effect.
                        Select Case lstView.Tag
                            Case "GROUP"
                                mnuGroupNew_Click(Nothing, Nothing)
                            Case "USER"
                                mnuUserNew_Click(Nothing, Nothing)
                        End Select
                    ElseIf pnlClusterLinkserver.Visible Then
                        mnuClusterLinkserverNew_Click(Nothing, Nothing)
                    End If

                Case Keys.E
                    If lstView.Visible Then
                        ' lstView_DoubleClick dispatches on lstView.Tag itself, so the edit action
                        ' matches the list's current content.
                        lstView_DoubleClick(Nothing, Nothing)
                    ElseIf pnlClusterLinkserver.Visible Then
                        lstvClusterLinkserver_DoubleClick(Nothing, Nothing)
                    End If
            End Select

        Else
            Select Case e.KeyCode
                Case Keys.Enter
                    If lstView.Visible Then
                        lstView_DoubleClick(Nothing, Nothing)
                    ElseIf pnlClusterLinkserver.Visible Then
                        lstvClusterLinkserver_DoubleClick(Nothing, Nothing)
                    End If

                Case Keys.Delete
                    If lstView.Visible Then
                        Select Case lstView.Tag
                            Case "GROUP"
                                mnuGroupDelete_Click(Nothing, Nothing)
                            Case "USER"
                                mnuUserDelete_Click(Nothing, Nothing)
                        End Select
                    ElseIf pnlClusterLinkserver.Visible Then
                        mnuClusterLinkserverDelete_Click(Nothing, Nothing)
                    End If
            End Select
        End If

    End Sub

#Region "Initializing Form"

    ''' <summary>
    ''' The order matters: m_services must be filled before a view is loaded, because
    ''' btnServices_Click reads it through LoadServices. _pipeThread must exist before
    ''' RefreshStatusText, which checks IsAlive on it.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmdArg As String

        ' Each m_services row holds five columns: 0 is the service name given to sc and
        ' ServiceController, 1 is the list caption, 2 is the description, 3 is the port text
        ' shown, and 4 is the executable file name, looked up beside the console's own executable.
        m_services(0, 0) = "PrineRixLS"
        m_services(0, 1) = "OM Link Server Pro"
        m_services(0, 2) = "PrineRix Link Server Pro"
        ' When the PLUGINPORTNO option is missing, the default "14220" is used, so the port column
        ' reads "TCP:14221, 14220".
        m_services(0, 3) = "TCP:14221, " & ConfigOpt.GetOption("PLUGINPORTNO", "14220")
        m_services(0, 4) = "LinkServerService.exe"


        ' PluginPhysicalPath keeps its existing value unless the app setting is present.
        If Not System.Configuration.ConfigurationSettings.AppSettings("PluginPhysicalPath") Is Nothing Then
            PluginPhysicalPath = System.Configuration.ConfigurationSettings.AppSettings("PluginPhysicalPath")
        End If

        ' The database connection is opened only when gLS is not set yet, so a form reload does
        ' not open a second connection.
        If (gLS Is Nothing) Then OpenDBConnection()

        ' The same license result chooses the starting view and decides whether the status labels
        ' are reset now.
        Dim isLicensed As Boolean = CheckVersionLicense(True)

        ' Select Case True runs the first case whose expression is True. The services view opens
        ' only when licensed and the decrypted company name is not empty; otherwise the Link
        ' Server view opens. With And, DecryptStr is evaluated even when the license check failed.
        Select Case True
            Case isLicensed And Not String.IsNullOrEmpty(DecryptStr(ConfigOpt.GetOption("CompanyName", ""), "OM"))
                btnServices_Click(Nothing, Nothing)
            Case Else
                btnLinkServer_Click(Nothing, Nothing)
        End Select

        ' MaxUsers comes from the registration ID; see GetMaxUsers.
        Call GetMaxUsers()

        '-------------------------------------------
        'create thread for named pipe server
        _pipeThread = New Thread(AddressOf PipeServer)
        ' Marked as a background thread so a pipe call still waiting does not keep the process
        ' alive after the form closes.
        _pipeThread.IsBackground = True
        _pipeThread.Start()

        ' RefreshStatusText sets the labels to "STOPPED!" until a pipe reply overwrites them, and
        ' restarts the pipe thread if the first one has already ended.
        If isLicensed Then
            RefreshStatusText()
        End If

        'set timer
        _refreshTimer = New System.Timers.Timer
        ' Start and stop shorten the interval to 10000 ms; each Elapsed puts _refreshInterval
        ' back, so the short interval lasts for one tick.
        _refreshTimer.Interval = _refreshInterval

        _refreshTimer.Enabled = True
        AddHandler _refreshTimer.Elapsed, AddressOf _refreshTimerElapsed


        ' An argument starting with "uninstall" stops the listed services and then closes the
        ' console. The services view is opened first when another view is showing (under Mono a
        ' list that was never shown reports no selected rows).
        For Each cmdArg In System.Environment.GetCommandLineArgs()
            ' StartsWith is case-sensitive and matches any argument that begins with "uninstall".
            ' The first element, the executable path, is also tested.
            If cmdArg.StartsWith("uninstall") Then
                If lstView.Tag <> "SERVICE" Then btnServices_Click(Nothing, Nothing)
                Dim item As ListViewItem
                For Each item In lstView.Items
                    ' Each row is selected and then stopped in turn, because mnuServiceStop_Click
                    ' acts on SelectedItems(0).
                    item.Selected = True
                    Call mnuServiceStop_Click(Nothing, Nothing)
                Next
                Me.Close()
            End If
        Next

        Dim pwd As String
        ' The password is read from the per-user settings under the product name, section
        ' "Screen", key "Passw". GetSetting returns "" when the key is absent, which decrypts to
        ' an empty value and disables Clear Password.
        pwd = DecryptStr(GetSetting(Application.ProductName, "Screen", "Passw", ""), "OM")

        If String.IsNullOrEmpty(pwd) Then
            ClearPasswordToolStripMenuItem.Enabled = False
        End If

        SetNewClusterUserAvailableCount()
    End Sub
    ''' <summary>
    ''' Removes the dashes from the decrypted registration ID, drops the first two characters (Mid
    ''' from position 3), and passes the rest to GetLicense. For example "AB-1234-5678" becomes
    ''' "AB12345678" and then "12345678". An empty ID leaves MaxUsers unchanged.
    ''' </summary>
    Private Sub GetMaxUsers()
        Dim Lic As KeyValidation = New KeyValidation
        Dim RegID As String = DecryptStr(ConfigOpt.GetOption("OMRegID", ""), "OM")
        If Not String.IsNullOrEmpty(RegID) Then MaxUsers = Lic.GetLicense(Mid(Replace(RegID, "-", ""), 3))
    End Sub

    Private Sub Main_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Ends the polling thread when the form closes, so it does not call Invoke on a disposed
        ' form.
        _pipeThread.Abort()
    End Sub

    ''' <summary>
    ''' Runs on a timer thread and polls synchronously there, so this poll is separate from
    ''' _pipeThread.
    ''' </summary>
    Private Sub _refreshTimerElapsed()
        _refreshTimer.Interval = _refreshInterval
        PipeServer()
    End Sub
#End Region 'Initializing Form

#Region "Named Pipe"
    ''' <summary>
    ''' Makes one request/reply call on the named pipe and updates the two status labels from the
    ''' reply. The reply must be "LinkServer status&lt;D&gt;ChatServer status": exactly two parts
    ''' are accepted, and an empty part leaves its label unchanged. Any exception is swallowed, so a
    ''' failed poll leaves the labels as they were, for example RefreshStatusText's "STOPPED!".
    ''' </summary>
    Private Sub PipeServer()
        Dim words() As String
        'Pipe name.
        Const PIPE_NAME As String = "\\.\pipe\PrineRixLS"
        ' Buffer size.
        Dim BUFSIZE As Integer = 1023
        ' Buffer for received data.
        Dim buffer(BUFSIZE) As Byte
        Dim bytes_read As Integer
        Dim retval As Integer
        Dim msg As String
        ' Zero terminate the string.
        buffer(0) = 0

        ' Use the Windows API to call the named 
        ' pipe. CallNamedPipe waits until the pipe
        ' is available and then returns it to us. 
        Try
            ' CallNamedPipe waits up to 30 * 1000 = 30000 ms for a pipe instance; a return value
            ' above zero means a reply arrived and bytes_read holds its length.
            retval = CallNamedPipe(PIPE_NAME, _
                BUFSIZE, Len(BUFSIZE), buffer(0), _
                BUFSIZE, bytes_read, 30 * 1000)

            ' Unpack the response.
            If retval > 0 Then
                ' Trims the array to the bytes actually received so the unused tail is not
                ' decoded. A zero-length reply gives an empty array, an empty msg, and an early
                ' exit.
                ReDim Preserve buffer(bytes_read - 1)
                msg = System.Text.Encoding.ASCII.GetString(buffer)
            Else
                msg = ""
            End If


            If String.IsNullOrEmpty(msg) Then
                Exit Sub
            End If

            'get status service
            '************************************
            'format of string to be <D> to seperate between services values
            'LinkServer status<D>ChatServer status
            '************************************
            Try
                ' "Running<D>Connected" splits into "Running" and "Connected". A reply without
                ' "<D>" yields one element and is ignored, as are three or more elements.
                words = Split(msg, "<D>")

                If words.Length = 2 Then

                    If words(0).Length > 0 Then
                        SetLSStatus(Me, words(0))
                    End If
                    If words(1).Length > 0 Then
                        SetCSStatus(Me, words(1))
                    End If
                End If
            Catch exp As Exception

            End Try

        Catch ex As Exception

        End Try

    End Sub

#Region "Invoke delegate to access cross-thread calls on Label object"
    ''' <summary>
    ''' When called from a non-UI thread, it calls itself again on the UI thread through the
    ''' blocking Invoke with the same arguments. On the UI thread it sets the label text and turns
    ''' it red when the text contains "Err", for example "Error: port busy".
    ''' </summary>
    Private Sub SetLSStatus(ByVal frm As Main, ByVal text As String)
        If frm.InvokeRequired Then
            Dim d As New SetTextDelegate(AddressOf SetLSStatus)
            Dim args() As Object = {frm, text}
            frm.Invoke(d, args)
        Else
            frm.tStrip.Items("ToolStripLSStatus").Text = "Link Server Status: " & text
            If InStr(text, "Err") > 0 Then
                frm.tStrip.Items("ToolStripLSStatus").ForeColor = Color.Red
            Else
                frm.tStrip.Items("ToolStripLSStatus").ForeColor = Color.Black
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same Invoke pattern as SetLSStatus for the chat server label, including the red
    ''' color for text containing "Err".
    ''' </summary>
    Private Sub SetCSStatus(ByVal frm As Main, ByVal text As String)
        If frm.InvokeRequired Then
            Dim d As New SetTextDelegate(AddressOf SetCSStatus)
            Dim args() As Object = {frm, text}
            frm.Invoke(d, args)
        Else
            frm.tStrip.Items("ToolStripCSStatus").Text = "Chat Server Connection: " & text
            If InStr(text, "Err") > 0 Then
                frm.tStrip.Items("ToolStripCSStatus").ForeColor = Color.Red
            Else
                frm.tStrip.Items("ToolStripCSStatus").ForeColor = Color.Black
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same Invoke pattern, but the license label is always red whatever the text.
    ''' </summary>
    Private Sub SetLSLicenseKeyStatus(ByVal frm As Main, ByVal text As String)
        If frm.InvokeRequired Then
            Dim d As New SetTextDelegate(AddressOf SetLSLicenseKeyStatus)
            Dim args() As Object = {frm, text}
            frm.Invoke(d, args)
        Else
            frm.tStrip.Items("ToolStripLSProStatus").Text = text
            frm.tStrip.Items("ToolStripLSProStatus").ForeColor = Color.Red
        End If
    End Sub

#End Region

#End Region 'Named Pipe

#Region "common function"

    ''' <summary>
    ''' Rebuilds lstView as the services view, with one row per m_services row. Each row's Tag is
    ''' its m_services index, which start and stop read back. With visibleListView False,
    ''' mnuServiceStop_Click can load the rows without showing the list.
    ''' </summary>
    Private Sub LoadServices(Optional ByVal visibleListView As Boolean = True)
        Dim item As ListViewItem
        Dim srv As ServiceController = Nothing
        Dim i As Integer

        If visibleListView AndAlso Not lstView.Visible Then lstView.Visible = True


        Try
            Cursor.Current = Cursors.WaitCursor
            lstView.Items.Clear()
            lstView.Columns.Clear()
            lstView.Sorting = SortOrder.None
            ' Setting Tag to "SERVICE" switches shortcuts, refresh and selection handling to the
            ' services behaviour.
            lstView.Tag = "SERVICE"
            lstView.ContextMenuStrip = cmsServices

            lstView.Columns.Add("Service Name", 150, HorizontalAlignment.Left)
            lstView.Columns.Add("Status", 70, HorizontalAlignment.Left)
            lstView.Columns.Add("Port(s)", 200, HorizontalAlignment.Left)
            lstView.Columns.Add("Description", 230, HorizontalAlignment.Left)

            ' UBound on the two-dimensional array returns the upper bound of the first dimension,
            ' so the loop runs once per service row.
            For i = 0 To UBound(m_services)
                item = lstView.Items.Add(m_services(i, 1), "SERVICE")
                item.Tag = i
                Try
                    ' A service that is not installed makes the ServiceController throw. The Catch
                    ' then shows a blank status and the stopped icon, and the blank status later
                    ' counts as stopped.
                    srv = New ServiceController(m_services(i, 0))
                    item.SubItems.Add(srv.Status.ToString)
                    ' Any state other than Running, such as Stopped, Paused or StartPending, gets
                    ' the stopped icon.
                    If srv.Status.ToString.ToUpperInvariant <> "RUNNING" Then
                        item.ImageKey = "SERVICE_S"
                    End If
                Catch
                    item.ImageKey = "SERVICE_S"
                    item.SubItems.Add("")
                End Try
                item.SubItems.Add(m_services(i, 3))
                item.SubItems.Add(m_services(i, 2))

                ' Each controller is disposed and then cleared to Nothing, so when the next
                ' constructor throws, this check does not dispose the previous row's controller a
                ' second time.
                If Not srv Is Nothing Then
                    srv.Dispose()
                End If
                srv = Nothing
            Next
            ' Selecting the first row raises ItemSelectionChanged, which enables Run or Stop from
            ' that row's status text.
            lstView.Items.Item(0).Selected = True
            dispCount()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the row count of the first visible list, checked in this order: plugin panel, lstView,
    ''' cluster list. It shows an empty string when none is visible.
    ''' </summary>
    Private Sub dispCount()
        Dim str As String

        If pnlPlugin.Visible Then
            str = lstvPlugin.Items.Count & " Records"
        ElseIf lstView.Visible Then
            str = lstView.Items.Count & " Records"
        ElseIf lstvClusterLinkserver.Visible Then
            str = lstvClusterLinkserver.Items.Count & " Records"
        Else
            str = String.Empty
        End If
        ToolStripStatusLabel.Text = str
    End Sub
    'Load Status
    Private Sub ClearStatusText()
        ToolStripLSStatus.Text = ""
        ToolStripLSStatus.ForeColor = Color.Black

        ToolStripCSStatus.Text = ""
        ToolStripCSStatus.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Resets the labels to a pessimistic state that a successful poll overwrites. A new polling
    ''' thread starts only when the old one has ended, so two polls are never running on _pipeThread
    ''' at once.
    ''' </summary>
    Private Sub RefreshStatusText()
        ClearStatusText()

        'check status
        ToolStripLSStatus.Text = "Link Server Status: STOPPED!"
        ToolStripLSStatus.ForeColor = Color.Red

        ToolStripCSStatus.Text = ""
        ToolStripCSStatus.ForeColor = Color.Black

        If Not _pipeThread.IsAlive Then
            '--------------------------------------
            'create thread for named pipe server
            _pipeThread = New Thread(AddressOf PipeServer)
            _pipeThread.IsBackground = True
            _pipeThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Stopping deletes the service and starting recreates it, so this re-registers the service
    ''' from row 0 with its current executable.
    ''' </summary>
    Private Sub RestartLSservice()
        If lstView.Items.Count = 0 Then Exit Sub
        lstView.Items(0).Selected = True
        tsbStop_Click(Nothing, Nothing)
        tsbRun_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Hides the service buttons for views that do not use them. Separator1 stays visible while the
    ''' license status label is shown.
    ''' </summary>
    Private Sub ResetTBButtons()
        tsbRun.Enabled = False
        tsbStop.Enabled = False
        tsbRun.Visible = False
        tsbStop.Visible = False
        ToolStripSeparator3.Visible = False
        If Not ToolStripLSProStatus.Visible Then
            ToolStripSeparator1.Visible = False
        End If
    End Sub

#End Region

#Region "Main Menu"

#Region "View Menu"

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ToolBarToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolBarToolStripMenuItem.Click
        ToolBarToolStripMenuItem.Checked = Not ToolBarToolStripMenuItem.Checked
        tStrip.Visible = ToolBarToolStripMenuItem.Checked
    End Sub

    Private Sub StatusBarToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatusBarToolStripMenuItem.Click
        StatusBarToolStripMenuItem.Checked = Not StatusBarToolStripMenuItem.Checked
        StatusStrip.Visible = StatusBarToolStripMenuItem.Checked
    End Sub

    ''' <summary>
    ''' Keeps the menu item and the toolbar button checked together and collapses the folder panel
    ''' when they are unchecked.
    ''' </summary>
    Private Sub ToggleFoldersVisible()
        FoldersToolStripMenuItem.Checked = Not FoldersToolStripMenuItem.Checked
        FoldersToolStripButton.Checked = FoldersToolStripMenuItem.Checked
        SplitContainer.Panel1Collapsed = Not FoldersToolStripMenuItem.Checked
    End Sub

    Private Sub FoldersToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FoldersToolStripMenuItem.Click
        ToggleFoldersVisible()
    End Sub
    Private Sub FoldersToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FoldersToolStripButton.Click
        ToggleFoldersVisible()
        ' Only the toolbar path calls Main_Resize after the panel changes.
        Main_Resize(Nothing, Nothing)
    End Sub

#End Region

#End Region

#Region "listview handles"
    'Handles sorting and general purpose functions

#Region "lstView event hanlding"

    Private Sub lstView_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles lstView.ColumnClick
        SortingListView(lstView, e)
    End Sub

    ''' <summary>
    ''' The sort direction is stored as a "&gt; " (ascending) or "&lt; " (descending) prefix in the
    ''' header text, and m_SortingColumn remembers which header has the prefix. Clicking the same
    ''' ascending column again gives descending; every other click gives ascending. For example,
    ''' clicking Status three times shows "&gt; Status", then "&lt; Status", then "&gt; Status".
    ''' </summary>
    Private Sub SortingListView(ByVal lst As ListView, ByVal e As System.Windows.Forms.ColumnClickEventArgs)
        Dim new_sorting_column As ColumnHeader =
            lst.Columns(e.Column)
        Dim sort_order As System.Windows.Forms.SortOrder

        If m_SortingColumn Is Nothing Then
            sort_order = System.Windows.Forms.SortOrder.Ascending
        Else
            If new_sorting_column.Equals(m_SortingColumn) Then
                If m_SortingColumn.Text.StartsWith("> ") Then
                    sort_order = System.Windows.Forms.SortOrder.Descending
                Else
                    sort_order = System.Windows.Forms.SortOrder.Ascending
                End If
            Else
                sort_order = System.Windows.Forms.SortOrder.Ascending
            End If

            ' Removes the two-character prefix from the previously sorted header before the new
            ' prefix is added, so only one header is marked.
            m_SortingColumn.Text = m_SortingColumn.Text.Substring(2)
        End If

        m_SortingColumn = new_sorting_column
        If sort_order = System.Windows.Forms.SortOrder.Ascending Then
            m_SortingColumn.Text = "> " & m_SortingColumn.Text
        Else
            m_SortingColumn.Text = "< " & m_SortingColumn.Text
        End If

        lst.ListViewItemSorter =
            New ListViewComparer(e.Column, sort_order)
        lst.Sort()
    End Sub

    Private Sub lstView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstView.DoubleClick
        Select Case lstView.Tag
            Case "GROUP"
                mnuGroupEdit_Click(Nothing, Nothing)
            Case "USER"
                mnuUserEdit_Click(Nothing, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Enables each view's commands from the current selection. Start and stop also call it with
    ''' Nothing arguments to refresh the buttons after a row's status text changes.
    ''' </summary>
    Private Sub lstView_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lstView.ItemSelectionChanged
        Dim IsSelected As Boolean
        Dim SelectedCount As Integer
        Dim item As ListViewItem


        SelectedCount = lstView.SelectedItems.Count

        IsSelected = (SelectedCount > 0)

        Select Case lstView.Tag
            Case "GROUP"
                mnuGroupEdit.Enabled = IsSelected
                mnuGroupDelete.Enabled = IsSelected

            Case "USER"
                mnuUserEdit.Enabled = IsSelected
                mnuUserDelete.Enabled = IsSelected

                If SelectedCount > 1 Then
                    'just one item can be edit at a time
                    mnuUserEdit.Enabled = False
                End If

                ' A single selected row with the ADMIN icon cannot be deleted.
                If IsSelected AndAlso SelectedCount = 1 Then
                    If lstView.SelectedItems(0).ImageKey = "ADMIN" Then
                        mnuUserDelete.Enabled = False
                    End If
                End If

            Case "LS"
                mnuLsEdit.Enabled = IsSelected
                mnuLsDelete.Enabled = IsSelected

            Case "SERVICE"
                If IsSelected Then
                    mnuServiceProperties.Enabled = True
                    item = lstView.SelectedItems(0)
                    ' The buttons follow the status column. A blank status, meaning no service is
                    ' registered, counts as stopped so Run is allowed. Pending states disable both
                    ' buttons.
                    Select Case item.SubItems(1).Text.ToUpperInvariant
                        Case "RUNNING"
                            tsbRun.Enabled = False
                            tsbStop.Enabled = True
                        Case "PAUSED"
                            tsbRun.Enabled = True
                            tsbStop.Enabled = True
                        Case "STOPPED", ""
                            tsbRun.Enabled = True
                            tsbStop.Enabled = False
                        Case Else
                            tsbRun.Enabled = False
                            tsbStop.Enabled = False
                    End Select
                Else
                    tsbRun.Enabled = False
                    tsbStop.Enabled = False
                    mnuServiceProperties.Enabled = False
                End If

                ' The context menu mirrors the toolbar buttons, so both paths allow the same
                ' actions.
                mnuServiceStart.Enabled = tsbRun.Enabled
                mnuServiceStop.Enabled = tsbStop.Enabled

        End Select
    End Sub
#End Region  'lstView event

#End Region  'listview handles

#Region "rightbar handles"

    Private Sub btnLinkServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLinkServer.Click
        Call resetButtons()
        lblBtnLinkServer.BorderStyle = BorderStyle.FixedSingle
        ResetTBButtons()

        Call LoadLS()

    End Sub

    ''' <summary>
    ''' Run and Stop are shown only after LoadServices has built the list. When the license status
    ''' label is hidden, separator 1 is shown instead of separator 3.
    ''' </summary>
    Private Sub btnServices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnServices.Click
        Call resetButtons()
        lblBtnServices.BorderStyle = BorderStyle.FixedSingle
        ResetTBButtons()
        Call LoadServices()
        tsbRun.Visible = True
        tsbStop.Visible = True
        ToolStripSeparator3.Visible = True
        If Not ToolStripLSProStatus.Visible Then
            ToolStripSeparator3.Visible = False
            ToolStripSeparator1.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Clears every sidebar highlight, forces single selection, and hides every view; the caller
    ''' then shows exactly one.
    ''' </summary>
    Private Sub resetButtons()
        lblBtnLinkServer.BorderStyle = BorderStyle.None
        lblBtnServices.BorderStyle = BorderStyle.None
        lblBtnGroups.BorderStyle = BorderStyle.None
        lblBtnUsers.BorderStyle = BorderStyle.None
        lblBtnPlugin.BorderStyle = BorderStyle.None
        lblBtnClusterLinkServer.BorderStyle = BorderStyle.None

        lstView.MultiSelect = False

        If lstView.Visible Then
            lstView.Visible = False
        End If

        If pnlLS.Visible Then
            pnlLS.Visible = False
        End If

        If pnlPlugin.Visible Then
            pnlPlugin.Visible = False
        End If

        If pnlCentralLog.Visible Then
            pnlCentralLog.Visible = False
        End If

        If pnlClusterLinkserver.Visible Then
            pnlClusterLinkserver.Visible = False
        End If
    End Sub

#End Region 'rightbar handles

#Region "toolbar handles"

    ''' <summary>
    ''' Reloads whatever lstView.Tag says is showing. For the cluster view the available count is
    ''' recalculated first.
    ''' </summary>
    Private Sub tsbRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbRefresh.Click
        Select Case lstView.Tag
            Case "SERVICE"
                LoadServices()
            Case "GROUP"
                LoadGroups()
            Case "USER"
                LoadUsers()
            Case "PLUGIN"
                LoadPlugin()
            Case "LS"
                LoadLS()
            Case "CLUSTERLINKSERVER"
                SetNewClusterUserAvailableCount()
                LoadClusterLinkserver()
        End Select
        RefreshStatusText()

    End Sub

#End Region 'toolbar handles

#Region "Services context menu"

    ''' <summary>
    ''' Uses the selected row's Tag as the m_services index. It checks that the executable exists
    ''' and checks the license, then creates and starts the service with sc. A failed license check
    ''' leaves through Exit Try, so tmpVar stays False and the status labels are not reset. Any
    ''' exception runs stop and delete to remove a partly created service before the error is shown.
    ''' </summary>
    Private Sub mnuServiceStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuServiceStart.Click
        Dim index As Integer
        Dim pPath As String
        Dim tmpVar As Boolean = False

        If lstView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        index = lstView.SelectedItems(0).Tag
        ' The executable is expected in the console's own folder, under the file name in column 4
        ' of m_services.
        pPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\" & m_services(index, 4)


        Try
            If Not System.IO.File.Exists(pPath) Then Throw New Exception("This application is not properly installed!" & vbCrLf & vbCrLf & _
            "The following file is missing:" & vbCrLf & pPath & vbCrLf & vbCrLf & _
            "Please reinstall!")

            'Check license
            If Not CheckVersionLicense(True) Then
                Exit Try
            End If

            tmpVar = True

            ' The row shows Running only when sc create and sc start both return exit code 0. A
            ' False result leaves the row unchanged.
            If InstallService(m_services(index, 0), m_services(index, 1), m_services(index, 2), pPath) Then
                lstView.SelectedItems(0).SubItems(1).Text = "Running"
                lstView.SelectedItems(0).ImageKey = "SERVICE"
            End If

        Catch ex As Exception
            ' Runs for every exception, including the missing-file case, so the row always ends
            ' with a blank status and can be started again.
            UninstallService(m_services(index, 0))

            lstView.SelectedItems(0).SubItems(1).Text = ""
            lstView.SelectedItems(0).ImageKey = "SERVICE_S"

            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

        Call lstView_ItemSelectionChanged(Nothing, Nothing)
        Me.Cursor = Cursors.Default

        If tmpVar Then
            RefreshStatusText()
        End If
        ' The shorter interval lasts until the next Elapsed restores _refreshInterval.
        _refreshTimer.Interval = 10000 'temporary set to 10000 until Link Server pro restart
    End Sub

    Private Sub mnuServiceStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuServiceStop.Click
        Dim index As Integer

        ' When the list holds another view, the service rows are loaded without being shown, and
        ' the first row is selected.
        If lstView.Tag <> "SERVICE" Then
            LoadServices(False)
        End If

        If lstView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        Try
            index = lstView.SelectedItems(0).Tag
            ' The service is stopped and deleted, so the row's status is set to blank, matching
            ' what LoadServices shows for a service that is not installed.
            UninstallService(m_services(index, 0))

            lstView.SelectedItems(0).SubItems(1).Text = ""
            lstView.SelectedItems(0).ImageKey = "SERVICE_S"

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Call lstView_ItemSelectionChanged(Nothing, Nothing)
        Me.Cursor = Cursors.Default

        RefreshStatusText()
        _refreshTimer.Interval = 10000 'temporary set to 10000 until Link Server pro restart
    End Sub

    ''' <summary>
    ''' Installs the service through the sc command and starts it; True when it runs.
    ''' </summary>
    Private Function InstallService(ByVal name As String, ByVal displayName As String, ByVal description As String, ByVal exePath As String) As Boolean
        ' A nonzero exit code from sc create returns False before the description or start is
        ' attempted. The exit code of the description call is ignored.
        If RunSc(String.Format("create ""{0}"" binPath= ""{1}"" DisplayName= ""{2}"" start= auto", name, exePath, displayName)) <> 0 Then Return False
        RunSc(String.Format("description ""{0}"" ""{1}""", name, description))
        Return RunSc(String.Format("start ""{0}""", name)) = 0
    End Function

    ''' <summary>
    ''' The exit codes are ignored, so for a service that is already stopped or not installed, these
    ''' calls fail without raising an error.
    ''' </summary>
    Private Sub UninstallService(ByVal name As String)
        RunSc(String.Format("stop ""{0}""", name))
        RunSc(String.Format("delete ""{0}""", name))
    End Sub

    ''' <summary>
    ''' Runs sc without a window and waits for it to exit, blocking the calling thread, and returns
    ''' sc's exit code, where 0 means success.
    ''' </summary>
    Private Function RunSc(ByVal args As String) As Integer
        Dim psi As New ProcessStartInfo("sc", args) With {.UseShellExecute = False, .CreateNoWindow = True}
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

#End Region   'Services context menu

#Region "Toolbar Button"

    Private Sub tsbRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbRun.Click
        Call mnuServiceStart_Click(Nothing, Nothing)
    End Sub

    Private Sub tsbStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbStop.Click
        Call mnuServiceStop_Click(Nothing, Nothing)
    End Sub
#End Region 'toolbar button

#Region "Help menu"
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        frmAbout.ShowDialog()
    End Sub
#End Region 'Help menu


#Region "Link Server"
    Private Sub optLSPro_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The dialog opens at the current log path when one is set, and the text box changes only when
    ''' the user confirms with OK.
    ''' </summary>
    Private Sub btnLogBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogBrowse.Click
        Dim folderdlg As FolderBrowserDialog

        folderdlg = New FolderBrowserDialog
        With folderdlg
            .RootFolder = Environment.SpecialFolder.Desktop

            If txtLogPath.Text <> "" Then
                .SelectedPath = txtLogPath.Text
            End If

            .Description = "Select the directory to write Log"
            If .ShowDialog = DialogResult.OK Then
                txtLogPath.Text = .SelectedPath
            End If
        End With
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Process.Start with a web address opens it in the system's default handler.
        System.Diagnostics.Process.Start("http://www.vendor.example/corporate-messenger.aspx")
    End Sub

#End Region 'Link Server

End Class
