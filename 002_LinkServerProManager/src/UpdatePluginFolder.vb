''' <summary>
''' Holds a plugin's name, decimal version and folder path as settable properties.
''' </summary>
Public Class UpdatePluginFolder
    Public Property PluginName As String
    Public Property Version As [Decimal]
    Public Property PluginPath As String
End Class
