' Holds one named mutex, created unowned, that serializes log appends.
Imports System.Threading
Friend Class LogMutex
    Public Shared mutexFile As New Mutex(False, "LogMutex")
End Class
