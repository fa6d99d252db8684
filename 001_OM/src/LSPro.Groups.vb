' Manages user groups in the LSPro layer: reading one group with its restriction list, looking up
' ids and names, and creating, updating and deleting groups. The public methods first require an
' admin or manager access token. Public callers identify a group by an encrypted key, which is
' decoded with DecrptGroupKey, while the private helpers work with the integer group_id. The
' filter type is stored as a short code in filter_type and converted to and from the
' FilterGroupType enum by the two GetGroupFilterType overloads. Creating and updating save the
' group row first and only then call CreateGroupRestriction with its id.
Imports OM.Const
Imports OM.Enums
Imports System.Linq
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports System.Data.Objects.SqlClient
Imports System.Data.Entity.Core.Objects
Imports System.Transactions


Partial Public Class LSPro

#Region "Group"

    ''' <summary>
    ''' Returns Nothing both when no row has the id and when any exception occurs; the exception is
    ''' only logged, so callers cannot tell the two cases apart.
    ''' </summary>
    Private Shared Function GetGroup(groupID As Integer) As Group
        Try
            Using db As New OMLSEntities
                ' The group join gathers this group's restriction rows into IRestrictionGroups; a
                ' group with no restrictions still yields one result, with an empty collection.
                Dim result = (From g In db.om_group_master
                              Group Join r In db.om_group_restriction On g.group_id Equals r.group_id Into Group
                              Where (g.group_id = groupID)
                              Select New Group() With
                                     {
                                         .GroupID = g.group_id,
                                         .GroupName = g.name,
                                         .TempFilterType = g.filter_type,
                                         .IRestrictionGroups = Group
                                     }).FirstOrDefault

                If result IsNot Nothing Then
                    ' TempFilterType holds the raw filter_type code, so for example "DG" becomes
                    ' DeniedGroup here, and an unknown or empty code becomes None.
                    result.FilterGroupType = LSPro.GetGroupFilterType(result.TempFilterType)
                    ' Keys are the group keys of the restricted groups, as GetFilterUsers compares them.
                    ' An empty array means there are no restriction rows.
                    result.RestrictionGroupKeys = (From r In result.IRestrictionGroups
                                                   Join g In db.om_group_master On r.restriction_group_id Equals g.group_id
                                                   Select EncryptGroupKey(g.group_id)).ToArray
                End If

                Return result
            End Using
        Catch ex As Exception
            Func.WriteLog("GetGroup: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 when no name matches, and also after an exception is logged, because the function
    ''' then ends without a Return.
    ''' </summary>
    Private Shared Function GetGroupID(groupname As String) As Integer
        Try
            Using db As New OMLSEntities
                ' All groups are loaded into memory so the comparison below can lower-case both
                ' sides in .NET, which makes "ADMIN" and "admin" match; when names differ only in
                ' case, the first row returned wins.
                Dim groups As List(Of om_group_master) = (From g In db.om_group_master
                                                          Select g).ToList

                Return (From g In groups
                        Where (g.name.ToLower = groupname.ToLower)
                        Select g.group_id).FirstOrDefault
            End Using
        Catch ex As Exception
            Func.WriteLog("GetGroupID: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the id is unknown or after an exception has been logged.
    ''' </summary>
    Private Shared Function GetGroupName(groupID As Integer) As String
        Try
            Using db As New OMLSEntities
                Dim groupName = (From g In db.om_group_master
                                 Where (g.group_id = groupID)
                                 Select g.name).FirstOrDefault

                Return groupName
            End Using
        Catch ex As Exception
            Func.WriteLog("GetGroupName: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the lookup helpers, this method raises LSProException to the caller on failure
    ''' instead of logging it.
    ''' </summary>
    Private Shared Function CreateGroup(groupInfo As Group) As Integer
        Dim db As New OMLSEntities
        Using db
            If String.IsNullOrEmpty(groupInfo.GroupName) Then Throw New LSProException("Group name is required")

            ' This duplicate test compares the name exactly as given and runs in the database, not
            ' lower-cased as in GetGroupID.
            Dim entity = (From g In db.om_group_master
                     Where (g.name = groupInfo.GroupName)).FirstOrDefault

            If entity IsNot Nothing Then Throw New LSProException("Group name already exists!")

            Dim newRecord = New om_group_master
            newRecord.name = groupInfo.GroupName
            newRecord.filter_type = LSPro.GetGroupFilterType(groupInfo.FilterGroupType)
            db.AddToom_group_master(newRecord)

            db.SaveChanges()

            ' The generated group_id is read back after SaveChanges, so it is only available once
            ' the insert has run.
            Return newRecord.group_id
        End Using
    End Function

    ''' <summary>
    ''' GrandGroup maps to "GG" and DeniedGroup to "DG"; None or any other value maps to an empty
    ''' string, which the reverse overload turns back into None.
    ''' </summary>
    Private Shared Function GetGroupFilterType(groupType As FilterGroupType) As String
        Dim type As String = String.Empty

        If groupType = FilterGroupType.GrandGroup Then
            type = "GG"
        ElseIf groupType = FilterGroupType.DeniedGroup Then
            type = "DG"
        Else
            type = String.Empty
        End If

        Return type
    End Function

    ''' <summary>
    ''' Any code other than exactly "GG" or "DG", including Nothing or lower-case text, yields None.
    ''' </summary>
    Private Shared Function GetGroupFilterType(groupType As String) As FilterGroupType
        Dim type As FilterGroupType

        If groupType = "GG" Then
            type = FilterGroupType.GrandGroup
        ElseIf groupType = "DG" Then
            type = FilterGroupType.DeniedGroup
        Else
            type = FilterGroupType.None
        End If

        Return type
    End Function

    Public Shared Sub CreateGroup(accessToken As String, groupName As String, filterGroupType As FilterGroupType, filterGroupKeys() As String)
        If LSPro.IsAdminOrManagerUser(accessToken) = False Then Throw New LSProException("Invalid Authentication")

        Dim newGroup As New Group With {.GroupName = groupName, .FilterGroupType = filterGroupType}

        ' The group must be saved first because its restrictions are keyed by the new group id.
        Dim groupid = CreateGroup(newGroup)
        CreateGroupRestriction(groupid, filterGroupType, filterGroupKeys)

        newGroup.GroupKey = EncryptGroupKey(groupid)
    End Sub

    Public Shared Sub UpdateGroup(accessToken As String, groupKey As String, groupName As String, filterGroupType As FilterGroupType, filterGroupKeys() As String)
        If LSPro.IsAdminOrManagerUser(accessToken) = False Then Throw New LSProException("Invalid Authentication")

        ' If no group has the decoded id, the method does nothing further once the name checks
        ' pass.
        Dim groupID = LSPro.DecrptGroupKey(groupKey)

        Using db As New OMLSEntities
            If String.IsNullOrEmpty(groupName) Then Throw New LSProException("Group name is required")

            ' Excluding the group's own id lets an update keep its current name while still
            ' rejecting a name used by another group.
            Dim temp = (From g In db.om_group_master
                     Where (g.name = groupName) And (g.group_id <> groupID)).FirstOrDefault

            If temp IsNot Nothing Then Throw New LSProException("Group name already exists!")

            Dim groupEntity = (From g In db.om_group_master
                               Where (g.group_id = groupID)).FirstOrDefault

            If groupEntity IsNot Nothing Then
                groupEntity.name = groupName
                groupEntity.filter_type = LSPro.GetGroupFilterType(filterGroupType)

                db.Entry(groupEntity).State = System.Data.Entity.EntityState.Modified
                db.SaveChanges()

                ' Restrictions are written only after the group row is saved, and then the service
                ' is told that user data changed.
                CreateGroupRestriction(groupID, filterGroupType, filterGroupKeys)
                modCommon.OLSPROSERVICE.ChangeUser()
            End If
        End Using
    End Sub

    Public Shared Function DeleteGroup(accessToken As String, groupKey As String) As Boolean
        If LSPro.IsAdminOrManagerUser(accessToken) = False Then Throw New LSProException("Invalid Authentication")

        Dim groupID = LSPro.DecrptGroupKey(groupKey)

        Using db As New OMLSEntities
            Dim userCount = (From u In db.om_user_master
                             Where u.group_id = groupID).Count
            ' Deletion is refused while any user still has this group_id.
            If userCount > 0 Then Throw New LSProException("Group cannot be deleted, because some user(s) still belong to them.")

            'Get "Others" group
            Dim othersGroupID = (From g In db.om_group_master
                                Where (g.name = "Others")
                                Select g.group_id).FirstOrDefault
            ' Assigning Nothing to an Integer gives 0, so users are never moved into the group
            ' being deleted; the same 0 results when no "Others" group exists.
            If othersGroupID = groupID Then othersGroupID = Nothing

            'Move users
            Dim users As om_user_master() = (From u As om_user_master In db.om_user_master
                                            Where (u.group_id = groupID)
                                            Select u).ToArray
            For Each u In users
                ' Users take the "Others" group id; a single SaveChanges below commits these
                ' changes together with the group removal.
                u.group_id = othersGroupID
                db.Entry(u).State = EntityState.Modified
            Next

            'Remove group
            Dim groupEntity = (From g In db.om_group_master
                               Where g.group_id = groupID).FirstOrDefault

            If groupEntity IsNot Nothing Then
                db.om_group_master.Remove(groupEntity)
                DeleteGroupRestriction(groupID)

                db.SaveChanges()
            End If

            ' True is returned even when no group matched the key.
            Return True
        End Using
    End Function

#End Region
End Class
