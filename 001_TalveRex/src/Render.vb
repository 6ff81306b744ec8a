Imports System
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.UI
 
''' <summary>
''' 渲染类
''' </summary>
Public Class Render
     
    ''' <summary>
    ''' Captures the control's HTML by rendering it through an HtmlTextWriter over a StringWriter
    ''' into a StringBuilder; 1024 is only the starting capacity.
    ''' </summary>
    Public Shared Function RenderControl(ByVal control As Control) As String

        Dim sb As StringBuilder = New StringBuilder(1024)
        control.RenderControl(New HtmlTextWriter(New StringWriter(sb)))
        Return sb.ToString()

    End Function


    ''' <summary>
    ''' Pages and user controls reach this overload as the more specific match, with the same
    ''' capture.
    ''' </summary>
    Public Shared Function RenderControl(ByVal control As TemplateControl) As String

        Dim sb As StringBuilder = New StringBuilder(1024)
        control.RenderControl(New HtmlTextWriter(New StringWriter(sb)))
        Return sb.ToString()

    End Function

    Public Shared Function RenderPage(ByVal pageLocation As String) As String

        Dim context As HttpContext = HttpContext.Current
        Dim sb As StringBuilder = New StringBuilder(1024)
        ' Server.Execute runs the page within the current request and writes its output into sb;
        ' outside a request HttpContext.Current is Nothing.
        context.Server.Execute(pageLocation, New HtmlTextWriter(New StringWriter(sb)))
        Return sb.ToString()

    End Function

End Class
