Imports System.Net
Imports System.Web
Imports TalveRex

Public Class UserTests
    ''' <summary>
    ''' On a fresh site, FirstLooking adds a guest entry to the Application string for the visitor.
    ''' </summary>
    Public Shared Function Visit() As String
        Dim login As New UserLogin()
        login.FirstLooking()
        Return HttpContext.Current.Application("online") & "#" & login.CountHY()
    End Function

    Public Shared Function Members() As String
        ' Two entries, each ending in ",", with fields separated by "|"; the code is third and the
        ' IP fourth, the first entry is a member with code c1 and the second a guest with code c2.
        HttpContext.Current.Application("online") = "zhang|" & Now & "|c1|10.0.0.1|张三|7,客人|" & Now & "|c2|10.0.0.2|客户|客户编号,"
        Dim login As New UserLogin()
        ' CountHY, the name(IP) list and the table are all read from this one Application string.
        Return login.CountHY() & "#" & login.OnlineUser(HttpContext.Current.Application("online")) & "#" & login.MakeParentTable().Tables(0).Rows.Count
    End Function

    Public Shared Function LoginOut() As String
        Call New UserLogin().LoginOut()
        Return HttpContext.Current.Application("online")
    End Function

    Public Shared Function Guard() As String
        Call New UserLook().UserQX()
        Return "passed"
    End Function

    Public Shared Function GuardOld() As String
        Call New UserLook().UserQX_old()
        Return "passed"
    End Function

    Public Shared Function Injection() As String
        Call New UserLook().SQLinster()
        Return "passed"
    End Function

    Public Shared Function Rights() As String
        ' The cookie is set on the server-side request, so no cookie from the client is needed.
        HttpContext.Current.Request.Cookies.Set(New HttpCookie("userInfo", "RYQX=news,mail&LTQX=3,5"))
        Dim look As New UserLook()
        If HttpContext.Current.Request("page") = "Y" Then look.UserLookPageY(HttpContext.Current.Request("qx"))
        If HttpContext.Current.Request("page") = "N" Then look.UserLookPageN(HttpContext.Current.Request("qx"))
        Return look.UserLookButton("news,mail,bbs") & "," & look.UserLookButton("news") & "," & look.UserLookButton_LTQX("1,3,5") & "," & look.UserLookButton_LTQX("3")
    End Function

    <Fact>
    Public Sub OnlineListInApplicationState()
        Using site As New Site()
            Dim visit = site.Run("UserTests.Visit").Split("#"c)
            ' A guest entry holds the time, a 12-digit code and the loopback IP, then the guest
            ' fields.
            Assert.Matches("^客人\|[^|]+\|[0-9]{12}\|127\.0\.0\.1\|客户\|客户编号,$", visit(0))
            ' With only a guest online, CountHY is 0.
            Assert.Equal("0", visit(1))
            ' The second visit keeps the same code, which only the cookies that Site sends back
            ' can carry.
            Assert.Equal(visit(0).Split("|"c)(2), site.Run("UserTests.Visit").Split("|"c)(2))
            ' With one member and one guest, CountHY is 1 and the table has one row.
            Assert.Equal("1#张三(10.0.0.1),客户(10.0.0.2),#1", site.Run("UserTests.Members"))
            ' The code cookie picks which entry LoginOut removes; once c1 is gone, the guest entry
            ' leads the list.
            site.Cookies.Add(New Uri("http://127.0.0.1/"), New Cookie("code", "c1"))
            Assert.StartsWith("客人|", site.Run("UserTests.LoginOut"))
        End Using
    End Sub

    <Fact>
    Public Sub GuardTurnsAwayUnknownUsers()
        Using site As New Site()
            ' With no cookies GuardOld redirects, and Site puts the Location header first because
            ' it does not follow redirects.
            Assert.StartsWith("/LoginOut.aspx", site.Run("UserTests.GuardOld"))
        End Using
        Using site As New Site()
            ' Code c9 is not in the list that Members writes, so both guards turn the request
            ' away.
            site.Cookies.Add(New Cookie("code", "c9", "/", "127.0.0.1"))
            site.Run("UserTests.Members")
            Assert.Contains("LoginOut.aspx", site.Run("UserTests.Guard"))
            Assert.StartsWith("/LoginOut.aspx", site.Run("UserTests.GuardOld"))
        End Using
    End Sub

    <Fact>
    Public Sub GuardLetsAnOnlineUserThroughAndRenewsTheCookie()
        Using site As New Site()
            site.Cookies.Add(New Cookie("code", "c1", "/", "127.0.0.1"))
            site.Cookies.Add(New Cookie("userInfo", "RYID=7&RYDM=zhang&RYQX=news", "/", "127.0.0.1"))
            site.Run("UserTests.Members")
            Assert.Equal("passed", site.Run("UserTests.Guard"))
            ' Guard rewrites userInfo with every field, left empty where the cookie had none.
            Assert.Contains("RYID=7&RYDM=zhang&RYMC=&BMID=&LTQX=&RYQX=news", site.Cookies.GetCookieHeader(New Uri("http://127.0.0.1/")))
            Assert.Equal("passed", site.Run("UserTests.GuardOld"))
            ' GuardOld adds BCDLSJ with at least four digits.
            Assert.Matches("BCDLSJ=\d{4}", site.Cookies.GetCookieHeader(New Uri("http://127.0.0.1/")))
        End Using
    End Sub

    <Fact>
    Public Sub InjectedQueriesAreTurnedAway()
        Using site As New Site()
            Assert.Equal("passed", site.Run("UserTests.Injection", "?id=5&name=abc"))
            ' "1 and 1=1" in a value is refused; the message names the parameter and sends the
            ' browser to LoginOut.aspx.
            Dim refused = site.Run("UserTests.Injection", "?id=5&name=1%20and%201=1")
            Assert.Contains("参数 name的值中包含非法字符串", refused)
            Assert.Contains("location.href='LoginOut.aspx '", refused)
            Assert.Contains("参数 x\u0027y的值中包含非法字符串", site.Run("UserTests.Injection", "?x'y=select"))
        End Using
    End Sub

    <Fact>
    Public Sub PageAndButtonRightsFollowTheCookie()
        Using site As New Site()
            ' The cookie grants news,mail and 3,5; the four results pin which argument lists pass
            ' against them.
            Assert.Equal("True,False,True,False", site.Run("UserTests.Rights"))
            Assert.Equal("True,False,True,False", site.Run("UserTests.Rights", "?page=Y&qx=bbs,mail"))
            ' page=Y with qx=bbs redirects to LoginQXno.aspx, while bbs,mail passes.
            Assert.StartsWith("/LoginQXno.aspx", site.Run("UserTests.Rights", "?page=Y&qx=bbs"))
            Assert.Equal("True,False,True,False", site.Run("UserTests.Rights", "?page=N&qx=news"))
            ' page=N passes news but redirects news,mail.
            Assert.StartsWith("/LoginQXno.aspx", site.Run("UserTests.Rights", "?page=N&qx=news,mail"))
        End Using
    End Sub
End Class
