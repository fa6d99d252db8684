''' <summary>
''' ProviderEnum enum.
''' </summary>
Friend Enum ProviderEnum As Integer
    ''' <summary>
    ''' Numbering starts at 1, so a default zero matches no member.
    ''' </summary>
    SqlServer = 1
    SqlCE = 2
End Enum
