''' <summary>
''' LoginStatus enum.
''' </summary>
Public Enum LoginStatus
    ''' <summary>
    ''' Success is zero, so an unset LoginStatus reads as Success.
    ''' </summary>
    Success
    InvalidLogin
End Enum
