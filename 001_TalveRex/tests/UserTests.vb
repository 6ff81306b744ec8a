Imports System.Net
Imports System.Web
Imports TalveRex

Public Class UserTests
    Public Shared Function Visit() As String
        Dim login As New UserLogin()
        login.FirstLooking()
        Return HttpContext.Current.Application("online") & "#" & login.CountHY()
    End Function

    Public Shared Function Members() As String
        HttpContext.Current.Application("online") = "zhang|" & Now & "|c1|10.0.0.1|张三|7,客人|" & Now & "|c2|10.0.0.2|客户|客户编号,"
        Dim login As New UserLogin()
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

    <Fact>
    Public Sub OnlineListInApplicationState()
        Using site As New Site()
            site.Cookies.Add(New Cookie("code", "123456789012", "/", "127.0.0.1"))
            Dim visit = site.Run("UserTests.Visit").Split("#"c)
            Assert.Matches("^客人\|[^|]+\|123456789012\|127\.0\.0\.1\|客户\|客户编号,$", visit(0))
            Assert.Equal("0", visit(1))
            Assert.Equal("1#张三(10.0.0.1),客户(10.0.0.2),#1", site.Run("UserTests.Members"))
            site.Cookies.Add(New Cookie("code", "c1", "/", "127.0.0.1"))
            Assert.StartsWith("客人|", site.Run("UserTests.LoginOut"))
        End Using
    End Sub

    <Fact>
    Public Sub GuardTurnsAwayUnknownUsers()
        Using site As New Site()
            site.Cookies.Add(New Cookie("code", "c9", "/", "127.0.0.1"))
            site.Run("UserTests.Members")
            Assert.Contains("LoginOut.aspx", site.Run("UserTests.Guard"))
        End Using
    End Sub
End Class
