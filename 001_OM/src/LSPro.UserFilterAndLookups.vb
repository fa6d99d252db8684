' Filters a user list against the current user's group filter and looks up single user records in
' om_user_master. GetFilterUsers gets a comma-separated filter from GetFilters and keeps or drops
' each user by whether their encrypted group key is in it. It then blanks password and status
' fields, fills UserKey and FilterType, and applies AssignGenderAndRole to each returned user. The
' lookup functions each open their own OMLSEntities context, and on any exception they log it and
' return the type's default.
Imports System.ServiceModel
Imports System.ServiceModel.Activation
Imports OM.Info
Imports OM.Manager
Imports OM.OMDeployment
Imports System.Text
Imports System.Data.Objects
Imports System.Security.Cryptography
Imports System.DirectoryServices
Imports System.Data.SqlClient

Partial Public Class LSPro

#Region "User Function"
    Private Shared Function GetFilterUsers(ByVal curUser As User, Users As User()) As User()
        Dim arrUsers As User() = Nothing
        Try
            Dim filters As String = String.Empty
            Dim filterUsers As String = String.Empty
            Dim index As Int16 = 0
            If Users.Count > 0 Then
                GetFilters(curUser.GroupId, filters)
                If Not String.IsNullOrEmpty(filters) Then
                    ' Wrapping the list in commas makes Contains match whole tokens only: "a,b"
                    ' becomes ",a,b,", so ",a," matches but a key "ab" cannot match through ",a,".
                    filters = String.Format(",{0},", filters)
                End If
                ' With no filter defined for the group, the input array is returned as is, with no
                ' users removed.
                If String.IsNullOrEmpty(filters) Then
                    arrUsers = Users
                Else
                    Dim isGrandGroup As Boolean = False
                    If curUser.FilterType = FilterGroupType.GrandGroup Then
                        isGrandGroup = True
                    End If
                    For Each usr In Users
                        ' A GrandGroup filter keeps users whose group key is listed, and any other
                        ' filter type keeps only users whose key is not listed.
                        If filters.Contains(String.Format(",{0},", EncryptGroupKey(usr.GroupId))) = isGrandGroup Then
                            ' The array grows one slot per match, so it stays Nothing when no user
                            ' matches.
                            ReDim Preserve arrUsers(index)
                            arrUsers(index) = usr
                            index += 1
                        End If
                    Next
                End If
                If arrUsers IsNot Nothing Then
                    For Each u In arrUsers
                        u.Password = String.Empty
                        u.PersonalStatus = String.Empty
                        u.UserStatus = String.Empty
                        u.Phone = IIf(String.IsNullOrEmpty(u.Phone), String.Empty, u.Phone)
                        u.UserKey = EncryptUserKey(u.UserID)
                        u.FilterType = GetGroupFilterType(u.TempFilterType)
                        AssignGenderAndRole(u)
                    Next
                End If
            End If
        Catch ex As Exception
            WriteLog("GetFilterUsers: " & ex.Message)
        End Try
        ' Nothing is returned for an empty input list, for no matches, and after an exception.
        Return arrUsers
    End Function
    Friend Shared Function GetUserName(ByVal userID As Integer) As String
        Dim result As String = Nothing
        Try
            Using db = New OMLSEntities()
                ' Nothing is returned if no user has this id.
                result = (From u In db.om_user_master
                          Where u.user_id = userID
                          Select u.login_name).FirstOrDefault()
            End Using
        Catch ex As Exception
            WriteLog("GetUsername: " & ex.Message)
        End Try
        Return result
    End Function
    Friend Shared Function GetUserIDs(ByVal userskey As String) As String
        Dim result As String = Nothing
        Try
            ' A trailing or doubled comma yields empty entries, which are skipped below: "k1,,k2,"
            ' decrypts two keys.
            Dim arrUsersKey As String() = Split(userskey, ",")
            Dim strBUser As New StringBuilder
            Using db = New OMLSEntities()
                For Each uKey In arrUsersKey
                    If Not String.IsNullOrEmpty(uKey) Then
                        strBUser.Append(DecrptUserKey(uKey) & ",")
                    End If
                Next
                If strBUser.Length > 0 Then
                    ' Removes the final separator, so "3,7," becomes "3,7", and an input with no
                    ' keys gives an empty string.
                    strBUser.Remove(strBUser.Length - 1, 1)
                End If
                result = strBUser.ToString()
            End Using
        Catch ex As Exception
            WriteLog("GetUserIDs: " & ex.Message)
        End Try
        Return result
    End Function
    Friend Shared Function CheckUserExists(ByVal userID As Integer) As Boolean
        Dim result As Boolean
        Dim ret As Int16
        Try
            Using db = New OMLSEntities()
                ret = (From u In db.om_user_master
                                  Where u.user_id = userID).Count
                ' The result stays False if the query throws.
                result = ret > 0
            End Using
        Catch ex As Exception
            WriteLog("CheckUserExists: " & ex.Message)
        End Try
        Return result
    End Function
    Friend Shared Function GetUserDisplayName(ByVal userid As Integer) As String
        Dim result, ret As String
        Try
            Using db = New OMLSEntities()
                ' FirstOrDefault yields Nothing when the id has no row.
                ret = (From u In db.om_user_master
                       Where u.user_id = userid).Select(Function(u) u.display_name).FirstOrDefault
            End Using
            result = ret
        Catch ex As Exception
            WriteLog("GetUserDisplayName: " & ex.Message)
        End Try
        Return result
    End Function
#End Region

End Class
