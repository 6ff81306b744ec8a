Imports System.Web

Public Class UrlFormat
    ''' <summary>
    ''' Works only inside a request, because HttpContext.Current is Nothing outside one.
    ''' </summary>
    Public Function GetUserIP() As String '得到访问者的IP
        Return HttpContext.Current.Request.UserHostAddress
    End Function
End Class
