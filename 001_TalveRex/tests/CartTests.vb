Imports System.Web
Imports TalveRex

Public Class CartTests
    Public Shared Function WriteCart() As String
        Dim cart(14, 50)
        cart(0, 0) = "7" : cart(1, 0) = "2" : cart(2, 0) = "Pen" : cart(3, 0) = "3"
        cart(0, 1) = "9" : cart(1, 1) = "1" : cart(2, 1) = "Ink" : cart(3, 1) = "10"
        Call New Cart().CartToCookie(cart, "CharonCart")
        Return ""
    End Function

    Public Shared Function ReadCart() As String
        Dim cart As New Cart()
        Dim back = cart.CookieToCart("CharonCart")
        Dim table = cart.MakeParentTable().Tables(0)
        Return back(2, 1) & " " & cart.dd() & " " & cart.CCcart_LineTotal(back, 0) & " " & table.Rows.Count & " " & table.Rows.Find(1)("C_ProductName") & " " & table.Rows.Find(1)("N_Quantity")
    End Function

    <Fact>
    Public Sub CartGoesThroughTheCookieAndBack()
        Using site As New Site()
            site.Run("CartTests.WriteCart")
            Assert.Equal("Ink 16 6 2 Ink 1", site.Run("CartTests.ReadCart"))
        End Using
        Assert.Equal(21, CInt(New Cart().CCcart_GrandTotal(16, 8, 2, 5)))
    End Sub
End Class
