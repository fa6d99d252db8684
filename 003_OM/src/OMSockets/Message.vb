Namespace OMSockets
''' <summary>Bytes to send or just received. Offset is how far a send has got; Remaining what is left.</summary>
Public Class Message

    Public Property Buffer As Byte()
    Public Property Length As Integer
    Public Property Offset As Integer

    Public Sub New(size As Integer)
        Me.New(New Byte(size - 1) {})
    End Sub

    Public Sub New(b As Byte())
        Buffer = b
        Length = b.Length
    End Sub

    Public Sub New(s As String)
        Me.New(Text.Encoding.UTF8.GetBytes(s))
    End Sub

    Public ReadOnly Property Remaining As Integer
        Get
            Return Length - Offset
        End Get
    End Property

End Class
End Namespace
