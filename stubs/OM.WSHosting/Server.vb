' Stand-in for OM.WSHosting.Server (embedded ASP.NET web server): serves a folder's pages through Mono's System.Web.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting

Public Class Server
    Private ReadOnly _port As Integer
    Private ReadOnly _virtualPath As String
    Private ReadOnly _physicalPath As String
    Private ReadOnly _ipAddress As IPAddress
    Private _listener As HttpListener
    Private _host As Host

    Public Sub New(ByVal port As Integer, ByVal virtualPath As String, ByVal physicalPath As String, ByVal ipAddress As IPAddress,
                   ByVal hostName As String, ByVal timeout As Integer, ByVal requireAuthentication As Boolean, ByVal disableDirectoryListing As Boolean)
        _port = port
        _virtualPath = "/" & virtualPath.Trim("/"c)
        _physicalPath = Path.GetFullPath(physicalPath)
        _ipAddress = ipAddress
    End Sub

    Public Sub Start()
        ' ASP.NET loads the host class into its own domain from the application's bin folder.
        Dim asm As String = GetType(Server).Assembly.Location
        Dim bin As String = Path.Combine(_physicalPath, "bin")
        Directory.CreateDirectory(bin)
        File.Copy(asm, Path.Combine(bin, Path.GetFileName(asm)), True)
        _host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), _virtualPath, _physicalPath), Host)

        _listener = New HttpListener()
        Dim prefixPath As String = _virtualPath.TrimEnd("/"c) & "/"
        If _ipAddress Is Nothing OrElse _ipAddress.Equals(IPAddress.Any) Then
            _listener.Prefixes.Add(String.Format("http://+:{0}{1}", _port, prefixPath))
        Else
            _listener.Prefixes.Add(String.Format("http://{0}:{1}{2}", _ipAddress, _port, prefixPath))
        End If
        _listener.Start()
        Dim t As New Thread(AddressOf Listen)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub ShutDown()
        If _listener IsNot Nothing Then _listener.Close()
        _listener = Nothing
        If _host IsNot Nothing Then _host.Unload()
        _host = Nothing
    End Sub

    Private Sub Listen()
        Dim listener As HttpListener = _listener
        Try
            While listener.IsListening
                ThreadPool.QueueUserWorkItem(AddressOf Serve, listener.GetContext())
            End While
        Catch ex As Exception
            ' the listener was closed
        End Try
    End Sub

    Private Sub Serve(ByVal state As Object)
        Dim ctx As HttpListenerContext = CType(state, HttpListenerContext)
        Dim status As Integer = 200
        Dim contentType As String = "text/html"
        Dim body As String
        Try
            Dim page As String = ctx.Request.Url.AbsolutePath.Substring(_virtualPath.TrimEnd("/"c).Length).TrimStart("/"c)
            body = _host.Process(page, ctx.Request.Url.Query.TrimStart("?"c), status, contentType)
        Catch ex As Exception
            status = 500
            body = ex.Message
        End Try
        Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = contentType
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub
End Class

''' <summary>Lives in the ASP.NET application domain and runs one request at a time through HttpRuntime.</summary>
Public Class Host
    Inherits MarshalByRefObject

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Function Process(ByVal page As String, ByVal query As String, ByRef status As Integer, ByRef contentType As String) As String
        Dim output As New StringWriter()
        Dim wr As New WorkerRequest(page, query, output)
        HttpRuntime.ProcessRequest(wr)
        wr.Done.WaitOne()
        status = wr.Status
        If wr.ContentType IsNot Nothing Then contentType = wr.ContentType
        Return output.ToString()
    End Function

    Public Sub Unload()
        HttpRuntime.UnloadAppDomain()
    End Sub
End Class

''' <summary>SimpleWorkerRequest that also takes a page in a subfolder and reports status and content type.</summary>
Public Class WorkerRequest
    Inherits SimpleWorkerRequest

    Private ReadOnly _page As String
    Public ReadOnly Done As New ManualResetEvent(False)
    Public Status As Integer = 200
    Public ContentType As String

    Public Sub New(ByVal page As String, ByVal query As String, ByVal output As TextWriter)
        MyBase.New(page, query, output)
        _page = page
    End Sub

    Public Overrides Function GetUriPath() As String
        Return HttpRuntime.AppDomainAppVirtualPath.TrimEnd("/"c) & "/" & _page
    End Function

    Public Overrides Function GetFilePath() As String
        Return GetUriPath()
    End Function

    Public Overrides Function GetPathInfo() As String
        Return String.Empty
    End Function

    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        Status = statusCode
    End Sub

    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        If index = HeaderContentType Then ContentType = value
    End Sub

    Public Overrides Sub EndOfRequest()
        Done.Set()
    End Sub
End Class
