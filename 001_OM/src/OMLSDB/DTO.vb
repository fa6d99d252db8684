Namespace OMLSDB.DTO

    ''' <summary>
    ''' The admin program's choice of database: Sql the custom server ("C"), SqlCe the built-in one ("D").
    ''' Both are MariaDB here.
    ''' </summary>
    Public Enum ProviderEnum
        Sql
        SqlCe
    End Enum

    ''' <summary>
    ''' A row of om_user_master as the admin program reads and writes it.
    ''' </summary>
    Public Class User
        Public Property UserID As Integer
        Public Property DisplayName As String
        Public Property LoginName As String
        ''' <summary>The stored hash (CryptoService.Md5AddSecret).</summary>
        Public Property Password As String
        Public Property Email As String
        Public Property GroupId As Integer
        Public Property GroupName As String
        Public Property Gender As String
        ''' <summary>"A" administrator, "M" manager, "U" user.</summary>
        Public Property Role As String
        Public Property MobilePhone As String
        Public Property BusinessPhone As String
        Public Property Photo As String
        Public Property CreatedDate As Date?
        Public Property LastLoggedIN As Date?
        Public Property Active As Boolean
        Public ReadOnly Property IsActive As Boolean
            Get
                Return Active
            End Get
        End Property
        Public Property IsActiveDirectoryUser As Boolean
        Public Property HideOffline As Boolean?
        ''' <summary>Set for a remote (cluster) user: the link server it came from.</summary>
        Public Property ClusterLinkserverID As Integer?
        ''' <summary>A remote user's id on its own link server.</summary>
        Public Property ClusterUserID As Integer?
        ''' <summary>frmLinkServer: the Accept box of a remote user.</summary>
        Public Property IsAccept As Boolean
    End Class

    Public Class Group
        Public Property GroupID As Integer
        Public Property GroupName As String
        ''' <summary>"GG" grant, "DG" deny, empty for no restriction.</summary>
        Public Property FilterType As String
        Public Property HideOffline As Boolean?
        ''' <summary>The group's om_group_restriction rows.</summary>
        Public Property RestrictionGroups As List(Of GroupRestriction)
    End Class

    ''' <summary>
    ''' One om_group_restriction row: group GroupID grants (or, with Deny, denies) group RestrictionGroupID.
    ''' </summary>
    Public Class GroupRestriction
        Public Property GroupID As Integer
        Public Property RestrictionGroupID As Integer
        ''' <summary>The name of the restriction group.</summary>
        Public Property DisplayName As String
        Public Property Deny As Boolean
    End Class

    ''' <summary>
    ''' The om_client_settings row (id 1).
    ''' </summary>
    Public Class ClientSettings
        Public Property CilentSettingId As Integer
        Public Property VoiceServerIp As String
        Public Property Idle As Boolean
        Public Property IdleMinutes As Integer
        Public Property ChangePassword As Boolean
    End Class

    ''' <summary>
    ''' A remote link server of the cluster (om_cluster_linkserver) with the local users shared with it.
    ''' </summary>
    Public Class ClusterLinkServer
        Public Property ClusterLinkserverID As Integer
        Public Property LinkserverIP As String
        Public Property UniqueIdentificationName As String
        ''' <summary>"A" all local users shared, "S" the selected ones.</summary>
        Public Property UserType As String
        Public Property AcceptAllUsers As Boolean
        Public Property LoginSuccess As Boolean
        Public Property StatusMessage As String
        Public Property AvailableNewUser As Boolean?
        Public Property ShareUser As List(Of ShareUser)
    End Class

    ''' <summary>
    ''' A local user shared with a cluster link server (om_cluster_share_user).
    ''' </summary>
    Public Class ShareUser
        Public Property UserID As Integer
        Public Property DisplayName As String
        Public Property GroupID As Integer?
        Public Property IsAccepted As Boolean?
    End Class

    ''' <summary>
    ''' A remote user: an om_user_master row with the cluster_* columns set.
    ''' </summary>
    Public Class ClusterUser
        ''' <summary>The user's id on its own link server (cluster_user_id).</summary>
        Public Property ClusterUserID As Integer
        ''' <summary>The local om_user_master row.</summary>
        Public Property UserID As Integer
        Public Property ClusterLinkserverID As Integer
        Public Property LoginName As String
        Public Property DisplayName As String
        ''' <summary>The user's group on its own link server (cluster_group_name).</summary>
        Public Property GroupName As String
        ''' <summary>The local group it is put in; 0 none.</summary>
        Public Property GroupID As Integer
        ''' <summary>Accepted as a local member (cluster_user).</summary>
        Public Property IsMemberUser As Boolean
    End Class

End Namespace
