' Appends timestamped lines to a log file in the current directory. Writes are serialized across
' threads and processes by the named mutex held in LogMutex. The one-argument overload names the
' file after the product, and errors during writing are swallowed.
Imports System.IO
Imports System.Threading
Imports System.ServiceProcess
Imports System.Data.OleDb
Imports SX_ResizeImage.ResizeImage
Imports System.Drawing.Drawing2D

Public Class Func
    Private Shared mutexFile As Mutex

    Public Shared Sub AppendFile(ByVal s As String)
        AppendFile(s, My.Application.Info.ProductName + ".log")
    End Sub
    Public Shared Sub AppendFile(ByVal s As String, ByVal fname As String)
        'write to the log file in the current directory
        Dim fichier As String = CurDir() & "\" & fname
        Dim sw As StreamWriter = Nothing
        Try
            mutexFile = LogMutex.mutexFile
            ' Blocks until no other thread or process holding the same named mutex is writing.
            mutexFile.WaitOne()
            Dim fs As New FileStream(fichier, FileMode.Append, FileAccess.Write)
            sw = New StreamWriter(fs)
            sw.BaseStream.Seek(0, SeekOrigin.End)
            ' The timestamp is followed directly by the product name with no separator, then a
            ' colon and the message.
            sw.WriteLine(Now() & My.Application.Info.ProductName & ":" & s)
            sw.Close()
        Catch ex As Exception
            If Not sw Is Nothing Then sw.Close()
        Finally
            mutexFile.ReleaseMutex()
        End Try
    End Sub

End Class
