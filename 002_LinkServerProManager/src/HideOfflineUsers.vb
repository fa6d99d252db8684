''' <summary>
''' Holds display flags for one user or group entry, such as hiding it while offline; the defaults
''' are zero, empty text and false.
''' </summary>
Public Class HideOfflineUsers
    Public Property ID As Integer
    Public Property Name As String
    Public Property HideOffline As Boolean
    Public Property IsFemale As Boolean
    Public Property IsGroup As Boolean

    Public Sub New()
        ID = 0
        Name = String.Empty
        HideOffline = False
        IsFemale = False
        IsGroup = False
    End Sub
End Class
