''' <summary>
''' Bundles four strings and stores the numeric flag as its decimal text.
''' </summary>
Class Message

    Public Key, Flag, Destination, Data As String
    Sub New(ByVal pkey As String, ByVal pflag As UInt16, ByVal pdest As String, ByVal pdata As String)
        Key = pkey
        Flag = CStr(pflag)
        Destination = pdest
        Data = pdata
    End Sub
End Class
