''' <summary>
''' Carries one user record for CSV import and export; CsvFromDatatable writes every public
''' property, including Password and both flags, as its own column.
''' </summary>
Public Class ImportUser 'Class Import/Export User from CSV file
    Public Property LoginName As String
    Public Property DisplayName As String
    Public Property GroupName As String
    Public Property Email As String
    Public Property Phone As String
    Public Property Gender As String
    Public Property Password As String
    Public Property Role As String
    Public Property IsSelect As Boolean
    Public Property IsActiveDirectoryUser As Boolean
    ''' <summary>
    ''' Phone is not set here and stays Nothing, which export writes as an empty field.
    ''' </summary>
    Public Sub New()
        LoginName = String.Empty
        DisplayName = String.Empty
        GroupName = String.Empty
        Email = String.Empty
        Gender = String.Empty
        Password = String.Empty
        Role = String.Empty
        IsSelect = False
        IsActiveDirectoryUser = False
    End Sub

End Class
