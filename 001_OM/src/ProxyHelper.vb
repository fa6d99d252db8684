' Builds a BasicHttpBinding in code and a fixed endpoint address, which together let a WCF client
' be created without any configuration file.
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Security
Imports System.Xml


Friend Class ProxyHelper

    Friend Shared Function [GetBinding]() As Binding
        Dim basic As New BasicHttpBinding()
        ' A single three-minute span is used for open, send, receive and close.
        Dim tm As New TimeSpan(0, 3, 0)
        basic.Name = "NoConfigBinding"
        basic.CloseTimeout = tm
        basic.OpenTimeout = tm
        basic.ReceiveTimeout = tm
        basic.SendTimeout = tm
        basic.AllowCookies = False
        basic.BypassProxyOnLocal = False
        basic.HostNameComparisonMode = HostNameComparisonMode.StrongWildcard
        ' In buffered mode these two sizes must be equal, so any reply larger than 64 KB fails.
        basic.MaxBufferSize = 65536
        basic.MaxBufferPoolSize = 524288
        basic.MaxReceivedMessageSize = 65536
        basic.MessageEncoding = WSMessageEncoding.Text
        basic.TextEncoding = System.Text.Encoding.UTF8
        basic.TransferMode = TransferMode.Buffered
        basic.UseDefaultWebProxy = True

        basic.ReaderQuotas = New XmlDictionaryReaderQuotas()
        basic.ReaderQuotas.MaxDepth = 32
        ' Any string longer than 8192 characters in a received message fails to deserialize.
        basic.ReaderQuotas.MaxStringContentLength = 8192
        basic.ReaderQuotas.MaxArrayLength = 16384
        basic.ReaderQuotas.MaxBytesPerRead = 4096
        basic.ReaderQuotas.MaxNameTableCharCount = 16384

        ' With security mode None, the Message settings below are not applied.
        basic.Security.Mode = BasicHttpSecurityMode.None
        basic.Security.Transport.ClientCredentialType = HttpClientCredentialType.None
        basic.Security.Transport.ProxyCredentialType = HttpProxyCredentialType.None
        basic.Security.Transport.Realm = [String].Empty

        basic.Security.Message.ClientCredentialType = BasicHttpMessageCredentialType.UserName
        basic.Security.Message.AlgorithmSuite = SecurityAlgorithmSuite.[Default]

        Return basic
    End Function

    Friend Shared Function GetEndpoint() As EndpointAddress
        ' Plain HTTP on the local machine at port 8012.
        Return New EndpointAddress("http://localhost:8012/LinkServer/service/")
    End Function
End Class
