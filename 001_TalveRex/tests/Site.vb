Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Web

''' <summary>
''' The tests' site (tests/site) served by stubs/WebHost on a free loopback port, with this assembly in
''' its bin folder. A request to /Class.Method.run runs that shared test method in a real request and
''' answers what it returns (.page: on a TestPage); the cookies of one Site go with each of its requests.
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
        Return Send(Request(method, query))
    End Function

    ''' <summary>Gets a page, then posts a file back to it in its field "file", as a browser sends an upload.</summary>
    Public Function Upload(ByVal method As String, ByVal fileName As String, ByVal contentType As String, ByVal data As Byte(), Optional ByVal query As String = "") As String
        Dim state = Text.RegularExpressions.Regex.Match(Run(method, query), "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value
        Dim post = Request(method, query)
        Dim head = Text.Encoding.UTF8.GetBytes("--b" & vbCrLf & "Content-Disposition: form-data; name=""__VIEWSTATE""" & vbCrLf & vbCrLf & state & vbCrLf & "--b" & vbCrLf & "Content-Disposition: form-data; name=""file""; filename=""" & fileName & """" & vbCrLf & "Content-Type: " & contentType & vbCrLf & vbCrLf)
        Dim tail = Text.Encoding.UTF8.GetBytes(vbCrLf & "--b--" & vbCrLf)
        post.Method = "POST"
        post.ContentType = "multipart/form-data; boundary=b"
        Using body = post.GetRequestStream()
            body.Write(head, 0, head.Length)
            body.Write(data, 0, data.Length)
            body.Write(tail, 0, tail.Length)
        End Using
        Return Send(post)
    End Function

    Private Function Request(ByVal method As String, ByVal query As String) As HttpWebRequest
        Dim result = CType(WebRequest.Create("http://127.0.0.1:" & Port & "/" & method & If(method.EndsWith(".page"), "", ".run") & query), HttpWebRequest)
        result.CookieContainer = Cookies
        result.AllowAutoRedirect = False
        Return result
    End Function

    Private Function Send(ByVal request As HttpWebRequest) As String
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
        context.Response.Write(Invoke(context.Request.Path))
    End Sub

    ''' <summary>Calls the shared test method that a path /Class.Method.ext names.</summary>
    Public Shared Function Invoke(ByVal requestPath As String, ByVal ParamArray arguments As Object()) As Object
        Dim name = Path.GetFileNameWithoutExtension(requestPath)
        Dim dot = name.LastIndexOf(".")
        Return Type.GetType("TalveRex.Tests." & name.Substring(0, dot)).GetMethod(name.Substring(dot + 1)).Invoke(Nothing, arguments)
    End Function
End Class

''' <summary>
''' A page of the tests' site, with a form and a file input: /Class.Method.page runs that shared test method with this page in its
''' Load and answers what it returns, or the rendered page when it returns Nothing.
''' </summary>
Public Class TestPage
    Inherits UI.Page

    Public ReadOnly Form As New UI.HtmlControls.HtmlForm()
    Public ReadOnly File As New UI.HtmlControls.HtmlInputFile()

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        Form.ID = "Form1"
        Controls.Add(Form)
        File.ID = "file"
        Form.Controls.Add(File)
        MyBase.OnInit(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim result = SiteHandler.Invoke(Request.Path, Me)
        If result IsNot Nothing Then
            Response.Write(result)
            Response.End()
        End If
    End Sub
End Class
