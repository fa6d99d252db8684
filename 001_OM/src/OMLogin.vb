Imports System.Runtime.Serialization
Public Class OMLogin

    Private _status As LoginStatus
    Private _accessToken As String = String.Empty
    Private _displayName As String = String.Empty
    Private _userKey As String = String.Empty
    Private _groupName As String = String.Empty
    Private _gender As Gender

    ''' <summary>
    ''' Snapshots the Status of the 
    ''' Login Request 
    ''' on Completion of the request
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property Status As LoginStatus
        Get
            Return _status
        End Get
    End Property

    ''' <summary>
    ''' Passed if the request is successfully processed 
    ''' by the Server. On Logout / Session Timeout the client 
    ''' must take back the AccessToken so that it can use it in 
    ''' Login again to avoid SPAM.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property AccessToken As String
        Get
            Return _accessToken
        End Get
    End Property

    ''' <summary>
    ''' Display Name of Logged In User.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property DisplayName As String
        Get
            Return _displayName
        End Get
    End Property

    ''' <summary>
    ''' UserKey of Logged In User.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property UserKey As String
        Get
            Return _userKey
        End Get
    End Property

    ''' <summary>
    ''' Group Display Text for Login User
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property GroupName As String
        Get
            If String.IsNullOrEmpty(_groupName) Then
                Return "Others"
            Else
                Return _groupName
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gender of the LoggedIn User.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property Gender As Gender
        Get
            Return _gender
        End Get
    End Property

    Friend Sub New()

        _status = LoginStatus.InvalidLogin
    End Sub
    Friend Sub New(ByVal status As LoginStatus, ByVal accessToken As String, ByVal displayName As String, ByVal userKey As String, ByVal groupName As String, ByVal gender As Gender)
        _status = status
        _accessToken = accessToken
        _displayName = displayName
        _userKey = userKey
        _groupName = groupName
        _gender = gender
    End Sub

End Class

<DataContract()> _
Public Class Group

#Region "Class Members & Properties"

    Friend Property GroupID As Integer

    Friend Property TempFilterType As String

    Friend Property IRestrictionGroups As IEnumerable(Of om_group_restriction)

    ''' <summary>
    '''Unique Id of the Group
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property GroupKey As String

    ''' <summary>
    ''' Name given for the Group
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property GroupName As String

    ''' <summary>
    '''  Users in Group can see Users / Groups only as Specified in FilterType.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property FilterGroupType As FilterGroupType

    ''' <summary>
    ''' Group's Filter creteria that Indicates what users / Groups Group Can see
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property RestrictionGroupKeys As String()

#End Region

End Class
