' Shared helpers for the packet text format and for logging. SerializePacket joins a command
' character and the first N data fields with "<D<". ReplaceData then escapes "^" and ";" and turns
' "<D<" into "^", giving the outgoing form. DeserializePacket reads the "<D<" form and
' DeserializePacketWithoutCmd reads the "^" form, each filling only as many fields as there are
' segments. GetFlag classifies a message from its mode and the prefix of the destination ID.
' WriteLog appends timestamped lines to a file, serialised between threads and processes by the
' named mutex held in LogMutex.
Imports System.Runtime.Serialization.Json
Imports System.IO
Imports System.Text
Imports System.Threading
Friend Class Func
    ''' <summary>
    ''' No separator sits between the command character and Data1. With packetLen 2, a command "X"
    ''' and data "a" and "b" give "Xa&lt;D&lt;b". Values above 15 or below 0 fall to Case Else and
    ''' emit all sixteen fields.
    ''' </summary>
    Public Shared Function SerializePacket(ByVal packet As Commands.DataPacket, ByVal packetLen As Integer) As String

        ' If building the string raises an error, execution continues, and the function returns
        ' whatever was last assigned to it, Nothing if no assignment finished.
        On Error Resume Next

        Select Case packetLen
            Case 0 : SerializePacket = packet.Command
            Case 1 : SerializePacket = packet.Command & packet.Data1
            Case 2 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2
            Case 3 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3
            Case 4 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4
            Case 5 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5
            Case 6 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6
            Case 7 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6 & "<D<" & packet.Data7
            Case 8 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6 & "<D<" & packet.Data7 & "<D<" & packet.Data8
            Case 9 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6 & "<D<" & packet.Data7 & "<D<" & packet.Data8 & "<D<" & packet.Data9

            Case 10 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6 & "<D<" & packet.Data7 & "<D<" & packet.Data8 & "<D<" & packet.Data9 & "<D<" & packet.Data10

            Case 12 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6 & "<D<" & packet.Data7 & "<D<" & packet.Data8 & "<D<" & packet.Data9 & "<D<" & packet.Data10 & "<D<" & packet.Data11 & "<D<" & packet.Data12

            Case 13 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6 & "<D<" & packet.Data7 & "<D<" & packet.Data8 & "<D<" & packet.Data9 & "<D<" & packet.Data10 & "<D<" & packet.Data11 & "<D<" & packet.Data12 & "<D<" & packet.Data13

            Case 14 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6 & "<D<" & packet.Data7 & "<D<" & packet.Data8 & "<D<" & packet.Data9 & "<D<" & packet.Data10 & "<D<" & packet.Data11 & "<D<" & packet.Data12 & "<D<" & packet.Data13 & "<D<" & packet.Data14

            Case 15 : SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6 & "<D<" & packet.Data7 & "<D<" & packet.Data8 & "<D<" & packet.Data9 & "<D<" & packet.Data10 & "<D<" & packet.Data11 & "<D<" & packet.Data12 & "<D<" & packet.Data13 & "<D<" & packet.Data14 & "<D<" & packet.Data15
            Case Else
                SerializePacket = packet.Command & packet.Data1 & "<D<" & packet.Data2 & "<D<" & packet.Data3 & "<D<" & packet.Data4 & "<D<" & packet.Data5 & "<D<" & packet.Data6 & "<D<" & packet.Data7 & "<D<" & packet.Data8 & "<D<" & packet.Data9 & "<D<" & packet.Data10 & "<D<" & packet.Data11 & "<D<" & packet.Data12 & "<D<" & packet.Data13 & "<D<" & packet.Data14 & "<D<" & packet.Data15 & "<D<" & packet.Data16
        End Select
    End Function
    Public Shared Function DeserializePacket(ByVal lst As String) As Commands.DataPacket
        Dim arr() As String
        Dim RetStruct As New Commands.DataPacket
        ' Input with fewer than sixteen segments makes an index run past the array end. Control
        ' then jumps to the return, so the remaining fields keep their defaults.
        On Error GoTo exitexit
        ' This expects the unescaped "<D<" form, which is the text before ReplaceData runs.
        arr = Split(lst, "<D<")
        ' This mirrors SerializePacket: the first character is the command and the rest of the
        ' segment is Data1. "Xab<D<c" gives Command "X", Data1 "ab" and Data2 "c".
        RetStruct.Command = Left(Trim(arr(0)), 1)
        RetStruct.Data1 = Mid(Trim(arr(0)), 2)
        RetStruct.Data2 = Trim(arr(1))
        RetStruct.Data3 = Trim(arr(2))
        RetStruct.Data4 = Trim(arr(3))
        RetStruct.Data5 = Trim(arr(4))
        RetStruct.Data6 = Trim(arr(5))
        RetStruct.Data7 = Trim(arr(6))
        RetStruct.Data8 = Trim(arr(7))
        RetStruct.Data9 = Trim(arr(8))
        RetStruct.Data10 = Trim(arr(9))
        RetStruct.Data11 = Trim(arr(10))
        RetStruct.Data12 = Trim(arr(11))
        RetStruct.Data13 = Trim(arr(12))
        RetStruct.Data14 = Trim(arr(13))
        RetStruct.Data15 = Trim(arr(14))
        RetStruct.Data16 = Trim(arr(15))
exitexit:
        Return RetStruct
    End Function

    Public Shared Function DeserializePacketWithoutCmd(ByVal lst As String) As Commands.DataPacket
        Dim arr() As String
        Dim RetStruct As New Commands.DataPacket
        On Error GoTo exitexit
        ' This splits the "^" form that ReplaceData produces and takes no command character, so
        ' the whole first segment becomes Data1. The ">Z>" and ">H>" escapes are left as they are.
        arr = Split(lst, "^")
        RetStruct.Data1 = Trim(arr(0))
        RetStruct.Data2 = Trim(arr(1))
        RetStruct.Data3 = Trim(arr(2))
        RetStruct.Data4 = Trim(arr(3))
        RetStruct.Data5 = Trim(arr(4))
        RetStruct.Data6 = Trim(arr(5))
        RetStruct.Data7 = Trim(arr(6))
        RetStruct.Data8 = Trim(arr(7))
        RetStruct.Data9 = Trim(arr(8))
        RetStruct.Data10 = Trim(arr(9))
        RetStruct.Data11 = Trim(arr(10))
        RetStruct.Data12 = Trim(arr(11))
        RetStruct.Data13 = Trim(arr(12))
        RetStruct.Data14 = Trim(arr(13))
        RetStruct.Data15 = Trim(arr(14))
        RetStruct.Data16 = Trim(arr(15))
exitexit:
        Return RetStruct
    End Function

    Public Shared Function ReplaceData(ByVal str As String) As String
        ' Carets are escaped before separators become "^", so a real "^" cannot be read as a
        ' separator. For example, "a^b<D<c;" becomes "a>Z>b^c>H>".
        str = Replace(str, "^", ">Z>")
        str = Replace(str, ";", ">H>")
        str = Replace(str, "<D<", "^")
        Return str
    End Function


    ''' <summary>
    ''' Status-change modes and offline modes are classified by mode alone. Every other mode
    ''' compares the numeric part of toID before "_" with LINKSERVERID. With toID "5_12" and
    ''' LINKSERVERID 5 the result is Local_Single_User. A non-numeric prefix makes CDbl throw.
    ''' </summary>
    Public Shared Function GetFlag(ByVal toID As String, ByVal type As Commands.LS_MODE) As UShort
        Select Case type
            Case Commands.LS_MODE.NoOperation : Return Commands.MESSAGE_TYPE.Others
            Case Commands.LS_MODE.ChangeStatus, Commands.LS_MODE.ChangePersonalStatus, Commands.LS_MODE.ChangeGroup, Commands.LS_MODE.ChangeName : Return Commands.MESSAGE_TYPE.Local_User_Process
            Case Commands.LS_MODE.OfflineAnnouncement, Commands.LS_MODE.OfflineMail, Commands.LS_MODE.OfflineMessage : Return Commands.MESSAGE_TYPE.OFFLINE_MESSAGE
            Case Else : If modCommon.LINKSERVERID = CDbl(toID.Split("_"c)(0)) Then Return Commands.MESSAGE_TYPE.Local_Single_User Else Return Commands.MESSAGE_TYPE.Single_User
        End Select
    End Function

    Public Shared Function JSonSerializationObject(obj As Object) As String
        ' The serializer is built for the object's runtime type, not its declared type, so that
        ' type must be serializable by data contract.
        Dim serializer As New DataContractJsonSerializer(obj.[GetType]())
        Dim s As New MemoryStream()
        serializer.WriteObject(s, obj)

        ' The serializer writes UTF-8 bytes, so they are decoded as UTF-8.
        Return Encoding.UTF8.GetString(s.ToArray())
    End Function

    ''' <summary>
    ''' This field is reassigned from LogMutex on each call and is shared by all threads.
    ''' </summary>
    Private Shared mutexFile As Mutex
    Public Shared Sub WriteLog(ByVal log As String)
        ' Failures inside the Try are caught and dropped. The Finally block releases the mutex once it is held.
        Dim owned As Boolean = False
        Try
            If Not Directory.Exists(modCommon.CURDIRPATH) Then
                Directory.CreateDirectory(modCommon.CURDIRPATH)
            End If
            ' The console echo happens before the mutex is taken, so console order and file order
            ' can differ between threads.
            Console.WriteLine("OM.LSPro: " & log)
            Dim strLogFile As String = Path.Combine(modCommon.CURDIRPATH, "lsprolog.txt")
            mutexFile = LogMutex.mutexFile
            ' WaitOne waits with no timeout. owned becomes true only once the mutex is held, which
            ' is what lets the Finally block release it.
            owned = mutexFile.WaitOne()
            Using fs As New FileStream(strLogFile, FileMode.Append, FileAccess.Write)
                Using s As New StreamWriter(fs)
                    s.BaseStream.Seek(0, SeekOrigin.End)
                    ' "hh" with "tt" gives a 12-hour clock with an AM/PM designator, in the
                    ' current culture.
                    s.WriteLine(Now.ToString("MM/dd/yyyy hh:mm:ss tt") & ": " & log)
                    s.Close()
                End Using
            End Using
        Catch ex As Exception
        Finally
            If owned Then mutexFile.ReleaseMutex()
        End Try
    End Sub

    ''' <summary>
    ''' A null exception writes nothing. The entry is "title: " followed by the message, then the
    ''' inner exception's full text and the stack trace, each on its own line. Failures while
    ''' building the entry are swallowed.
    ''' </summary>
    Public Shared Sub WriteLog(ByVal title As String, ByVal ex As Exception)
        Try
            If ex Is Nothing Then
                Return
            End If

            Dim sb As New StringBuilder()
            sb.Append(ex.Message)
            If ex.InnerException IsNot Nothing Then
                sb.Append(vbCrLf).Append(ex.InnerException)
            End If
            If ex.StackTrace IsNot Nothing Then
                sb.Append(vbCrLf).Append(ex.StackTrace)
            End If
            WriteLog(String.Format("{0}: {1}", title, sb.ToString()))
        Catch exp As Exception
        End Try
    End Sub

    Public Shared Function StringToBytes(ByVal s As String) As Byte()
        ' ISO-8859-1 maps characters 0 to 255 one-to-one onto bytes, so text in that range
        ' round-trips exactly through BytesToString. Higher characters are replaced by "?".
        Return Encoding.GetEncoding("ISO-8859-1").GetBytes(s)
    End Function

    Public Shared Function BytesToString(ByVal bytes As Byte()) As String
        Return Encoding.GetEncoding("ISO-8859-1").GetString(bytes)
    End Function
End Class

''' <summary>
''' The mutex is named and created without initial ownership. Every process that opens "LogMutex"
''' shares it, which orders writes to the log file.
''' </summary>
Class LogMutex
    Public Shared mutexFile As New Mutex(False, "LogMutex")
End Class
