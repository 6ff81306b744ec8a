Imports System.Web
Imports TalveRex

Public Class CartTests
    Public Shared Function WriteCart() As String
        ' dd() is read before any cookie is written, so the expected "0" is the total of a cart
        ' that has no cookie yet.
        Dim totalBefore = New Cart().dd()
        ' Declared without As, so the 15 by 51 array holds Object; the first index picks a field
        ' and the second picks an item.
        Dim cart(14, 50)
        ' The expected total fixes how the fields combine: 2×2.50 + 3×9.99 + 1×4 = 38.97, so field
        ' 1 is multiplied by field 3 for each item.
        cart(0, 0) = "7" : cart(1, 0) = "2" : cart(2, 0) = "纸张" : cart(3, 0) = "2.50"
        cart(0, 1) = "9" : cart(1, 1) = "3" : cart(2, 1) = "Ink" : cart(3, 1) = "9.99"
        cart(0, 2) = "11" : cart(1, 2) = "1" : cart(2, 2) = "Pen" : cart(3, 2) = "4"
        Call New Cart().CartToCookie(cart, "CharonCart")
        Return totalBefore
    End Function

    Public Shared Function ReadCart() As String
        Dim cart As New Cart()
        Dim back = cart.CookieToCart("CharonCart")
        Dim table = cart.MakeParentTable().Tables(0)
        ' Rows.Find(1) is expected to return Ink with quantity 3, the item at second index 1, so
        ' the table's key follows item position rather than field 0.
        Return back(2, 0) & " " & cart.dd() & " " & cart.CCcart_LineTotal(back, 1) & " " & table.Rows.Count & " " & table.Rows.Find(1)("C_ProductName") & " " & table.Rows.Find(1)("N_Quantity")
    End Function

    Public Shared Function EmptyCart() As String
        Dim cart As New Cart()
        ' Writing an all-empty array leaves the cookie value empty, and the next request then
        ' reads a total of 0 and no rows.
        Call cart.CartToCookie(New Object(14, 50) {}, "CharonCart")
        Return HttpContext.Current.Response.Cookies("CharonCart").Value
    End Function

    Public Shared Function TotalAndRows() As String
        Dim cart As New Cart()
        Return cart.dd() & " " & cart.MakeParentTable().Tables(0).Rows.Count
    End Function

    <Fact>
    Public Sub CartGoesThroughTheCookieAndBack()
        Using site As New Site()
            Assert.Equal("0", site.Run("CartTests.WriteCart"))
            Assert.Equal("纸张 38.97 29.97 3 Ink 3", site.Run("CartTests.ReadCart"))
            Assert.Equal("", site.Run("CartTests.EmptyCart"))
            Assert.Equal("0 0", site.Run("CartTests.TotalAndRows"))
        End Using
        ' Checked outside any request; the expected 21 follows from these four numbers alone.
        Assert.Equal(21, CInt(New Cart().CCcart_GrandTotal(16, 8, 2, 5)))
    End Sub
End Class
