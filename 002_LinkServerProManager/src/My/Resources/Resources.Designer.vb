Namespace My.Resources

    ''' <summary>
    ''' The program's images, read from the embedded LinkServerProManager.Resources (Resources.resx).
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LinkServerProManager.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Delete2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delete2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property female() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("female"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property group() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("group"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property male() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("male"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
