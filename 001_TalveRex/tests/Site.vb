Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Web

''' <summary>
''' The tests' site (tests/site) served by stubs/WebHost on a free loopback port, with this assembly in
''' its bin folder. A request to /Class.Method.run runs that shared test method in a real request and
''' answers what it returns; the cookies of one Site go with each of its requests.
''' </summary>
Public Class Site
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Port As Integer
    Public ReadOnly Cookies As New CookieContainer()
    Private ReadOnly host As Process

    Public Sub New()
        Dim source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site")
        Directory.CreateDirectory(Path.Combine(Root, "bin"))
        File.Copy(Path.Combine(source, "web.config"), Path.Combine(Root, "web.config"))
        For Each file In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            If file.EndsWith(".dll") OrElse file.EndsWith("WebHost.exe") Then IO.File.Copy(file, Path.Combine(Root, "bin", Path.GetFileName(file)))
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Root, "bin", "WebHost.exe") & """ """ & Root & """ " & Port)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        host = Process.Start(info)
        host.StandardOutput.ReadLine()
    End Sub

    Public Function Run(ByVal method As String, Optional ByVal query As String = "") As String
        Dim request = CType(WebRequest.Create("http://127.0.0.1:" & Port & "/" & method & ".run" & query), HttpWebRequest)
        request.CookieContainer = Cookies
        request.AllowAutoRedirect = False
        Dim response As WebResponse
        Try
            response = request.GetResponse()
        Catch e As WebException
            response = e.Response
        End Try
        Using reader As New StreamReader(response.GetResponseStream(), Text.Encoding.UTF8)
            Return response.Headers("Location") & reader.ReadToEnd()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        host.Kill()
        Directory.Delete(Root, True)
    End Sub

End Class

''' <summary>Runs the shared test method that a request to /Class.Method.run names and answers what it returns.</summary>
Public Class SiteHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim name = Path.GetFileNameWithoutExtension(context.Request.Path)
        Dim dot = name.LastIndexOf(".")
        Dim method = Type.GetType("TalveRex.Tests." & name.Substring(0, dot)).GetMethod(name.Substring(dot + 1))
        context.Response.Write(method.Invoke(Nothing, Nothing))
    End Sub
End Class
