''' <summary>
''' Gender enum.
''' </summary>
Public Enum Gender
    ''' <summary>
    ''' Male is zero, so an unset Gender reads as Male.
    ''' </summary>
    Male
    Female
End Enum
