' A WCF client for the link server's IWebAction service. The interface declares each operation and
' the SOAP action URI it is sent under. WebActionClient forwards every call unchanged through the
' channel that ClientBase supplies. The two data-contract enums travel as arguments of ChangeUser
' and RefreshClusterLinkserver. The client keeps no state of its own beyond that channel, so
' callers only construct it, from configuration or from a binding and address, and then call
' operations in any order.
Option Strict On
Option Explicit On

Imports System
Imports System.ServiceModel


Namespace LinkServerPro
''' <summary>
''' The contract namespace and every Action URI must match the service exactly, or it will not
''' dispatch the message. ConfigurationName is the contract name that endpoint configuration has to
''' use for the config-based constructors to find it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
<System.ServiceModel.ServiceContractAttribute([Namespace]:="http://OM.OMLinkServerPro", ConfigurationName:="LinkServerPro.IWebAction")> _
Public Interface IWebAction

    ''' <summary>
    ''' Process and ProcessMessage take identical parameters, so on the wire only their action URI
    ''' tells the service which operation is meant.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/Process", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/ProcessResponse")> _
    Function Process(ByVal key As String, ByVal flag As UShort, ByVal dest As String, ByVal data As String) As String

    ''' <summary>
    ''' The byte array is serialized as base64 text inside the text-encoded message, so its size on
    ''' the wire is about a third larger than the raw bytes.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/ProcessB", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/ProcessBResponse")> _
    Function ProcessB(ByVal key As String, ByVal flag As UShort, ByVal dest As String, ByVal data() As Byte) As String

    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/ProcessMessage", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/ProcessMessageResponse")> _
    Function ProcessMessage(ByVal key As String, ByVal flag As UShort, ByVal dest As String, ByVal data As String) As String

    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/Refresh", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/RefreshResponse")> _
    Function Refresh(ByVal key As String, ByVal data As String, ByVal details As String) As Boolean

    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/CSStatus", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/CSStatusResponse")> _
    Function CSStatus(ByVal key As String, ByVal flag As String, ByVal data As String) As String

    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/GetLinkserverID", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/GetLinkserverIDResponse")> _
    Function GetLinkserverID() As Long

    ''' <summary>
    ''' ByRef parameters travel both ways: the values passed in are sent, and userkey and
    ''' accessToken are overwritten with the service's values when the reply arrives.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/ValidatePluginToken", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/ValidatePluginTokenResponse")> _
    Function ValidatePluginToken(ByVal pluginToken As String, ByRef userkey As String, ByRef accessToken As String) As Boolean

    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/GetCompanyName", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/GetCompanyNameResponse")> _
    Function GetCompanyName() As String

    ''' <summary>
    ''' IsOneWay is not set, so this Sub and RefreshClusterLinkserver still wait for a reply
    ''' message, and service faults surface to the caller as exceptions.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/ChangeUser", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/ChangeUserResponse")> _
    Sub ChangeUser(ByVal uState As UserState, ByVal userID() As Integer)

    <System.ServiceModel.OperationContractAttribute(Action:="http://OM.OMLinkServerPro/IWebAction/RefreshClusterLinkserver", ReplyAction:="http://OM.OMLinkServerPro/IWebAction/RefreshClusterLinkserverResponse")> _
    Sub RefreshClusterLinkserver(ByVal clusterLinkserverID As Integer, ByVal linkserverUniqueID As Integer, ByVal cLinkserverState As ClusterLinkserverState)
End Interface

''' <summary>
''' DebuggerStepThrough makes the debugger step over these wrappers instead of stopping inside them.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
Public Class WebActionClient
    Inherits System.ServiceModel.ClientBase(Of LinkServerPro.IWebAction)
    Implements LinkServerPro.IWebAction

    ''' <summary>
    ''' Reads its endpoint, binding and address from configuration for the contract named by
    ''' ConfigurationName.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    ''' <summary>
    ''' The given address replaces the address stored in the named endpoint configuration, while
    ''' binding settings still come from configuration.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    ''' <summary>
    ''' Needs no configuration at all. ProxyHelper.GetBinding and ProxyHelper.GetEndpoint return
    ''' exactly the two argument types this constructor takes.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

    Public Function Process(ByVal key As String, ByVal flag As UShort, ByVal dest As String, ByVal data As String) As String Implements LinkServerPro.IWebAction.Process
        ' Each wrapper passes its arguments straight to the channel. After a communication failure
        ' the client enters the Faulted state, and a new WebActionClient is needed for further
        ' calls.
        Return MyBase.Channel.Process(key, flag, dest, data)
    End Function

    Public Function ProcessB(ByVal key As String, ByVal flag As UShort, ByVal dest As String, ByVal data() As Byte) As String Implements LinkServerPro.IWebAction.ProcessB
        Return MyBase.Channel.ProcessB(key, flag, dest, data)
    End Function

    Public Function ProcessMessage(ByVal key As String, ByVal flag As UShort, ByVal dest As String, ByVal data As String) As String Implements LinkServerPro.IWebAction.ProcessMessage
        Return MyBase.Channel.ProcessMessage(key, flag, dest, data)
    End Function

    Public Function Refresh(ByVal key As String, ByVal data As String, ByVal details As String) As Boolean Implements LinkServerPro.IWebAction.Refresh
        Return MyBase.Channel.Refresh(key, data, details)
    End Function

    Public Function CSStatus(ByVal key As String, ByVal flag As String, ByVal data As String) As String Implements LinkServerPro.IWebAction.CSStatus
        Return MyBase.Channel.CSStatus(key, flag, data)
    End Function

    Public Function GetLinkserverID() As Long Implements LinkServerPro.IWebAction.GetLinkserverID
        Return MyBase.Channel.GetLinkserverID()
    End Function

    Public Function ValidatePluginToken(ByVal pluginToken As String, ByRef userkey As String, ByRef accessToken As String) As Boolean Implements LinkServerPro.IWebAction.ValidatePluginToken
        ' The ByRef arguments are passed on by reference, so the caller's variables receive the
        ' values the channel writes back.
        Return MyBase.Channel.ValidatePluginToken(pluginToken, userkey, accessToken)
    End Function

    Public Function GetCompanyName() As String Implements LinkServerPro.IWebAction.GetCompanyName
        Return MyBase.Channel.GetCompanyName()
    End Function

    Public Sub ChangeUser(ByVal uState As UserState, ByVal userID() As Integer) Implements LinkServerPro.IWebAction.ChangeUser
        MyBase.Channel.ChangeUser(uState, userID)
    End Sub

    Public Sub RefreshClusterLinkserver(ByVal clusterLinkserverID As Integer, ByVal linkserverUniqueID As Integer, ByVal cLinkserverState As ClusterLinkserverState) Implements LinkServerPro.IWebAction.RefreshClusterLinkserver
        MyBase.Channel.RefreshClusterLinkserver(clusterLinkserverID, linkserverUniqueID, cLinkserverState)
    End Sub
End Class

''' <summary>
''' EnumMember makes the serializer write the member name, not its number, so renaming a member
''' breaks compatibility with the service, while the explicit numbers matter only inside this
''' program.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
 System.Runtime.Serialization.DataContractAttribute(Name:="UserState", [Namespace]:="http://schemas.datacontract.org/2004/07/OM.OMLinkServerPro")> _
Public Enum UserState As Integer

    <System.Runtime.Serialization.EnumMemberAttribute()> _
    NewUser = 0

    <System.Runtime.Serialization.EnumMemberAttribute()> _
    UpdateUser = 1

    <System.Runtime.Serialization.EnumMemberAttribute()> _
    DeleteUser = 2

    <System.Runtime.Serialization.EnumMemberAttribute()> _
    Other = 3
End Enum

''' <summary>
''' Shares the data-contract namespace with UserState. Both enum contracts must match the service's
''' namespace for their values to deserialize on the other side.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
 System.Runtime.Serialization.DataContractAttribute(Name:="ClusterLinkserverState", [Namespace]:="http://schemas.datacontract.org/2004/07/OM.OMLinkServerPro")> _
Public Enum ClusterLinkserverState As Integer

    <System.Runtime.Serialization.EnumMemberAttribute()> _
    NewClusterLinkserver = 0

    <System.Runtime.Serialization.EnumMemberAttribute()> _
    UpdateClusterLinkserver = 1

    <System.Runtime.Serialization.EnumMemberAttribute()> _
    DeleteClusterLinkserver = 2

    <System.Runtime.Serialization.EnumMemberAttribute()> _
    RestartClusterLinkservers = 3
End Enum
End Namespace
