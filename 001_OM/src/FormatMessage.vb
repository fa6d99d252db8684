''' <summary>
''' Builds the outgoing text for one message. LSFormat picks a command character for the mode,
''' places sender, body, group key, timestamps and display names into fixed numbered fields of a
''' Commands.DataPacket, and records how many fields to emit. It then passes the packet through
''' Func.SerializePacket and Func.ReplaceData and appends ";". The helper methods derive display
''' names from the numeric part of the sender ID and map status words to single letters.
''' </summary>
Friend Class FormatMessage
    ''' <summary>
    ''' Field positions differ by mode, and iLen must reach the highest field set, because
    ''' SerializePacket emits only Data1..DataN. Mail sets Data9, so iLen is 9. Its unset Data5 and
    ''' Data8 still occupy their slots, which keeps later positions fixed.
    ''' </summary>
    Public Shared Function LSFormat(ByVal fromUser As String, ByVal touser As String, ByVal mode As Commands.LS_MODE, ByVal message As String, ByVal groupKey As String, Optional ByVal subject As String = "") As String
        Dim lst As New Commands.DataPacket
        Dim iLen As Short
        Select Case mode
            Case Commands.LS_MODE.NoOperation
                ' With iLen 0 the serialized text is the command character alone.
                lst.Command = Convert.ToChar(Commands.CAD.NoOperation)
                iLen = 0
            Case Commands.LS_MODE.ChangeStatus
                lst.Command = Convert.ToChar(Commands.CAD.ChangeStatus)
                lst.Data1 = fromUser
                lst.Data2 = ChangeStatus(message)
                iLen = 2
            Case Commands.LS_MODE.ChangePersonalStatus
                lst.Command = Convert.ToChar(Commands.CAD.ChangeStatus)
                lst.Data1 = fromUser
                lst.Data2 = message
                ' ChangeStatus and ChangePersonalStatus share one command character. Only the
                ' third field "C" and the raw, unmapped message set this mode apart.
                lst.Data3 = "C"
                iLen = 3
            Case Commands.LS_MODE.ChangeGroup
                lst.Command = Convert.ToChar(Commands.CAD.ChangeGroup)
                lst.Data1 = fromUser
                lst.Data2 = message
                iLen = 2
            Case Commands.LS_MODE.ChangeName
                lst.Command = Convert.ToChar(Commands.CAD.ChangeName)
                lst.Data1 = fromUser
                lst.Data2 = message
                iLen = 2
            Case Commands.LS_MODE.Chat
                lst.Command = Convert.ToChar(Commands.CAD.Chat)
                ' Chat modes put the body first and the sender second, the reverse of the status
                ' modes above.
                lst.Data1 = message
                lst.Data2 = fromUser
                iLen = 2
            Case Commands.LS_MODE.GroupChat
                lst.Command = Convert.ToChar(Commands.CAD.GroupChat)
                lst.Data1 = message
                lst.Data2 = fromUser
                lst.Data3 = groupKey
                iLen = 3
            Case Commands.LS_MODE.GroupChatInvite
                lst.Command = Convert.ToChar(Commands.CAD.GroupChatInvite)
                lst.Data1 = LSPro.GetUserIDs(message)
                lst.Data2 = fromUser
                lst.Data3 = groupKey
                iLen = 3
            Case Commands.LS_MODE.GroupUserAdd
                lst.Command = Convert.ToChar(Commands.CAD.GroupUserAdd)
                lst.Data1 = groupKey
                lst.Data2 = fromUser
                iLen = 2
            Case Commands.LS_MODE.GroupUserRemove
                lst.Command = Convert.ToChar(Commands.CAD.GroupUserRemove)
                lst.Data1 = LSPro.GetUserIDs(message)
                lst.Data2 = fromUser
                lst.Data3 = groupKey
                iLen = 3
            Case Commands.LS_MODE.Announcement
                lst.Command = Convert.ToChar(Commands.CAD.ReceiveMail)
                lst.Data1 = message
                ' The timestamp is taken when the packet is formatted and rendered by CStr in the
                ' current culture.
                lst.Data2 = CStr(Now())
                lst.Data3 = fromUser
                ' Announcement and Mail share the ReceiveMail command and differ by Data6.
                ' Announcement leaves Data4 and Data5 empty, but iLen 7 still emits them as empty
                ' slots.
                lst.Data6 = "A"
                lst.Data7 = GetNickName(fromUser)
                iLen = 7
            Case Commands.LS_MODE.Mail
                lst.Command = Convert.ToChar(Commands.CAD.ReceiveMail)
                lst.Data1 = message
                lst.Data2 = CStr(Now())
                lst.Data3 = fromUser
                lst.Data4 = subject
                lst.Data6 = "M"
                lst.Data7 = GetNickName(fromUser)
                lst.Data9 = "L"
                iLen = 9
            Case Commands.LS_MODE.OfflineAnnouncement
                lst.Command = Convert.ToChar(Commands.CAD.Offlinemail)
                lst.Data1 = message
                lst.Data2 = fromUser
                lst.Data8 = GetNickName(fromUser)
                ' Offline layouts use different positions from the online ones: nickname in Data8,
                ' timestamp in Data11 and kind letter in Data12, hence iLen 12.
                lst.Data11 = CStr(Now())
                lst.Data12 = "A"
                iLen = 12
            Case Commands.LS_MODE.OfflineMail
                lst.Command = Convert.ToChar(Commands.CAD.Offlinemail)
                lst.Data1 = message
                lst.Data2 = fromUser
                lst.Data3 = "LinkServer"
                lst.Data5 = subject
                ' The sender ID must contain "_" followed by an integer, as in "3_42". Without the
                ' "_", index 1 is out of range, and a non-numeric part makes CInt throw.
                lst.Data7 = LSPro.GetUserName(CInt(fromUser.Split("_"c)(1)))
                lst.Data8 = GetNickName(fromUser)
                lst.Data10 = "L"
                lst.Data11 = CStr(Now())
                lst.Data12 = "M"
                iLen = 12
            Case Commands.LS_MODE.OfflineMessage
                lst.Command = Convert.ToChar(Commands.CAD.OfflineMsg)
                lst.Data2 = fromUser
                lst.Data5 = GetNickName(fromUser)
                ' Data5 must be filled before this line, because the offline text embeds the
                ' display name held there.
                lst.Data1 = CStr(FormatOfflineMessage(lst.Data5, message))
                iLen = 5
            Case Commands.LS_MODE.Buzz
                lst.Command = Convert.ToChar(Commands.CAD.SendBuzz)
                ' Data1 is set empty so the sender still lands in the second field.
                lst.Data1 = String.Empty
                lst.Data2 = fromUser
                iLen = 2
            Case Commands.LS_MODE.Logout
                lst.Command = Convert.ToChar(Commands.CAD.LogoutRemote)
                iLen = 0
        End Select
        ' ReplaceData turns every ";" inside the data into ">H>", so the appended ";" is the only
        ' one left and can act as the terminator.
        Return Func.ReplaceData(Func.SerializePacket(lst, iLen)) + ";"
    End Function
    ''' <summary>
    ''' The result is "Offline Message from : &lt;name&gt;", a line break, "Posted Date :
    ''' &lt;now&gt;", a line break, then the body.
    ''' </summary>
    Private Shared Function FormatOfflineMessage(ByVal displayName As String, ByVal message As String)
        Return String.Format("Offline Message from : {0}{1}Posted Date : {2}{3}{4}", displayName, vbCrLf, Now, vbCrLf, message)
    End Function
    ''' <summary>
    ''' For "12_34" the lookup receives 34, the part after the first "_".
    ''' </summary>
    Private Shared Function GetNickName(ByVal fromUser As String) As String
        Return LSPro.GetUserDisplayName(CInt(fromUser.Split("_"c)(1)))
    End Function
    Private Shared Function ChangeStatus(ByVal msg As String) As String
        ' Matching is case-insensitive through ToLower, so "Busy" gives "B". "online" and any
        ' unknown word both give "".
        Select Case msg.ToLower
            Case "idle" : Return "I"
            Case "online" : Return ""
            Case "meeting" : Return "M"
            Case "lunch" : Return "L"
            Case "busy" : Return "B"
            Case "away" : Return "S"
            Case "mobile" : Return "E"
            Case Else : Return ""
        End Select
    End Function
End Class
