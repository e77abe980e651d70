' Stand-in for the MES application server's web host (IIS): this program hosts the ASMX
' services of this folder with ASP.NET (System.Web.Hosting) and serves them on 127.0.0.1 at
' the port and under the folder of its config file (MESServer.exe.config, appSettings "Port" and
' "VirtualDir") through an HttpListener.
' Start it from anywhere as `mono bin/MESServer.exe`; the folder above bin/ is the application.
Imports System.Configuration
Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting

Module Program
    Sub Main()
        Dim port As Integer = CInt(If(ConfigurationManager.AppSettings("Port"), "18080"))
        Dim virtualDir As String = "/" & If(ConfigurationManager.AppSettings("VirtualDir"), "").Trim("/"c)
        Dim appDir As String = Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c))
        Dim host As Host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), virtualDir, appDir), Host)
        Dim prefix As String = "http://127.0.0.1:" & port & virtualDir.TrimEnd("/"c) & "/"
        host.Start(prefix)
        Console.WriteLine("MESServer listening on " & prefix)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module

''' <summary>Lives in the ASP.NET application domain: makes the database and passes each request to ASP.NET.</summary>
Public Class Host
    Inherits MarshalByRefObject

    Private listener As HttpListener

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Sub Start(ByVal prefix As String)
        MESData.CreateDatabase(HttpRuntime.AppDomainAppPath)
        listener = New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Dim loopThread As New Thread(AddressOf Listen) With {.IsBackground = True}
        loopThread.Start()
    End Sub

    Private Sub Listen()
        While True
            Dim ctx As HttpListenerContext = listener.GetContext()
            ThreadPool.QueueUserWorkItem(Sub() HttpRuntime.ProcessRequest(New ListenerWorkerRequest(ctx)))
        End While
    End Sub
End Class

''' <summary>An ASP.NET request over one HttpListener request; the answer is buffered and sent at the end.</summary>
Public Class ListenerWorkerRequest
    Inherits SimpleWorkerRequest

    Private ReadOnly ctx As HttpListenerContext
    Private ReadOnly body As New MemoryStream()

    Public Sub New(ByVal ctx As HttpListenerContext)
        MyBase.New(ctx.Request.Url.AbsolutePath.Substring(HttpRuntime.AppDomainAppVirtualPath.TrimEnd("/"c).Length).TrimStart("/"c),
                   ctx.Request.Url.Query.TrimStart("?"c), TextWriter.Null)
        Me.ctx = ctx
    End Sub

    Public Overrides Function GetHttpVerbName() As String
        Return ctx.Request.HttpMethod
    End Function

    Public Overrides Function GetRawUrl() As String
        Return ctx.Request.RawUrl
    End Function

    Public Overrides Function GetServerName() As String
        Return ctx.Request.Url.Host
    End Function

    Public Overrides Function GetLocalAddress() As String
        Return ctx.Request.LocalEndPoint.Address.ToString()
    End Function

    Public Overrides Function GetLocalPort() As Integer
        Return ctx.Request.LocalEndPoint.Port
    End Function

    Public Overrides Function GetRemoteAddress() As String
        Return ctx.Request.RemoteEndPoint.Address.ToString()
    End Function

    Public Overrides Function GetRemotePort() As Integer
        Return ctx.Request.RemoteEndPoint.Port
    End Function

    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        Return ctx.Request.Headers(GetKnownRequestHeaderName(index))
    End Function

    Public Overrides Function GetUnknownRequestHeader(ByVal name As String) As String
        Return ctx.Request.Headers(name)
    End Function

    Public Overrides Function GetUnknownRequestHeaders() As String()()
        Return (From name In ctx.Request.Headers.AllKeys
                Where GetKnownRequestHeaderIndex(name) < 0
                Select New String() {name, ctx.Request.Headers(name)}).ToArray()
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return Nothing
    End Function

    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return False
    End Function

    Public Overrides Function ReadEntityBody(ByVal buffer() As Byte, ByVal size As Integer) As Integer
        Return ReadEntityBody(buffer, 0, size)
    End Function

    Public Overrides Function ReadEntityBody(ByVal buffer() As Byte, ByVal offset As Integer, ByVal size As Integer) As Integer
        Dim total As Integer = 0
        While total < size
            Dim n As Integer = ctx.Request.InputStream.Read(buffer, offset + total, size - total)
            If n <= 0 Then Exit While
            total += n
        End While
        Return total
    End Function

    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        ctx.Response.StatusCode = statusCode
        ctx.Response.StatusDescription = statusDescription
    End Sub

    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
    End Sub

    Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
        Select Case name.ToLowerInvariant()
            Case "content-type"
                ctx.Response.ContentType = value
            Case "content-length", "transfer-encoding", "connection", "keep-alive", "server", "date"
                ' The listener writes these itself.
            Case Else
                ctx.Response.AddHeader(name, value)
        End Select
    End Sub

    Public Overrides Sub SendResponseFromMemory(ByVal data() As Byte, ByVal length As Integer)
        body.Write(data, 0, length)
    End Sub

    ''' <summary>
    ''' Nothing is sent here, unlike IIS, which sends what is buffered on each flush. The whole
    ''' answer stays in body and goes out with its length only in EndOfRequest.
    ''' </summary>
    Public Overrides Sub FlushResponse(ByVal finalFlush As Boolean)
    End Sub

    Public Overrides Sub EndOfRequest()
        ctx.Response.ContentLength64 = body.Length
        body.WriteTo(ctx.Response.OutputStream)
        ctx.Response.Close()
    End Sub
End Class
