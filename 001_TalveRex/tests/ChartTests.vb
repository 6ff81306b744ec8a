Imports TalveRex

Public Class ChartTests
    <Fact>
    Public Sub HtmlAndVmlCharts()
        Dim c As New ChartFormat()
        ' Two values with two labels build an HTML chart, and both the title and the labels appear
        ' in the markup.
        Dim html = c.MakeChart("Sales", New Object() {10, 20}, New Object() {"Jan", "Feb"}, "", "white", 1, 100, 300, True)
        Assert.Contains("Sales", html)
        Assert.Contains("Feb", html)
        ' One value against two labels returns an error string instead of throwing.
        Assert.StartsWith("Error Function Makechart", c.MakeChart("Sales", New Object() {10}, New Object() {"Jan", "Feb"}, "", "white", 1, 100, 300, True))

        ' Index 0 is left empty in both dimensions; items 1 to 3 hold a value at 1 and a label at
        ' 2.
        Dim bars(3, 2) As Object
        bars(1, 1) = 30 : bars(1, 2) = "A1" : bars(2, 1) = 60 : bars(2, 2) = "B2" : bars(3, 1) = 90 : bars(3, 2) = "C3"
        For Each type In {"A", "B"}
            Dim zzt = c.ZZT(bars, 400, 300, 20, 30, 500, 400, type)
            Assert.Contains("<v:", zzt)
            Assert.Contains("C3", zzt)
            Assert.EndsWith("</body></html>", zzt)
            ' An empty fillcolor attribute would mean that some bar got no colour.
            Assert.DoesNotContain("fillcolor=''", zzt)
        Next

        Dim lines(2, 1) As Object
        ' Row 0 column 1 holds the series as one comma-separated spec; rows 1 and 2 hold a label
        ' at 0 and a value at 1.
        lines(0, 1) = "#ff0000,2,3,2,Sales" : lines(1, 0) = "Jan" : lines(1, 1) = 10 : lines(2, 0) = "Feb" : lines(2, 1) = 20
        Dim zxt = c.ZXT(lines, 400, 300, 500, 400, 1)
        Assert.Contains("dashstyle='dash'", zxt)
        Assert.Contains("Feb", zxt)
        ' The exact legend box pins the layout offsets for these sizes, so any change to them
        ' shows up here.
        Assert.Contains("left:990px;top:300px;width:100px", zxt)
        ' Sorting makes the check independent of order; four values with 0 twice pins both the
        ' count and the repeat.
        Assert.Equal({0, 0, 1, 2}, c.getRandomNum(3, 0, 3).OrderBy(Function(v) v).ToArray())

        Dim pie(2, 1) As Object
        pie(1, 0) = "Left" : pie(1, 1) = 1 : pie(2, 0) = "Right" : pie(2, 1) = 3
        Dim bt = c.BT(pie, 400, 300, 500, 400, "A")
        Assert.Contains("<v:shape", bt)
        ' The right slice is 3 of a total of 4, so 75 percent is expected somewhere in the markup.
        Assert.Contains("75", bt)
        Assert.DoesNotContain("fillcolor=''", bt)
        Assert.DoesNotContain("color2=''", bt)
        ' Each colour part may be a single hex digit, so the string is not always seven characters
        ' long.
        Assert.Matches("^#[0-9a-f]{1,2}[0-9a-f]{1,2}[0-9a-f]{1,2}$", c.RAGB())
    End Sub
End Class
