''' <summary>
''' Exception whose message is either free text or looked up from one of the enums below.
''' </summary>
Friend Class LSProException
    Inherits Exception

    ''' <summary>
    ''' Enum for creating a user in the system
    ''' </summary>
    Public Enum CreateUserStatus
        DuplicateUserName = 1
        InvalidEmail = 2
        InvalidGroupName = 3
        ''' <summary>
        ''' Success has no message, so an exception built from it has an empty message.
        ''' </summary>
        Success = 0
    End Enum

    Public Enum ErrorCode
        InvalidAuthentication = 0
    End Enum

    Public Sub New(exceptionMessage As String)
        MyBase.New(exceptionMessage)
    End Sub

    ''' <summary>
    ''' LSProException constructor used to initialize the exception message
    ''' </summary>
    ''' <param name="errorCode">Error codes as enum constants corresponding to the exception messages</param>
    Public Sub New(errorCode As ErrorCode)
        ' The message must be computed by a shared function because the base constructor runs
        ' before any instance member is available.
        MyBase.New(GetErrorCodeException(errorCode))
    End Sub

    ''' <summary>
    ''' LSProException constructor used to initialize the exception message based on user status
    ''' </summary>
    ''' <param name="createUserStatus">User status as enum constants corresponding to the exception messages</param>
    Public Sub New(createUserStatus As CreateUserStatus)
        MyBase.New(GetUserStatusException(createUserStatus))
    End Sub


    ''' <summary>
    ''' Obtains the error code exception based on the constant values of ErrorCode
    ''' </summary>
    ''' <param name="errorCode">ErrorCode variable having fixed constant values</param>
    ''' <returns>Returns the exception message as string</returns>
    Private Shared Function GetErrorCodeException(errorCode As ErrorCode) As String
        Dim exceptionMessage As String = String.Empty
        ' Any code without a case here leaves the message empty.
        Select Case errorCode
            Case LSProException.ErrorCode.InvalidAuthentication
                exceptionMessage = "Invalid Authentication"
        End Select
        Return exceptionMessage
    End Function

    ''' <summary>
    ''' Obtains the user status based on the constant values of CreateUserStatus
    ''' </summary>
    ''' <param name="createUserStatus">CreateUserStatus variable having fixed constant values</param>
    ''' <returns>Returns the exception message as string</returns>
    Private Shared Function GetUserStatusException(createUserStatus As CreateUserStatus) As String
        Dim exceptionMessage As String = String.Empty

        ' DuplicateUserName assigns and falls through to the final return, while the others
        ' return at once; all three give the same result.
        Select Case createUserStatus
            Case LSProException.CreateUserStatus.DuplicateUserName
                exceptionMessage = "Username already exists. Please enter a different user name."
            Case LSProException.CreateUserStatus.InvalidEmail
                Return "The e-mail address provided is invalid. Please check the value and try again."
            Case LSProException.CreateUserStatus.InvalidGroupName
                Return "Invalid Group Name."
        End Select

        ' Success and any unlisted value reach here with the empty message.
        Return exceptionMessage
    End Function
End Class
