Public Class CartTests
    <Fact>
    Public Sub LineTotal()
        Dim c(14, 0)
        c(1, 0) = 2 : c(3, 0) = 3
        Assert.Equal(6, CInt(New TalveRex.Cart().CCcart_LineTotal(c, 0)))
    End Sub
End Class
