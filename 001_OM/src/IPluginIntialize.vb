Imports System.Data.Entity

''' <summary>
''' IPluginIntialize interface.
''' </summary>
Public Interface IPluginIntialize
    ''' <summary>
    ''' Public so plugin assemblies outside this project can implement it.
    ''' </summary>
    Sub Initialize()
End Interface
