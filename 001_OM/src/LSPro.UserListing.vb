' Reads users from the entity context, turns their gender and role codes into typed fields, and
' joins a group's restriction keys into one string. GetUsers returns the query rows as User
' objects. AssignGenderAndRole and GetFilters take their target by reference, so changes land in
' the caller's variables.
Imports System
Imports System.Linq
Imports System.Net.Mail
Imports System.Web
Imports System.IO.Compression
Imports System.Runtime.Caching
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects

Imports System.Data
Imports System.Data.SqlClient

Imports OM.ServiceClusterAPIProxy

Partial Public Class LSPro


#Region "Self Define"

#Region "Group"

#Region "Method"


    Private Shared Function GetUsers(ByVal isOnline As Boolean) As User()
        Using context As New OMLSEntities
            Dim users As IQueryable(Of om_user_master) = context.om_user_master
            Dim groups As IQueryable(Of om_group_master) = context.om_group_master
            ' For offline fetches, users and groups whose hideoffline is True are dropped, and a
            ' null flag counts as not hidden. Online fetches skip this filter.
            If Not isOnline Then
                users = users.Where(Function(u) u.hideoffline = False Or u.hideoffline Is Nothing)
                groups = groups.Where(Function(g) g.hideoffline = False Or g.hideoffline Is Nothing)
            End If
            ' Users with group_id above zero are inner-joined to their group, so a user whose
            ' group is absent or hidden is left out. Users with group_id zero get an empty group
            ' name and filter type. Negative ids match neither branch, and Union removes duplicate
            ' rows.
            Dim query = (From u In users
                    Join g In groups On u.group_id Equals g.group_id
                    Where u.is_online = isOnline And u.group_id > 0
                    Select New User() With {.UserID = u.user_id, .DisplayName = u.display_name, .GroupId = u.group_id, .GroupName = g.name, .UserName = u.login_name, .Password = u.password, .GenderName = u.gender, .Email = u.email, .Phone = u.mobile_phone, .TempFilterType = g.filter_type, .RoleName = u.role, .CreatedDate = u.created_date, .ClusterLinkserverID = If(u.cluster_linkserver_id.HasValue, u.cluster_linkserver_id, 0)}).Union(
                    From uu In users
                    Where uu.is_online = isOnline And uu.group_id = 0
                    Select New User() With {.UserID = uu.user_id, .DisplayName = uu.display_name, .GroupId = uu.group_id, .GroupName = "", .UserName = uu.login_name, .Password = uu.password, .GenderName = uu.gender, .Email = uu.email, .Phone = uu.mobile_phone, .TempFilterType = "", .RoleName = uu.role, .CreatedDate = uu.created_date, .ClusterLinkserverID = If(uu.cluster_linkserver_id.HasValue, uu.cluster_linkserver_id, 0)})
            ' ToArray runs the query before the context is disposed.
            Return query.ToArray()

        End Using

    End Function


    Private Shared Sub AssignGenderAndRole(ByRef user As User)
        ' Codes other than "M" and "F" leave Gender as it was.
        Select Case user.GenderName
            Case "M"
                user.Gender = Gender.Male
            Case "F"
                user.Gender = Gender.Female
        End Select
        ' Role "M" or "A" sets IsManager, and no role ever clears it.
        If user.RoleName = "M" Or user.RoleName = "A" Then
            user.IsManager = True
        End If

    End Sub

    Private Shared Sub GetFilters(ByVal groupID As Integer, ByRef filterGroups As String)
        Dim group As Group = LSPro.GetGroup(groupID)
        ' If the group or its keys are missing, filterGroups keeps its incoming value. Keys "a"
        ' and "b" give "a,b".
        If group IsNot Nothing Then
            If group.RestrictionGroupKeys IsNot Nothing Then
                filterGroups = String.Join(",", group.RestrictionGroupKeys)
            End If

        End If
    End Sub

#End Region

#End Region

#End Region

End Class
