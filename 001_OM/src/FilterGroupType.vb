''' <summary>
''' FilterGroupType enum.
''' </summary>
Public Enum FilterGroupType
    ''' <summary>
    ''' GrandGroup is zero, so an unset value means GrandGroup, not None.
    ''' </summary>
    GrandGroup
    DeniedGroup
    None
End Enum
