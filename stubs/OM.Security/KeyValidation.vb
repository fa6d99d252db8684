' Stand-in for the licence key validation library (OM.Security): it accepts no key, ever.
Public Class KeyValidation
    Public Function IsRegistrationValid(ByVal companyName As String, ByVal regId As String) As Boolean
        Return False
    End Function

    Public Function GetLicense(ByVal regId As String) As Integer
        Return 0
    End Function
End Class

Public Class LSProKeyValidation
    Public Function IsRegistrationValid(ByVal companyName As String, ByVal regId As String) As Boolean
        Return False
    End Function
End Class
