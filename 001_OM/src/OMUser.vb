Imports System.Runtime.Serialization
<DataContract()> _
Public Class UserStatus
    Sub New()
        Status = String.Empty
        StatusDate = #1/1/1900#
    End Sub

    ''' <summary>
    ''' User Status
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property Status As String

    ''' <summary>
    ''' Last time the status was updated
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property StatusDate As Date

End Class
<DataContract()>
Public Class User
    Sub New()
        ''assign now datetime for login
        Me.LastLoggedIN = Now()
    End Sub

    Friend Property EncryptType As String
    Friend Property CustomEncryptkey As String
    Friend Property LocalTimeZone As String
    Friend Property TimeZoneValue As Double
    Friend Property BusinessPhone As String
    Friend Property Fax As String
    Friend Property Notes As String
    Friend Property LastLoggedIN As Date
    Friend Property ML As String
    Friend Property UserID As Integer
    Friend Property GroupId As Integer
    Friend Property CompanyMode As String
    Friend Property TempFilterType As String
    Friend Property FilterType As FilterGroupType
    Friend Property IsOnline As Boolean
    Friend Property Photo As String
    Friend Property AccessToken As String
    Friend Property GenderName As String
    Friend Property RoleName As String

    ''' <summary>
    ''' Unique User Key
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property UserKey As String

    ''' <summary>
    ''' Display Name of User
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property DisplayName As String

    ''' <summary>
    ''' Unique User Name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property UserName As String

    ''' <summary>
    ''' Password only used in New User Registration
    ''' Will not be populated in User object when retrived from 
    ''' server.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Password As String
    ''' <summary>
    ''' Name of the Group
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property GroupName As String

    ''' <summary>
    ''' Gender of the User
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property Gender As Gender

    ''' <summary>
    ''' Is User a manager?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property IsManager As Boolean

    <DataMember()> _
    Public Property Email As String

    <DataMember()> _
    Public Property UserStatus As String

    <DataMember()> _
    Public Property PersonalStatus As String

    <DataMember()> _
    Public Property Phone As String

    ''' <summary>
    ''' Date when the User was Created
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DataMember()> _
    Public Property CreatedDate As Date

    Private _clusterLinkserverID As Integer ''''Vrs Enhancement
    <DataMember()> _
    Public Property ClusterLinkserverID() As Integer ''' For Clustering
        Get
            Return _clusterLinkserverID
        End Get
        Friend Set(ByVal value As Integer)
            _clusterLinkserverID = value
        End Set
    End Property

End Class

Public Class UserProfile
    ''Passed if the request is successfully processed 
    ''by the Server. On Logout / Session Timeout the client 
    ''must take back the AccessToken so that it can use it in 
    ''Login again to avoid SPAM.
    Public Property AccessToken As String

    ''' <summary>
    ''' UserName of Logged In User.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UserName As String

    ''' <summary>
    ''' User Key  of Logged In User.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UserKey As String

    ''' <summary>
    ''' DisplayName of Logged In User.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DisplayName As String
End Class
