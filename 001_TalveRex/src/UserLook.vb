Imports System.Web

''' <summary>
''' Per-request page checks: a filter that stops requests whose parameter values contain listed SQL
''' words or characters, a session check using the userInfo cookie and the Application "online"
''' value, and permission checks that match comma-separated codes against the RYQX and LTQX cookie
''' values.
''' </summary>
Public Class UserLook


#Region "身份识别"

    ''' <summary>
    ''' Runs SQLinster first, so a filtered request ends before any cookie work. The session counts
    ''' as live only when the userInfo cookie exists, RYID is not empty and RYDM occurs anywhere
    ''' inside the "online" string. VB's And evaluates every operand, so a missing cookie makes the
    ''' later indexing throw, and that case lands in the Catch branch.
    ''' </summary>
    Public Sub UserQX()
        Dim UD As New UserLogin
        Try
            SQLinster()
            UD.FirstLooking()
            If Not System.Web.HttpContext.Current.Request.Cookies("userInfo") Is Nothing And _
                System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYID") <> "" And _
                InStr(System.Web.HttpContext.Current.Application.Item("online"), System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYDM")) <> 0 Then

                ' Writing each value back with a new expiry gives a sliding 20-minute session:
                ' every checked request pushes the deadline forward, and BCDLSJ is carried over
                ' unchanged.
                System.Web.HttpContext.Current.Response.Cookies("userInfo")("RYID") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYID")
                System.Web.HttpContext.Current.Response.Cookies("userInfo")("RYDM") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYDM")
                System.Web.HttpContext.Current.Response.Cookies("userInfo")("RYMC") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYMC")
                System.Web.HttpContext.Current.Response.Cookies("userInfo")("BMID") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("BMID")
                System.Web.HttpContext.Current.Response.Cookies("userInfo")("LTQX") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("LTQX")
                System.Web.HttpContext.Current.Response.Cookies("userInfo")("RYQX") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYQX")
                System.Web.HttpContext.Current.Response.Cookies("userInfo")("BCDLSJ") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("BCDLSJ")
                System.Web.HttpContext.Current.Response.Cookies("userInfo").Expires = DateTime.Now.AddMinutes(20)
            Else
                UD.LoginOut()
                HttpContext.Current.Response.Redirect("LoginOut.aspx?Errorinfo=读取Cookies失败")
            End If
        Catch
            UD.LoginOut()
            HttpContext.Current.Response.Redirect("LoginOut.aspx?Errorinfo=发生未知错误")
        End Try

    End Sub

    ''' <summary>
    ''' Same live-session test without a Try block. On success it builds a new cookie and stamps
    ''' BCDLSJ with the current time. On failure it redirects without an Errorinfo value.
    ''' </summary>
    Public Sub UserQX_old()

        SQLinster()

        Dim UserCookie As HttpCookie
        Dim UD As New UserLogin

        UD.FirstLooking()

        If Not System.Web.HttpContext.Current.Request.Cookies("userInfo") Is Nothing And _
            System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYID") <> "" And _
            InStr(System.Web.HttpContext.Current.Application.Item("online"), System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYDM")) <> 0 Then


            UserCookie = New HttpCookie("userInfo")
            UserCookie.Values("RYID") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYID")
            UserCookie.Values("RYDM") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYDM")
            UserCookie.Values("RYMC") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYMC")
            UserCookie.Values("BMID") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("BMID")
            UserCookie.Values("LTQX") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("LTQX")
            UserCookie.Values("RYQX") = System.Web.HttpContext.Current.Request.Cookies("userInfo")("RYQX")
            UserCookie.Values("BCDLSJ") = DateTime.Now.ToString()
            UserCookie.Expires = DateTime.Now.AddMinutes(20)
            System.Web.HttpContext.Current.Response.Cookies.Add(UserCookie)
        Else
            UD.LoginOut()
            HttpContext.Current.Response.Redirect("LoginOut.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Splits the raw query string on "&amp;" and keeps the name before each "=". Each name is then
    ''' read back through Request, which also searches form, cookie and server values, and the
    ''' result is lowercased for the substring tests.
    ''' </summary>
    Public Sub SQLinster()
        Dim str
        Dim arr
        Dim errHandle
        Dim i
        Dim strUrl
        errHandle = 3
        strUrl = "LoginOut.aspx" '发现非法提交时强制重定位到$strUrl指定的页面，不能为空，可任意修改
        ' A pair without "=" makes Left get -1 and raise an error. Resume Next leaves that entry
        ' empty, and the empty-name test skips it, so in "a=1&b" only "a" is tested.
        On Error Resume Next

        '如果提交非法，则执行设置的错误处理动作。
        str = HttpContext.Current.Request.ServerVariables("QUERY_STRING")
        arr = Split(str, "&")
        Dim arryPara()
        ReDim arryPara(UBound(arr))
        On Error Resume Next

        For i = 0 To UBound(arr)
            arryPara(i) = Left(arr(i), InStr(arr(i), "=") - 1)
        Next
        For i = 0 To UBound(arryPara)
            If arryPara(i) <> "" Then
                ' These are plain substring tests, so a value such as "standard" is stopped
                ' because it contains "and". Only the Else branch acts.
                If InStr(LCase(HttpContext.Current.Request(arryPara(i))), "'") = 0 And _
                   InStr(LCase(HttpContext.Current.Request(arryPara(i))), "and") = 0 And _
                   InStr(LCase(HttpContext.Current.Request(arryPara(i))), "select") = 0 And _
                   InStr(LCase(HttpContext.Current.Request(arryPara(i))), "update") = 0 And _
                   InStr(LCase(HttpContext.Current.Request(arryPara(i))), "chr") = 0 And _
                   InStr(LCase(HttpContext.Current.Request(arryPara(i))), "delete%20from") = 0 And _
                   InStr(LCase(HttpContext.Current.Request(arryPara(i))), ";") = 0 And _
                   InStr(LCase(HttpContext.Current.Request(arryPara(i))), "insert") = 0 And _
                   InStr(LCase(HttpContext.Current.Request(arryPara(i))), "mid") = 0 And _
                   InStr(LCase(HttpContext.Current.Request(arryPara(i))), "master.") = 0 Then
                Else
                    ' errHandle is fixed at 3, so the third case runs: an alert naming the
                    ' JavaScript-encoded parameter, then a jump to strUrl.
                    Select Case errHandle
                        Case "1"
                            HttpContext.Current.Response.Write("<Script Language=JavaScript>alert(" & "'" & "                   出现错误！参数 " & HttpUtility.JavaScriptStringEncode(arryPara(i)) & " 的值中包含非法字符串！" & "\n" & "\n" & "  请不要在参数中出现：;,and,select,update,insert,delete,chr 等非法字符！" & "\n" & "'" & ");window.close();</Script>")
                        Case "2"
                            HttpContext.Current.Response.Write("<Script Language=JavaScript>location.href='" & strUrl & "'</Script>")
                        Case "3"
                            HttpContext.Current.Response.Write("<Script Language=JavaScript>alert(" & "'" & "                   出现错误！参数 " & HttpUtility.JavaScriptStringEncode(arryPara(i)) & "的值中包含非法字符串！" & "\n" & "\n" & "  请不要在参数中出现：;,and,select,update,insert,delete,chr 等非法字符！" & "\n" & "'" & ");location.href='" & strUrl & " ';</Script>")
                    End Select
                    ''''''防注入1.1.1
                    HttpContext.Current.Response.End()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Redirects when none of the PageQX codes occurs as a substring of the HTML-encoded RYQX
    ''' value. For example, PageQX "A01,B02" with RYQX "A01,C03" gives NUM 1, so access stays. An
    ''' empty item, as from a trailing comma, matches at index 0. The userInfo cookie must be
    ''' present.
    ''' </summary>
    Public Sub UserLookPageY(ByVal PageQX As String)

        Dim NUM As Integer
        Dim tmpQX As String = HttpContext.Current.Server.HtmlEncode(HttpContext.Current.Request.Cookies("userInfo")("RYQX"))
        For Each s As String In PageQX.Split(",")
            If (tmpQX.IndexOf(s) <> -1) Then
                NUM = NUM + 1
            End If
        Next
        If NUM = 0 Then
            HttpContext.Current.Response.Redirect("LoginQXno.aspx")
        End If


    End Sub

    ''' <summary>
    ''' Same count as UserLookPageY, but it redirects when two or more codes are found.
    ''' </summary>
    Public Sub UserLookPageN(ByVal PageQX As String)

        Dim NUM As Integer
        Dim tmpQX As String = HttpContext.Current.Server.HtmlEncode(HttpContext.Current.Request.Cookies("userInfo")("RYQX"))
        For Each s As String In PageQX.Split(",")
            If (tmpQX.IndexOf(s) <> -1) Then
                NUM = NUM + 1
            End If
        Next
        If NUM > 1 Then
            HttpContext.Current.Response.Redirect("LoginQXno.aspx")
        End If


    End Sub
    ''' <summary>
    ''' Here the direction is reversed: each RYQX item is searched inside PageQX, and the result is
    ''' True only for two or more hits. RYQX "A,B,C" with PageQX "B,C" gives True, while PageQX "B"
    ''' gives False.
    ''' </summary>
    Public Function UserLookButton(ByVal PageQX As String) As Boolean
        Dim NUM As Integer
        Dim tmpQX As String = HttpContext.Current.Server.HtmlEncode(HttpContext.Current.Request.Cookies("userInfo")("RYQX"))
        For Each s As String In tmpQX.Split(",")
            If (PageQX.IndexOf(s) <> -1) Then
                NUM = NUM + 1
            End If
        Next
        If NUM > 1 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Applies the same two-hit rule to the LTQX items, searched inside BMID.
    ''' </summary>
    Public Function UserLookButton_LTQX(ByVal BMID As String) As Boolean
        Dim NUM As Integer
        Dim tmpQX As String = HttpContext.Current.Server.HtmlEncode(HttpContext.Current.Request.Cookies("userInfo")("LTQX"))
        For Each s As String In tmpQX.Split(",")
            If (BMID.IndexOf(s) <> -1) Then
                NUM = NUM + 1
            End If
        Next
        If NUM > 1 Then
            Return True
        End If

        Return False
    End Function

#End Region

End Class
