Imports System.ServiceModel
Imports System.Drawing.Drawing2D
Imports System.Data.Objects.SqlClient
Imports System.IO

Partial Public Class LSPro


#Region "Users"

    ''' <summary>
    ''' Get online users according to defined pageIndex and Page size
    ''' </summary>
    ''' <param name="accessToken"></param>
    ''' <param name="pageIndex">start from 1</param>
    ''' <param name="pageSize"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetOnlineUsers(ByVal accessToken As String, ByVal pageIndex As Integer, ByVal pageSize As Integer) As User()

        ' users stays Nothing on an invalid token or an early exception, so callers get Nothing in
        ' both cases.
        Dim users As User() = Nothing
        Dim encyptedUserKey As String
        Dim _userstr As String = Nothing
        ' This starts True. ValidateAccessToken overwrites it only when the token has a fifth
        ' field. Tokens from GetAccessToken end in "^1", which sets it False and routes to the
        ' database branch.
        Dim connectedToLS As Boolean = True
        Dim userID As Integer

        Try
            ' validate accesstoken :: also return userid
            If ValidateAccessToken(accessToken, userID, connectedToLS) = False Then
                Return Nothing
            End If

            If connectedToLS Then
                ' The payload is "pageIndex^pageSize", for example "2^20". Here the page index
                ' goes out 1-based, unlike the database branch.
                _userstr = modCommon.OLSPROSERVICE.Process(New Message(accessToken, Commands.LS_MODE.GetOnlineUsers, String.Empty, String.Format("{0}^{1}", pageIndex, pageSize)))

                If String.IsNullOrEmpty(_userstr) = False Then
                    ' The reply holds one user per LF-separated line, with fields split by "^" in
                    ' this order: id, display name, gender, group, status code, personal status.
                    Dim Lines() As String = Split(_userstr, vbLf)
                    Dim lineData() As String

                    ' Sized to the line count. Blank or malformed lines leave Nothing slots that
                    ' are removed after the loop.
                    ReDim users(Lines.Length - 1)

                    For mainIndex As Int16 = 0 To Lines.Length - 1
                        Try
                            If String.IsNullOrEmpty(Lines(mainIndex)) Then Continue For
                            lineData = Split(Lines(mainIndex), "^")

                            ' The link server's id field is encrypted as given, through the String
                            ' overload, which adds no server prefix.
                            encyptedUserKey = EncryptUserKey(lineData(0).ToString())

                            ' Gender "M" maps to Male and any other value to Female. A status code
                            ' such as "B" becomes "Busy". A line with fewer than six fields
                            ' throws, and that one line is logged and skipped.
                            users(mainIndex) = New User With {
                                    .UserKey = encyptedUserKey,
                                    .DisplayName = lineData(1),
                                    .Gender = IIf(lineData(2) = "M", Gender.Male, Gender.Female),
                                    .GroupName = lineData(3),
                                    .UserStatus = GetStatus(lineData(4)),
                                    .PersonalStatus = lineData(5)
                                }
                        Catch ex As Exception
                            WriteLog("GetOnlineUsers For: " & ex.Message & " :: " & Lines(mainIndex))
                        End Try
                    Next
                    users = users.Where(Function(u) u IsNot Nothing).ToArray()
                End If
            Else
                ' get online users from db
                Dim loginUser As User = GetUser(userID)
                Dim allUsers As User() = GetUsers(True)
                Dim onlineUsers As User() = GetFilterUsers(loginUser, allUsers)

                ' change page index to 0 based
                pageIndex = pageIndex - 1

                ' pageIndex is now 0-based: page 3 of size 20 skips 40 and takes 20. A page index
                ' of 0 gives a negative Skip, which LINQ treats as skipping nothing.
                users = onlineUsers.Skip(pageIndex * pageSize).Take(pageSize).ToArray()
            End If
        Catch ex As Exception
            WriteLog("GetOnlineUsers: " & ex.Message)
        End Try

        Return users
    End Function

    ''' <summary>
    ''' Count counterpart of GetOnlineUsers, using the same link-server or database choice taken
    ''' from the token.
    ''' </summary>
    Public Shared Function GetOnlineUserCount(ByVal accessToken As String) As Integer
        Dim userID As Integer
        Dim connectedToLS As Boolean = True
        Dim onlineUsers As User() = Nothing
        Dim onlineUserCount As Integer

        Try
            ' validate accesstoken :: also return userid
            If ValidateAccessToken(accessToken, userID, connectedToLS) = False Then
                ' Nothing in an Integer function yields 0, the same value an exception produces.
                Return Nothing
            End If

            If connectedToLS Then
                ' Val reads the leading number of the reply; an empty or non-numeric reply counts
                ' as 0.
                onlineUserCount = Val(modCommon.OLSPROSERVICE.Process(New Message(accessToken, Commands.LS_MODE.GetOnlineUserCount, String.Empty, String.Empty)))
            Else
                ' get online users from db
                Dim loginUser As User = GetUser(userID)
                Dim allUsers As User() = GetUsers(True)
                onlineUsers = GetFilterUsers(loginUser, allUsers)
                onlineUserCount = onlineUsers.Count()
            End If
        Catch ex As Exception
            WriteLog("GetOnlineUserCount: " & ex.Message)
        End Try

        Return onlineUserCount
    End Function

    ''' <summary>
    ''' Get offline users from database
    ''' </summary>
    ''' <param name="accessToken"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetOfflineUsers(ByVal accessToken As String) As User()

        ' The connectedToLS argument is not passed here, so this method always reads from the
        ' database, using GetUsers(False) rather than True.
        Dim userID As Integer
        Dim offlineUsers As User() = Nothing

        Try
            ' validate accesstoken :: also return userid
            If ValidateAccessToken(accessToken, userID) = False Then
                Return Nothing
            End If

            Dim loginUser As User = GetUser(userID)
            Dim allUsers As User() = GetUsers(False)
            offlineUsers = GetFilterUsers(loginUser, allUsers)
        Catch ex As Exception
            WriteLog("GetOfflineUsers: " & ex.Message)
        End Try

        Return offlineUsers
    End Function

    Public Shared Function Logout(ByVal accessToken As String) As Boolean
        Try
            ' validate accesstoken :: also return userid
            If ValidateAccessToken(accessToken) = False Then
                ' An exception falls off the end of the function, which also returns False.
                Return False
            End If

            ' send message to link server
            modCommon.OLSPROSERVICE.Process(New Message(accessToken, Commands.LS_MODE.Logout, String.Empty, String.Empty))

            Return True
        Catch ex As Exception
            WriteLog("Logout: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the photo file name from the user's row and loads that file from Profile\mini under
    ''' CURDIRPATH. It returns Nothing when the row has no name or the file is gone.
    ''' </summary>
    Public Shared Function GetUserPhoto(accessToken As String, userKey As String) As Byte()
        Dim userID As Integer
        Dim miniThumb As String

        ' validate accesstoken
        If ValidateAccessToken(accessToken) = False Then
            Return Nothing
        End If

        userID = GetUserID(userKey)

        Using context As New OMLSEntities
            miniThumb = (From u In context.om_user_master Where u.user_id = userID).Select(Function(u) u.photo).FirstOrDefault()
        End Using

        If String.IsNullOrEmpty(miniThumb) Then
            Return Nothing
        End If

        ' if file do not exist
        Dim photoPath As String = System.IO.Path.Combine(CURDIRPATH, System.IO.Path.Combine("Profile\mini", miniThumb))

        ' The database can still name a file that has been removed from disk.
        If System.IO.File.Exists(photoPath) Then
            Return ConvertImageFiletoBytes(photoPath)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' 1. save the image to physical drive
    ''' 2. save the filename in db
    ''' </summary>
    ''' <param name="accessToken">user admin accesstoken</param>
    ''' <param name="userKey">user who want to set image</param>
    ''' <param name="imageData">imagebytes to be saved in file system</param>
    ''' <remarks></remarks>
    Public Shared Sub SetUserPhoto(ByVal accessToken As String,
                                    ByVal userKey As String,
                                    ByVal imageData As Byte())

        ' only admin or manager user can set the photo
        If IsAdminOrManagerUser(accessToken) = False Then
            Throw New LSProException("Invalid Authentication")
        End If

        Dim userID As Integer = GetUserID(userKey)
        ' Confirms the row exists before any files are written, so the update below has a user to
        ' modify.
        If GetUser(userID) Is Nothing Then Throw New LSProException("Invalid User")
        Dim photoRootPath As String = System.IO.Path.Combine(CURDIRPATH, "Profile")
        Dim photoMiniPath = System.IO.Path.Combine(photoRootPath, "mini")
        Dim filename As String = String.Empty

        ' Creates Profile and Profile\mini on first use.
        If System.IO.Directory.Exists(photoRootPath) = False Then
            System.IO.Directory.CreateDirectory(photoRootPath)
        End If

        If System.IO.Directory.Exists(photoMiniPath) = False Then
            System.IO.Directory.CreateDirectory(photoMiniPath)
        End If

        ' With Nothing image data no file is written and filename stays "". The database update
        ' below then clears the photo.
        If imageData IsNot Nothing Then
            ' only save file if there is a valid image
            filename = userID & "_" & Now.ToString("yyyyMMddHHmmss") & ".jpg"
            ConvertBytesToImageFile(imageData, System.IO.Path.Combine(photoRootPath, filename))

            If System.IO.File.Exists(System.IO.Path.Combine(photoRootPath, filename)) Then
                ' Image.FromFile keeps the file open until the image is disposed.
                ' GenerateThumbnail disposes it in its Finally block.
                Dim originalImage As Image = System.Drawing.Image.FromFile(System.IO.Path.Combine(photoRootPath, filename))

                ' generate mini thumb
                GenerateThumbnail(originalImage, System.IO.Path.Combine(photoMiniPath, filename), 50, 50)
            End If
        End If

        Using context As New OMLSEntities
            ' Only the column changes; files from earlier uploads stay on disk.
            Dim user As om_user_master = (From u In context.om_user_master Where u.user_id = userID).FirstOrDefault()

            With user
                ' storing empty filename in db will remove existing photo
                .photo = filename
            End With

            context.Entry(user).State = Data.Entity.EntityState.Modified
            context.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Converts the image to byte arrays.
    ''' </summary>
    ''' <param name="ImageFilePath">The image filePath.</param>
    ''' <returns>Returns the converted image byte, or Nothing on error.</returns>
    Private Shared Function ConvertImageFiletoBytes(ByVal ImageFilePath As String) As Byte()
        Dim _tempByte As Byte() = Nothing

        Try

            Dim _fInfo As New System.IO.FileInfo(ImageFilePath)
            ' The whole file is read in one call, with its Long length narrowed to Integer.
            Dim _numBytes As Integer = _fInfo.Length
            Dim _fStream As New System.IO.FileStream(ImageFilePath, IO.FileMode.Open, IO.FileAccess.Read)
            Dim _binaryReader As New IO.BinaryReader(_fStream)
            _tempByte = _binaryReader.ReadBytes(_numBytes)
            _fStream.Close()
            _fStream.Dispose()
            _binaryReader.Close()
            Return _tempByte
        Catch __exError As Exception
            ' Any read error becomes Nothing, which GetUserPhoto passes straight to its caller.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Convert bytes to image file
    ''' </summary>
    ''' <param name="ImageData"></param>
    ''' <param name="FilePath"></param>
    ''' <remarks></remarks>
    Private Shared Sub ConvertBytesToImageFile(ImageData As Byte(), FilePath As String)
        If ImageData Is Nothing Then Return

        Try
            ' FileMode.Create truncates an existing file of the same name.
            Using fs As New FileStream(FilePath, FileMode.Create, FileAccess.Write)
                Using bw As New BinaryWriter(fs)
                    bw.Write(ImageData)
                    bw.Flush() ' push from buffer to backing store
                    fs.Dispose()
                End Using
            End Using
        Catch ex As Exception
            ' Rethrown, so SetUserPhoto stops before it touches the database.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fits the image inside width by height, keeping its aspect ratio and never enlarging it, and
    ''' saves it as JPEG. It always disposes Original, so the caller must not use that image
    ''' afterwards.
    ''' </summary>
    Private Shared Sub GenerateThumbnail(ByVal Original As Image,
                    ByVal destPath As String,
                    ByVal width As Short,
                    ByVal height As Short)

        Dim newCx As Integer = width
        Dim newCy As Integer = height
        Dim newImage As Image = Nothing

        Try
            ' image bigger than thumb
            If (Original.Width > newCx Or Original.Height > newCy) Then
                Dim widthRatio As Double = Original.Width / newCx
                Dim heightRatio As Double = Original.Height / newCy
                ' The larger ratio makes the longer side fit. For 200x100 into 50x50 the ratios
                ' are 4 and 2, so the scale is 4 and the result is 50x25.
                Dim scale As Double = Math.Max(widthRatio, heightRatio)
                ' Fix truncates. For 130x70 the scale is 2.6, giving 50 by 26 (26.92 truncated).
                Dim newWidth As Integer = CInt(Fix(Original.Width / scale))
                Dim newHeight As Integer = CInt(Fix(Original.Height / scale))

                newCx = newWidth
                newCy = newHeight
            Else

                ' image is smaller than thumb
                newCx = Original.Width
                ' Images already within the box keep their own size.
                newCy = Original.Height
            End If

            'Create a new image with the specified width and height
            newImage = Original.GetThumbnailImage(newCx, newCy, Nothing, IntPtr.Zero).Clone()
            newImage.Save(destPath, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch exp As Exception
            Throw
        Finally
            If newImage IsNot Nothing Then
                newImage.Dispose()
            End If
            If Original IsNot Nothing Then
                Original.Dispose()
            End If
            newImage = Nothing
        End Try

    End Sub

#End Region

#Region "Private Function"

    ''' <summary>
    ''' Replaces a group's restrictions: the old rows are always removed, then one row is added per
    ''' valid key.
    ''' </summary>
    Private Shared Sub CreateGroupRestriction(ByVal groupID As Integer,
                                        ByVal filterGroupType As FilterGroupType,
                                        ByVal restrictionGroupKeys As String())

        ' delete already existing user restrictions :: select none
        DeleteGroupRestriction(groupID)

        ' only insert restriction if a valid permission otherwise inserting all record above will be given to user
        If restrictionGroupKeys Is Nothing Then Return
        ' With type None the supplied keys are ignored, so the group ends with no restriction
        ' rows.
        If filterGroupType = FilterGroupType.None Then Return

        Dim rgroupID As Integer
        Dim groupRestriction As om_group_restriction

        Using context As New OMLSEntities
            For Each groupKey As String In restrictionGroupKeys
                ' A key that fails to decrypt becomes 0 through Val and is skipped by the check
                ' below.
                If String.IsNullOrEmpty(groupKey) Then Continue For
                rgroupID = DecrptGroupKey(groupKey)

                If rgroupID > 0 Then
                    groupRestriction = New om_group_restriction With {
                        .group_id = groupID,
                        .restriction_group_id = rgroupID,
                        .temp_id = String.Empty
                    }
                    context.AddToom_group_restriction(groupRestriction)
                End If
            Next

            ' All inserts are saved together. The delete was already committed in its own context,
            ' so a failure here leaves the group with no restrictions.
            context.SaveChanges()
        End Using

    End Sub

    ''' <summary>
    ''' Returns True whenever it finishes; database errors propagate to the caller.
    ''' </summary>
    Private Shared Function DeleteGroupRestriction(ByVal groupID As Integer) As Boolean
        ' remove all user restrictions
        Using context As New OMLSEntities
            ' ToArray loads the rows first, so the query is not being enumerated while rows are
            ' removed.
            For Each r In (From restriction In context.om_group_restriction
                           Where restriction.group_id = groupID).ToArray()

                ' This parses as (r Is Nothing) = False, that is, r IsNot Nothing.
                If r Is Nothing = False Then
                    context.om_group_restriction.Remove(r)
                End If
            Next

            context.SaveChanges()
            Return True
        End Using
    End Function

    ''' <summary>
    ''' The md5 hash message especially use inside directory.
    ''' </summary>
    ''' <param name="originalPassword"></param>
    ''' <returns></returns>
    Private Shared Function Md5AddSecret(ByVal originalPassword As String) As String
        Dim md5_obj As New System.Security.Cryptography.MD5CryptoServiceProvider()
        ' Encoding.Default is the machine's ANSI code page on .NET Framework, so non-ASCII
        ' passwords can hash differently on machines with other code pages. A Nothing password
        ' makes GetBytes throw.
        Dim bytes_to_hash As Byte() = System.Text.Encoding.[Default].GetBytes(originalPassword)
        bytes_to_hash = md5_obj.ComputeHash(bytes_to_hash)

        ' BitConverter gives uppercase hex pairs joined by hyphens: 47 characters for the 16-byte
        ' digest.
        Return System.BitConverter.ToString(bytes_to_hash)
    End Function

#End Region

#Region "Send Messages"

    ''' <summary>
    ''' Validates the token and then delegates with an empty recipient and group key. The full
    ''' overload validates the token again. An exception falls through to a False return.
    ''' </summary>
    Public Shared Function SendMessage(ByVal accessToken As String,
                                       ByVal mode As Commands.LS_MODE,
                                       ByVal message As String) As Boolean

        Try
            ' validate accesstoken
            If Not ValidateAccessToken(accessToken) Then
                Return False
            End If

            Return SendMessage(accessToken, mode, String.Empty, message, String.Empty)
        Catch ex As Exception
            WriteLog("SendMessage: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same as above, but with a recipient key and an empty group key.
    ''' </summary>
    Public Shared Function SendMessage(ByVal accessToken As String,
                                       ByVal mode As Commands.LS_MODE,
                                       ByVal toUserkey As String,
                                       ByVal message As String) As Boolean

        Try
            ' validate accesstoken
            If Not ValidateAccessToken(accessToken) Then
                Return False
            End If

            Return SendMessage(accessToken, mode, toUserkey, message, String.Empty)
        Catch ex As Exception
            WriteLog("SendMessage: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the link-server message from the token's user to an optional recipient and sends it
    ''' through OLSPROSERVICE.ProcessMessage. It returns False on an invalid token, an undecryptable
    ''' recipient or any exception.
    ''' </summary>
    Public Shared Function SendMessage(ByVal accessToken As String,
                                       ByVal mode As Commands.LS_MODE,
                                       ByVal toUserkey As String,
                                       ByVal message As String,
                                        ByVal groupKey As String,
                                       Optional subject As String = "") As Boolean
        Dim flag As UInt16
        Dim fromUserkey As String
        Dim lsMsg As String
        Dim decryptedToUserkey As String

        Try
            fromUserkey = String.Empty

            ' validate accesstoken :: also return userid
            If Not ValidateAccessToken(accessToken, fromUserkey) Then
                Return False
            End If

            lsMsg = String.Empty
            decryptedToUserkey = String.Empty

            Select Case mode
                ' For these modes decryptedToUserkey stays "", and that empty value goes on to
                ' GetFlag and the Message.
                Case Commands.LS_MODE.ChangeStatus,
                    Commands.LS_MODE.ChangePersonalStatus,
                    Commands.LS_MODE.ChangeGroup,
                    Commands.LS_MODE.ChangeName,
                    Commands.LS_MODE.NoOperation
                    ' no recipient for these modes

                Case Else
                    ' for all messages, decrpt the usrkey :: if decryption fails, then return false
                    decryptedToUserkey = DecrptUserKey(toUserkey)
                    ' DecrptKey returns "" on any decryption failure, so a bad key ends here.
                    If String.IsNullOrEmpty(decryptedToUserkey) Then Return False
            End Select

            System.Console.WriteLine("MODE : " & mode.ToString() & " Key : " & fromUserkey & " MESSAGE : " & message)

            ' from userkey will be prefixed with serverid
            fromUserkey = String.Format("{0}_{1}", LINKSERVERID, fromUserkey)

            ' get flag
            flag = GetFlag(decryptedToUserkey, mode)

            ' create formatted message
            lsMsg = FormatMessage.LSFormat(fromUserkey, toUserkey, mode, message, groupKey, subject)

            ' send message to server
            modCommon.OLSPROSERVICE.ProcessMessage(New Message(accessToken, flag, decryptedToUserkey, lsMsg))

            Return True
        Catch ex As Exception
            WriteLog("SendMessage: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Access Token Code"

    ''' <summary>
    ''' Build an encrypted access token for the user
    ''' </summary>
    ''' <param name="userID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetAccessToken(ByVal userID As Integer) As String
        Dim _msg As String

        ' The plaintext is "OM^<server>^<userID>^<hhmmss>^1". ValidateAccessToken reads field 2 as
        ' the user and field 4 as the link-server flag. "hh" is a 12-hour clock.
        _msg = "OM^" & LINKSERVERID & "^" & userID & "^" & Now.ToString("hhmmss") & "^1"

        ' The key string must match the one ValidateAccessToken passes to Decrypt, or no token
        ' will validate.
        Return MobiFunc.Encrypt(_msg, "TOKEN_SECRET_PLACEHOLDER")
    End Function

    ''' <summary>
    ''' mode :: 1 = with mutiple server else only 1 server
    ''' </summary>
    ''' <param name="accessToken"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ValidateAccessToken(ByRef accessToken As String,
                                  Optional ByRef fromUser As String = "",
                                   Optional ByRef connectedToLS As Boolean = False) As Boolean

        Dim msgMat() As String

        Try
            If String.IsNullOrEmpty(accessToken) Then Return False

            ' convert wrong url code
            msgMat = MobiFunc.Decrypt(accessToken.Replace(" ", "+").Replace("\/", "/"), "TOKEN_SECRET_PLACEHOLDER").Split("^")
            ' fromUser is set before the user check, so the caller's variable can hold an id even
            ' when False is returned. A token with fewer than three fields throws and returns
            ' False.
            fromUser = msgMat(2)

            ' check whether user is connected to link server
            ' since it is declared optional :: msgMat.Length might be less
            If msgMat.Length > 4 Then connectedToLS = Val(msgMat(4)) <> 1

            ' validate user
            If Not CheckUserExists(msgMat(2)) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            WriteLog("ValidateAccessToken: " & ex.Message)
            Return False
        End Try

    End Function

#End Region

#Region "Encryption Decryption"

    ''' <summary>
    ''' encrypt key using 1 secret
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function EncryptKey(ByVal key As String) As String
        ' User and group keys share this one secret and differ only in plaintext shape:
        ' "<server>_<id>" or "<id>".
        Return MobiFunc.Encrypt(key, "KEY_SECRET_PLACEHOLDER")
    End Function

    Private Shared Function EncryptUserKey(ByVal key As String) As String
        ' Encrypts the string as given, without adding a server prefix.
        Return EncryptKey(key)
    End Function

    Private Shared Function EncryptUserKey(ByVal userid As Integer) As String
        Return EncryptKey(String.Format("{0}_{1}", LINKSERVERID, userid))
    End Function

    Private Shared Function EncryptGroupKey(ByVal groupID As Integer) As String
        ' The plaintext is only the id, for example "7".
        Return EncryptKey(groupID.ToString())
    End Function

    Private Shared Function DecrptKey(ByVal userKey As String) As String
        Try
            If String.IsNullOrEmpty(userKey) Then Return String.Empty

            ' convert wrong url code
            DecrptKey = MobiFunc.Decrypt(userKey.Replace(" ", "+").Replace("\/", "/"), "KEY_SECRET_PLACEHOLDER")

        Catch ex As Exception
            ' Callers treat the empty string as an invalid key.
            DecrptKey = ""
        End Try
    End Function

    Private Shared Function DecrptUserKey(ByVal userKey As String) As String
        Return DecrptKey(userKey)
    End Function

    Private Shared Function DecrptGroupKey(ByVal groupKey As String) As Integer
        ' Val reads the leading digits: "7" gives 7, and "" or non-numeric text gives 0, which
        ' matches no group and which CreateGroupRestriction skips.
        Return CInt(Val(DecrptKey(groupKey)))
    End Function

#End Region

#Region "Mapping"

    Private Shared Function GetStatus(ByVal msg As String) As String

        ' "O" and any unknown code, including Nothing, both map to "".
        Select Case msg
            Case "I"
                GetStatus = "Idle"
            Case "O"
                GetStatus = ""
            Case "M"
                GetStatus = "Meeting"
            Case "L"
                GetStatus = "Lunch"
            Case "B"
                GetStatus = "Busy"
            Case "S"
                GetStatus = "Away"
            Case "E"
                GetStatus = "Mobile"
            Case Else
                Return ""
        End Select
    End Function

#End Region

#Region "User Status"

    Public Shared Function GetUserStatusHistory(ByVal accessToken As String, ByVal userKey As String) As UserStatus()
        Dim userStatusArray As UserStatus()
        Dim userID As Integer

        ' only admin or manager user can view the status history
        If IsAdminOrManagerUser(accessToken) = False Then
            Throw New LSProException("Invalid Authentication")
        End If

        ' validate accesstoken
        If ValidateAccessToken(accessToken) = False Then
            Return Nothing
        End If

        userID = GetUserID(userKey)

        Using context As New OMLSEntities
            ' Newest first. A user with no status rows gives an empty array.
            userStatusArray =
                (From s In context.om_user_status Where s.user_id = userID).Select(Function(s) New UserStatus With {.Status = s.status, .StatusDate = CType(s.status_date, DateTime)}).OrderByDescending(
                    Function(s) s.StatusDate).ToArray()
        End Using

        Return userStatusArray
    End Function

#End Region
End Class
