''' <summary>
''' A dialog that edits which users and groups have their offline entries hidden. The caller sets
''' _HideOfflineUsers before showing it, and Load binds copies of those entries to the grid and
''' draws each row's icon. Once _WindowLoaded is set, ticking the "All" row's checkbox spreads its
''' value to every row. OK rebuilds the list from the grid rows, replaces _HideOfflineUsers with it
''' and returns DialogResult.OK, so the caller should read the list back only after OK.
''' </summary>
Public Class frmHideOfflineUsers

    ''' <summary>
    ''' Stays False while the grid is being bound, so the cell handlers ignore events raised during
    ''' loading.
    ''' </summary>
    Public _WindowLoaded As Boolean

    ''' <summary>
    ''' These values are column indexes and must match the designer's column order. OK_Button_Click
    ''' reads the cells through them, so moving a column without updating this enum would mix up the
    ''' fields.
    ''' </summary>
    Public Enum GridColHideOfflineUsers
        HideOffline = 0
        Image = 1
        Name = 2
        IsGroup = 3
        IsFeMale = 4
        ID = 5
    End Enum

    ''' <summary>
    ''' Holds the caller's input and is replaced by a new list only on OK. It must be set before
    ''' Load, since the Select call would fail on Nothing.
    ''' </summary>
    Public _HideOfflineUsers As List(Of HideOfflineUsers)
    Public Sub LoadHideOfflineUsersList()
        Me.Cursor = Cursors.WaitCursor

        ' Unbinding first lets the grid rebuild its rows from the new copies.
        HideOfflineUsersList.DataSource = Nothing
        ' Only the designer columns are kept, filled through their DataPropertyName. The grid edits
        ' copies, so Cancel leaves the given list as it was.
        HideOfflineUsersList.AutoGenerateColumns = False
        HideOfflineUsersList.DataSource = _HideOfflineUsers.Select(Function(h) New HideOfflineUsers With {.ID = h.ID, .Name = h.Name, .HideOffline = h.HideOffline, .IsFemale = h.IsFemale, .IsGroup = h.IsGroup}).ToList()
        ' Mono raises no RowsAdded for bound rows, so the icons are drawn here once.
        HideOfflineUsersList_RowsAdded(Nothing, Nothing)
        _WindowLoaded = True
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Rows are read back in grid order. An empty cell gives 0 through CInt and False through
        ' CBool.
        Dim HideOff As New List(Of HideOfflineUsers)
        Me.Cursor = Cursors.WaitCursor
        For Each c As DataGridViewRow In HideOfflineUsersList.Rows
            HideOff.Add(New HideOfflineUsers With {.ID = CInt(c.Cells(GridColHideOfflineUsers.ID).Value), _
                                                   .Name = CStr(c.Cells(GridColHideOfflineUsers.Name).Value), _
                                                   .IsGroup = CBool(c.Cells(GridColHideOfflineUsers.IsGroup).Value), _
                                                   .HideOffline = CBool(c.Cells(GridColHideOfflineUsers.HideOffline).Value), _
                                                   .IsFemale = CBool(c.Cells(GridColHideOfflineUsers.IsFeMale).Value)})

        Next
        _HideOfflineUsers = HideOff
        Me.Cursor = Cursors.Default
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub HideOfflineUsersList_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles HideOfflineUsersList.CellContentClick
        If _WindowLoaded Then
            Dim dr As DataGridViewRow = HideOfflineUsersList.Rows(e.RowIndex)
            If dr.Cells(GridColHideOfflineUsers.Name).Value = "All" Then
                ' Moving focus off the grid ends the checkbox edit, so CellValueChanged can see
                ' the new "All" value.
                OK_Button.Focus()
            End If
        End If
    End Sub

    Private Sub HideOfflineUsersList_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles HideOfflineUsersList.CellValueChanged
        If _WindowLoaded Then
            Dim dr As DataGridViewRow = HideOfflineUsersList.Rows(e.RowIndex)
            If dr.Cells(GridColHideOfflineUsers.Name).Value = "All" Then
                ' Every row, including "All" itself, takes the value of the "All" checkbox. Only
                ' changed cells are set: Mono raises CellValueChanged on every set, which would
                ' re-enter here without end.
                Dim _hide As Boolean = CBool(dr.Cells(GridColHideOfflineUsers.HideOffline).Value)
                For Each wk As DataGridViewRow In HideOfflineUsersList.Rows
                    ' For example, if "All" becomes True and the other rows are False and True,
                    ' only the first of those rows is set.
                    If CBool(wk.Cells(GridColHideOfflineUsers.HideOffline).Value) <> _hide Then wk.Cells(GridColHideOfflineUsers.HideOffline).Value = _hide
                Next
            End If
        End If

    End Sub

    Private Sub HideOfflineUsersList_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles HideOfflineUsersList.RowsAdded
        ' Every row is redrawn rather than just the added ones, because the call from
        ' LoadHideOfflineUsersList passes Nothing for e. A group takes the group icon whatever its
        ' IsFemale value is.
        For Each dr As DataGridViewRow In HideOfflineUsersList.Rows
            If CBool(dr.Cells(GridColHideOfflineUsers.IsGroup).Value) Then
                dr.Cells(GridColHideOfflineUsers.Image).Value = My.Resources.group
            Else
                If CBool(dr.Cells(GridColHideOfflineUsers.IsFeMale).Value) Then
                    dr.Cells(GridColHideOfflineUsers.Image).Value = My.Resources.female
                Else
                    dr.Cells(GridColHideOfflineUsers.Image).Value = My.Resources.male
                End If
            End If
        Next
    End Sub

    Private Sub frmHideOfflineUsers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadHideOfflineUsersList()
    End Sub

End Class
