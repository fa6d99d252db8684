''' <summary>
''' Defines the numeric codes and message layout for the client-server protocol. CAD numbers the
''' commands of the default channel, and DataPacket carries one command with up to sixteen string
''' fields. The mode, command-list and message-type enums classify what a packet does and who
''' receives it. These types only name values, so changing a number changes what both ends must
''' agree on.
''' </summary>
Public Class Commands
   '''<summary>
   ''' Values for commands used in client-server comm. Default channel
   '''</summary>
   Friend Enum CAD As Integer
      ''liveSupport
      Chat = 1
      Slogin = 2
      Logout = 3
      Sping = 4

      ''' <summary>
      ''' Each local change command is followed by its remote counterpart one number higher, as with
      ''' 6 and 7, 8 and 9, and 54 and 55.
      ''' </summary>
      ChangeStatus = 6
      ChangeStatusRemote = 7

      ChangeName = 8
      ChangeNameRemote = 9
      ''VRS Specific
      LogoutLinkServer = 19

      ReceiveMail = 52
      Offlinemail = 53
      ChangeGroup = 54
      ChangeGroupRemote = 55

      GroupChat = 58

      OfflineMsg = 60

        LoginRemoteUser = 61
        GroupChatInvite = 64
        SendBuzz = 78

        LogoutRemote = 82
        GroupUserAdd = 96
        GroupUserRemove = 97
        RemoteUserDetails = 112

        NoOperation = 121

      UserCount = 181
   End Enum

   '''<summary>
   ''' Message Struct for the default channel
   '''</summary>
   Friend Structure DataPacket
      Public Command As String
      Public Data1 As String
      Public Data2 As String
      Public Data3 As String
      Public Data4 As String
      Public Data5 As String
      Public Data6 As String
      Public Data7 As String
      Public Data8 As String
      Public Data9 As String
      Public Data10 As String
      Public Data11 As String
      Public Data12 As String
      Public Data13 As String
      Public Data14 As String
      Public Data15 As String
      Public Data16 As String
   End Structure

   ''' <summary>
   ''' Modes run without gaps from 0 to 18, CommandList.SendLogin continues at 19 and
   ''' ServicePackage.GetSystemUsers at 20, so a new mode numbered 19 or 20 would share a value with
   ''' those.
   ''' </summary>
   Public Enum LS_MODE As UInt16
      Chat = 0
      GroupChat = 1

      GroupChatInvite = 2

      ''' <summary>
      ''' Group User Added 
      ''' </summary>
      ''' <remarks></remarks>
      GroupUserAdd = 3
      ''' <summary>
      ''' Group User Removed
      ''' </summary>
      ''' <remarks></remarks>
      GroupUserRemove = 4

      Announcement = 5
      Mail = 6
      OfflineAnnouncement = 7
      OfflineMail = 8
      OfflineMessage = 9
      Logout = 10
      ChangeStatus = 11
      ChangePersonalStatus = 12
      ChangeGroup = 13
      ChangeName = 14
      Buzz = 15

      NoOperation = 16
      GetOnlineUsers = 17
      GetOnlineUserCount = 18
   End Enum

   Public Enum CommandList As UInt16
      SendLogin = 19
   End Enum

   Friend Enum MESSAGE_TYPE As UInt16
      All_User = 1
      Single_User = 2
      Multiple_User = 3
      Others = 5
      Local_User_Process = 6
      ''' <summary>
      ''' The local kinds are the matching kinds plus ten: Single_User 2 becomes 12 and
      ''' Multiple_User 3 becomes 13.
      ''' </summary>
      Local_Single_User = 12
      Local_Multiple_User = 13
      OFFLINE_MESSAGE = 17
   End Enum
End Class

Public Enum ServicePackage As UInt16
   GetSystemUsers = 20
End Enum
