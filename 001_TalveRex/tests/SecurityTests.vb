Imports System.Web
Imports TalveRex

Public Class SecurityTests
    Public Shared Function QueryString() As String
        Dim s As New Security()
        ' One method serves both requests: without q it encrypts, and with q it decrypts what the
        ' first request returned.
        If HttpContext.Current.Request("q") Is Nothing Then Return s.EncryptQueryString("id=5&name=中文")
        Return s.DecryptQueryString(HttpContext.Current.Request("q"))
    End Function

    <Fact>
    Public Sub QueryStringPairCrossesAnAddress()
        Using site As New Site()
            Dim encrypted = site.Run("SecurityTests.QueryString")
            ' The token holds only letters, digits and % escapes, so it can go into a query string
            ' as it is, which the next request does.
            Assert.Matches("^[0-9A-Za-z%]+$", encrypted)
            Assert.Equal("id=5&name=中文", site.Run("SecurityTests.QueryString", "?q=" & encrypted))
            ' Once unescaped, the token decrypts with DecryptString under this fixed key, which
            ' ties the query-string pair to the string pair.
            Assert.Equal("id=5&name=中文", New Security().DecryptString(Uri.UnescapeDataString(encrypted), "abcdefgh"))
        End Using
    End Sub

    <Fact>
    Public Sub HashesAndDesPairs()
        Dim s As New Security()
        ' The two expected hashes of "abc" differ in both value and format, so EncryptMD5 does not
        ' hash the same bytes as EncryptDVbbsMD5.
        Assert.Equal("CE-14-73-CF-80-C6-B3-FD-A8-E3-DF-C0-06-AD-C3-15", Security.EncryptMD5("abc"))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", s.EncryptDVbbsMD5("abc", 32))
        ' The 16-character form is characters 9 to 24 of the 32-character form.
        Assert.Equal("3cd24fb0d6963f7d", s.EncryptDVbbsMD5("abc", 16))
        Dim hex = s.Encrypt("中文abc", "12345678")
        Assert.Matches("^[0-9A-F]+$", hex)
        Assert.Equal("中文abc", s.Decrypt(hex, "12345678"))
        Assert.Equal("中文abc", s.DecryptString(s.EncryptString("中文abc", "12345678"), "12345678"))
        Assert.Equal("pw", s.DecryptPassWord(s.EncryptPassWord("pw")))
        Assert.True(s.ValidateString(s.EncryptPassWord("abc"), "abc", 2))
        Assert.False(s.ValidateString(s.EncryptPassWord("abc"), "abd", 2))
    End Sub

    <Fact>
    Public Sub GetResourceReadsAnEmbeddedTextOfTheCaller()
        ' The resource is looked up by namespace and file name in the assembly that calls
        ' GetResource.
        Assert.Equal("你好，资源", New ResourceFormat().GetResource("TalveRex.Tests", "Greeting.txt"))
    End Sub
End Class
