' Builds HTML chart markup as strings: MakeChart emits a nested-table bar chart, while ZZT (bars),
' ZXT (lines) and BT (pie) emit a whole page of absolutely positioned VML shapes sized in pixels.
' Each chart method appends to its own StringBuilder and returns the text, so no state is shared
' between calls and they can be called in any order. ZZT and BT give each data row two colors from
' RAGB, which joins three hex parts from the parameterless getNum. ZZT and ZXT round their largest
' value up to the same kind of axis top, y1, and scale every shape against it. getRandomNum fills
' an array with distinct random integers through the overloaded getNum, which redraws on repeats.
Imports System.Text

''' <summary>
''' Holds no fields, so each method depends only on its arguments and on the random generators it
''' creates.
''' </summary>
Public Class ChartFormat


    ''' <summary>
    ''' Scales every value so the largest bar is MaxHeight tall, lays the bars out as one table row
    ''' and puts the labels in the row below. The parameters are untyped, so comparisons and
    ''' arithmetic on them are late-bound. On bad sizes or mismatched arrays it returns an error
    ''' sentence instead of markup, so callers must check the text.
    ''' </summary>
    Function MakeChart(ByVal Title, ByVal NumArray(), ByVal LabelArray(), ByVal Color, ByVal Bgcolor, ByVal BorderSize, ByVal MaxHeight, ByVal MaxWidth, ByVal AddValues) As String
        '========================PARAMETERS==================================
        'Title          Heading shown above the bars
        'NumArray       an array of values to use in the chart ex. =ARRAY(IF(TEST=1,8,7),5,15,2)
        'LabelArray     an array of values to use for label
        'Color          Bar color, or 0 for the default colors
        'Bgcolor        Background color for the chart
        'BorderSize     The value of the border
        'MaxHeight      Maximum height of the bars
        'MaxWidth       Maximum width of the bars
        'AddValues      Add value to the bars True/False

        Dim maxlen
        ' All markup is collected here and turned into the return value only on the success path.
        Dim strbuffer As New System.Text.StringBuilder

        'Default bar colors
        Dim BarColor() = {"red", "blue", "yellow", "navy", "orange", "purple", "green"}
        Dim Ind As Integer
        Dim x As Integer

        ' And does not short-circuit, so both sizes and both UBound calls are always evaluated;
        ' LabelArray and NumArray must have the same upper bound.
        If MaxHeight > 0 And MaxWidth > 0 And UBound(LabelArray) = UBound(NumArray) Then

            Dim ChartValues
            ' Array assignment copies the reference, so ChartValues and NumArray are the same
            ' array.
            ChartValues = NumArray
            Dim Maxnum
            ' Starts at 0, so values at or below zero never raise the maximum.
            Maxnum = 0
            maxlen = 0

            ' An outer table carries the background color and border; the inner borderless table
            ' holds the bars and labels.
            strbuffer.Append("<TABLE bgcolor='" & Bgcolor & "' border='" & BorderSize & "'><tr><td>" & _
                             "<TABLE border='0' cellspacing='1' cellpadding='0'>" & vbNewLine)


            ' Each value is converted to Double for this comparison, so Maxnum keeps its fraction.
            For Each TMP As Double In ChartValues
                If TMP > Maxnum Then Maxnum = TMP
            Next
            Dim PERINCNUM
            Dim INCHEIGHT()

            ' Pixels per unit of value. For MaxHeight 100 and values 8,5,20,2, Maxnum is 20 and
            ' PERINCNUM is 5, giving heights 40, 25, 100 and 10.
            PERINCNUM = MaxHeight / Maxnum

            For Ind = 0 To UBound(ChartValues)
                ' The largest value is set to MaxHeight directly rather than by the product. ReDim
                ' Preserve grows INCHEIGHT one slot per pass, so it ends with the same bounds as
                ' ChartValues.
                If ChartValues(Ind) = Maxnum Then
                    ReDim Preserve INCHEIGHT(Ind)
                    INCHEIGHT(Ind) = MaxHeight
                Else
                    ReDim Preserve INCHEIGHT(Ind)
                    INCHEIGHT(Ind) = ChartValues(Ind) * PERINCNUM
                End If
            Next


            ' The heading cell spans one column per value; + binds tighter than &, so UBound + 1
            ' is added before it is joined into the text.
            strbuffer.Append("<TR><TH colspan='" & UBound(ChartValues) + 1 & "'><FONT FACE='Verdana, Arial, Helvetica' SIZE='1'><U>" & Title & "</TH></TR>" & vbNewLine & "<TR>" & vbNewLine)
            For Ind = 0 To UBound(ChartValues)
                ' Each value gets a bottom-aligned cell holding a one-cell table of width
                ' MaxWidth; the bar is that cell's colored, fixed-height td.
                strbuffer.Append(vbTab & "<TD valign='bottom' align='center' ><FONT FACE='Verdana, Arial, Helvetica' SIZE='1'><table border='0' cellpadding='0' width='" & MaxWidth & "'><tr><tr><td valign='bottom' bgcolor='")
                ' Any non-zero Color is written as given for every bar; otherwise the palette is
                ' cycled by index.
                If Not (Color Is Nothing OrElse CStr(Color) = "0") Then
                    strbuffer.Append(Color)
                Else
                    strbuffer.Append(BarColor(Ind Mod (UBound(BarColor) + 1)))
                End If
                ' The bar height is rounded to two decimals. The 1-by-1 image keeps the cell from
                ' being empty.
                strbuffer.Append("' height='" & Math.Round(INCHEIGHT(Ind), 2) & "'><img src='chart.gif' width='1' height='1'></td></tr></table>")

                ' When AddValues is true, the raw value is printed under its bar.
                If AddValues Then
                    strbuffer.Append("<BR>" & ChartValues(Ind))
                End If
                strbuffer.Append("</TD>" & vbNewLine)
            Next
            strbuffer.Append("</TR>" & vbNewLine)

            ' Finds the longest label length; it is used to pad every label to a similar width.
            For Each TMP As String In LabelArray
                If Len(TMP) >= maxlen Then maxlen = Len(TMP)
            Next

            For Each TMP As String In LabelArray
                strbuffer.Append(vbTab & "<TD align='center'><FONT FACE='Verdana, Arial, Helvetica' SIZE='1'><B> ")
                ' The loop runs from 0, so it writes Round(difference / 2) + 1 spaces on each
                ' side. Math.Round rounds halves to even: with maxlen 7 and label "ab", 5 / 2 =
                ' 2.5 rounds to 2, so 3 spaces go on each side.
                For x = 0 To Math.Round((maxlen - Len(TMP)) / 2)
                    strbuffer.Append(" ")
                Next
                ' When the longest label has an odd length, one extra space goes before every
                ' label.
                If maxlen Mod 2 <> 0 Then strbuffer.Append(" ")
                strbuffer.Append(TMP)
                For x = 0 To Math.Round((maxlen - Len(TMP)) / 2)
                    strbuffer.Append(" ")
                Next
                strbuffer.Append(" </TD>" & vbNewLine)
            Next


            ' Closes the inner table, then the outer cell, row and table opened at the start.
            strbuffer.Append("</TABLE></td></tr></table>" & vbNewLine)

            MakeChart = strbuffer.ToString

        Else

            ' The message is returned as the function value, not raised, so it would appear
            ' wherever the chart would have been placed.
            MakeChart = "Error Function Makechart: maxwidth and maxlength have to be greater then 0 or number of labels not equal to number of values"

        End If

    End Function


    ''' <summary>
    ''' Draws a 3D bar chart from total, a 2-D array whose rows 1 to UBound hold a value in column 1
    ''' and a label in column 2; row 0 is skipped. table_type "A" gives vertical bars and "B"
    ''' horizontal ones; any other value leaves only the background and the two axes.
    ''' </summary>
    Function ZZT(ByVal total, ByVal table_x, ByVal table_y, ByVal thickness, ByVal table_width, ByVal all_width, ByVal all_height, ByVal table_type) As String
        Dim count As Integer
        Dim kuan, kuan1, gao As Decimal
        Dim colortype As String
        Dim usertop As Decimal
        Dim avg As Decimal
        Dim strbuffer As New System.Text.StringBuilder
        ' Page header that declares the VML and Office namespaces and binds their elements to the
        ' VML behavior; ZXT and BT emit the same header.
        strbuffer.Append("<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""><!--[if !mso]><style>v\:*         { behavior: url(#default#VML) }" & _
                         "o\:*         { behavior: url(#default#VML) }" & _
                         ".shape       { behavior: url(#default#VML) }</style><![endif]-->" & _
                         "<head><meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">" & _
                         "<title></title><style>TD {" & vbTab & "FONT-SIZE: 9pt}</style></head>" & _
                         "<body topmargin=5 leftmargin=0 scroll=AUTO>")
        ' colortype colors the grid and depth lines. usertop is the left margin, in pixels, for
        ' the axis labels, and everything in the plot is shifted right by it. kuan is half the bar
        ' thickness and is used as the grid's depth offset.
        colortype = "#69f"
        usertop = 70
        kuan = thickness / 2
        ' Each data row gets two random colors, which are used as the two ends of its gradient;
        ' row 0 is left empty.
        Dim avgcolor(0 To UBound(total), 0 To 2) As String
        For count = 1 To UBound(total)
            avgcolor(count, 1) = RAGB()
            avgcolor(count, 2) = RAGB()
        Next
        Dim maxValue As Decimal
        maxValue = 0
        ' Only column 1 is scanned, so the axis is scaled to the largest value.
        For count = 1 To UBound(total)
            If maxValue < total(count, 1) Then
                maxValue = total(count, 1)
            End If
        Next
        ' Int drops the fraction, so CStr gives only digits for Mid and Len to read. maxValue starts
        ' at 0 and is never negative here.
        maxValue = Int(maxValue)
        Dim secondDigit, y1 As Decimal
        ' Picks the axis top y1 from the leading digits. 237 has second digit 3, so y1 = (2 + 0.5)
        ' * 100 = 250; 280 has second digit 8, so y1 = (2 + 1) * 100 = 300; 10 gives 15. Maxima up
        ' to 4 give 5, and 5 to 9 give 10.
        If maxValue > 9 Then
            secondDigit = Mid(CStr(maxValue), 2, 1)
            If secondDigit > 4 Then
                y1 = (Int(maxValue / 10 ^ (Len(CStr(maxValue)) - 1)) + 1) * 10 ^ (Len(CStr(maxValue)) - 1)
            Else
                y1 = (Int(maxValue / 10 ^ (Len(CStr(maxValue)) - 1)) + 0.5) * 10 ^ (Len(CStr(maxValue)) - 1)
            End If
        Else
            If maxValue > 4 Then y1 = 10 Else y1 = 5
        End If
        Dim x As Decimal
        ' x is the tick label; in type A it counts down from y1 in steps of y1 / 5.
        x = y1
        ' The gradient background sits behind everything (z-index -1), offset right by the label
        ' margin.
        strbuffer.Append("<!--[if gte vml 1]><v:rect id='_x0000_s1027' alt='' style='position:absolute;" & _
                         "left:" & (table_x + usertop) & "px;top:" & table_y & "px;" & _
                         "width:" & all_width & "px;height:" & all_height & "px;z-index:-1' fillcolor='#9cf' stroked='f'><v:fill rotate='t' angle='-45' focus='100%' type='gradient'/></v:rect><![endif]-->")


        ' Draws the horizontal axis along the bottom of the plot, then the vertical axis at its
        ' left edge.
        strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + usertop) & "px," & table_y + all_height & "px' to='" & (table_x + all_width + usertop) & "px," & table_y + all_height & "px'/><![endif]-->")
        strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + usertop) & "px," & table_y & "px' to='" & (table_x + usertop) & "px," & (table_y + all_height) & "px'/><![endif]-->")


        Select Case table_type
            Case "A"
                ' kuan1 is the gap left for each bar. With all_width 500, table_width 40 and 5
                ' rows, kuan1 = (500 - 200) / 5 = 60.
                kuan1 = (all_width - table_width * UBound(total)) / UBound(total)
                strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + usertop + kuan) & "px," & table_y & "px' to='" & (table_x + usertop + kuan) & "px," & (table_y + all_height - kuan) & "px' strokecolor='" & colortype & "'/><![endif]-->")
                ' Draws five grid levels from the top down. With all_height 300 the step is 60, so
                ' count takes 0, 60, 120, 180 and 240, labelled y1 down to y1 / 5; the bottom
                ' level gets no label. Each pass draws a short diagonal for depth, a grid line
                ' across, a 15 px tick left of the axis and a right-aligned label.
                For count = 0 To all_height - 1 Step all_height / 5
                    strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + usertop) & "px," & (table_y + all_height - kuan - count) & "px' to='" & (table_x + usertop + kuan) & "px," & (table_y + all_height - count) & "px' strokecolor='" & colortype & "'/><![endif]-->")
                    strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + usertop + kuan) & "px," & (table_y + all_height - kuan - count) & "px' to='" & (table_x + all_width + usertop) & "px," & (table_y + all_height - kuan - count) & "px' strokecolor='" & colortype & "'/><![endif]-->")
                    strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + (usertop - 15)) & "px," & (table_y + count) & "px' to='" & (table_x + usertop) & "px," & (table_y + count) & "px'/><![endif]-->")
                    strbuffer.Append("<!--[if gte vml 1]>")
                    strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & table_x & "px;top:" & (table_y + count) & "px;width:" & usertop & "px;height:18px;z-index:1'>")
                    strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='right'>" & x & "</td></tr></table></v:textbox></v:shape><![endif]-->")
                    x = x - y1 / 5
                Next
                For count = 1 To UBound(total)
                    ' Left edge of bar count: half a gap, then one gap and one bar width for each
                    ' earlier bar. With the numbers above, bar 2 starts at table_x + 70 + 30 +
                    ' 100.
                    avg = table_x + usertop + kuan1 / 2 + kuan1 * (count - 1) + table_width * (count - 1)
                    strbuffer.Append("<v:rect id='_x0000_s1025' alt='' style='position:absolute;left:")
                    strbuffer.Append(avg.ToString)
                    strbuffer.Append("px;top:")
                    ' The top is pushed down by the part of the height the value does not fill.
                    ' With all_height 300, y1 250 and value 200, the top is table_y + 60 and the
                    ' height is 240, so every bar ends on the axis.
                    strbuffer.Append(CStr(table_y + all_height * (1 - total(count, 1) / y1)))
                    strbuffer.Append("px;width:" & table_width & "px;height:" & all_height * (total(count, 1) / y1) & "px;z-index:1' fillcolor='" & avgcolor(count, 2) & "'>")
                    strbuffer.Append("<v:fill color2='" & avgcolor(count, 1) & "' rotate='t' type='gradient'/>")
                    ' The extrusion gives the bar a depth of thickness points in its second color.
                    strbuffer.Append("<o:extrusion v:ext='view' backdepth='" & thickness & "pt' color='" & avgcolor(count, 2) & "' on='t'/>")
                    strbuffer.Append("</v:rect>")
                    ' The value label is placed table_width pixels above the top of the bar.
                    strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & avg & "px;top:" & (table_y + all_height * (1 - total(count, 1) / y1) - table_width) & "px;width:" & (kuan1 + 15) & "px;height:18px;z-index:1'>")
                    ' The title attribute joins label and value with no separator and no quotes.
                    strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='center'><a title=" & total(count, 2) & total(count, 1) & ">" & total(count, 1) & "<a></td></tr></table></v:textbox></v:shape>")
                    ' The category label sits just under the axis, centered over the gap and bar,
                    ' which are kuan1 + table_width wide.
                    strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & (avg - kuan1 / 2) & "px;top:" & (table_y + all_height + 1) & "px;width:" & (kuan1 + table_width) & "px;height:30px;z-index:1'>")
                    strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='center'><a title=" & total(count, 2) & total(count, 1) & ">" & total(count, 2) & "<a></td></tr></table></v:textbox></v:shape>")
                Next
            Case "B"
                ' In type B, gao is the vertical gap per bar, found like kuan1 but from the
                ' height.
                gao = (all_height - table_width * UBound(total)) / UBound(total)
                ' Horizontal bars read left to right, so the labels start at y1 / 5 and count up.
                x = y1 / 5
                strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + usertop + kuan) & "px," & (table_y + all_height - kuan) & "px' to='" & (table_x + usertop + all_width) & "px," & (table_y + all_height - kuan) & "px' strokecolor='" & colortype & "'/><![endif]-->")
                ' Five vertical grid positions across the width. Each label is placed at the end
                ' of its segment (count + all_width / 5) and moved left by its own width, so its
                ' right-aligned text ends at the tick.
                For count = 0 To all_width - 1 Step all_width / 5
                    strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + usertop + count) & "px," & (table_y + all_height - kuan) & "px' to='" & (table_x + usertop + kuan + count) & "px," & (table_y + all_height) & "px' strokecolor='" & colortype & "'/><![endif]-->")
                    strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + usertop + kuan + count) & "px," & (table_y + all_height - kuan) & "px' to='" & (table_x + usertop + kuan + count) & "px," & (table_y) & "px' strokecolor='" & colortype & "'/><![endif]-->")
                    strbuffer.Append("<!--[if gte vml 1]><v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + usertop + count + all_width / 5) & "px," & (table_y + all_height) & "px' to='" & (table_x + usertop + count + all_width / 5) & "px," & (table_y + all_height + 15) & "px'/><![endif]-->")
                    strbuffer.Append("<!--[if gte vml 1]>")
                    strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & (table_x + usertop + count + all_width / 5 - usertop) & "px;top:" & (table_y + all_height) & "px;width:" & usertop & "px;height:18px;z-index:1'>")
                    strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='right'>" & x & "</td></tr></table></v:textbox></v:shape><![endif]-->")
                    x = x + y1 / 5
                Next
                For count = 1 To UBound(total)
                    ' Here avg is the bar's top offset below table_y, built from gaps and bar
                    ' heights just as the type A left edge is built from widths.
                    avg = gao / 2 + gao * (count - 1) + table_width * (count - 1)
                    strbuffer.Append("<v:rect id='_x0000_s1025' alt='' style='position:absolute;left:")
                    strbuffer.Append(CStr(table_x + usertop))
                    strbuffer.Append("px;top:")
                    strbuffer.Append(CStr(table_y + avg))
                    ' Bar length is all_width scaled by value / y1, so a value equal to y1 fills
                    ' the plot.
                    strbuffer.Append("px;width:" & (all_width * (total(count, 1) / y1)) & "px;height:" & table_width & "px;z-index:1' fillcolor='" & avgcolor(count, 2) & "'>")
                    strbuffer.Append("<v:fill color2='" & avgcolor(count, 1) & "' rotate='t' angle='-90' focus='100%' type='gradient'/>")
                    strbuffer.Append("<o:extrusion v:ext='view' backdepth='" & thickness & "pt' color='" & avgcolor(count, 2) & "' on='t'/>")
                    strbuffer.Append("</v:rect>")
                    ' The value label starts just past the bar's end, plus half the thickness to
                    ' clear the extrusion.
                    strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & (table_x + usertop + all_width * (total(count, 1) / y1) + thickness / 2) & "px;top:" & (table_y + avg) & "px;width:" & (gao + 35) & "px;height:18px;z-index:1'>")
                    strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='center'><a title=" & total(count, 2) & total(count, 1) & ">" & total(count, 1) & "<a></td></tr></table></v:textbox></v:shape>")
                    ' The category label sits in the left margin, level with its bar.
                    strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & table_x & "px;top:" & (table_y + avg) & "px;width:" & usertop & "px;height:18px;z-index:1'>")
                    strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='right'><a title=" & total(count, 2) & total(count, 1) & ">" & total(count, 2) & "<a></td></tr></table></v:textbox></v:shape>")
                Next
        End Select
        strbuffer.Append("</body></html>")
        ZZT = strbuffer.ToString
    End Function

    ''' <summary>
    ''' Draws one polyline per series over a shared grid. In total, rows 1 to UBound hold a category
    ''' label in column 0 and one value per series in columns 1 to line_no. Row 0, columns 1 to
    ''' line_no, each hold a comma-separated settings string: color, stroke weight, dash code,
    ''' marker code and legend name.
    ''' </summary>
    Function ZXT(ByVal total, ByVal table_x, ByVal table_y, ByVal all_width, ByVal all_height, ByVal line_no) As String
        ' gao is never assigned, so it is 0 and the grid lines start right at the axes.
        Dim count, count2, kuan, gao As Integer
        Dim colortype As String
        Dim trim As String()
        Dim childtotal
        Dim buttontop As Integer
        Dim x1, x2, y, y2 As Integer
        Dim strbuffer As New System.Text.StringBuilder
        strbuffer.Append("<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""><!--[if !mso]><style>v\:*         { behavior: url(#default#VML) }" & _
                         "o\:*         { behavior: url(#default#VML) }" & _
                         ".shape       { behavior: url(#default#VML) }</style><![endif]-->" & _
                         "<head><meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">" & _
                         "<title></title><style>TD {" & vbTab & "FONT-SIZE: 9pt}</style></head>" & _
                         "<body topmargin=5 leftmargin=0 scroll=AUTO>")

        colortype = "#69f"
        ' kuan is the pixel margin for the axis labels; the plot starts this far right of table_x.
        kuan = 70
        Dim maxValue As Decimal
        maxValue = 0
        ' The axis top is taken from the largest value across all series, then rounded up the same
        ' way as in ZZT.
        For count = 1 To UBound(total)
            For count2 = 1 To line_no
                If maxValue < total(count, count2) Then
                    maxValue = total(count, count2)
                End If
            Next
        Next
        maxValue = Int(maxValue)
        Dim secondDigit, y1 As Decimal
        If maxValue > 9 Then
            secondDigit = Mid(CStr(maxValue), 2, 1)
            If secondDigit > 4 Then
                y1 = (Int(maxValue / 10 ^ (Len(CStr(maxValue)) - 1)) + 1) * 10 ^ (Len(CStr(maxValue)) - 1)
            Else
                y1 = (Int(maxValue / 10 ^ (Len(CStr(maxValue)) - 1)) + 0.5) * 10 ^ (Len(CStr(maxValue)) - 1)
            End If
        Else
            If maxValue > 4 Then y1 = 10 Else y1 = 5
        End If
        Dim x As Decimal
        x = y1

        ' Unlike ZZT, these shapes are not wrapped in conditional comments.
        strbuffer.Append("<v:rect id='_x0000_s1027' alt='' style='position:absolute;" & _
                         "left:" & table_x + kuan & "px;top:" & table_y & "px;" & _
                         "width:" & all_width & "px;height:" & all_height & "px;z-index:-1' fillcolor='#9cf' stroked='f'><v:fill rotate='t' angle='-45' focus='100%' type='gradient'/></v:rect>")

        ' Five grid levels with labels counting down from y1, using the same step scheme as ZZT
        ' type A.
        For count = 0 To all_height - 1 Step all_height / 5
            strbuffer.Append("<v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + kuan + gao) & "px," & (table_y + all_height - gao - count) & "px' to='" & (table_x + all_width + kuan) & "px," & (table_y + all_height - gao - count) & "px' strokecolor='" & colortype & "'/>")
            strbuffer.Append("<v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + (kuan - 15)) & "px," & (table_y + count) & "px' to='" & (table_x + kuan) & "px," & (table_y + count) & "px'/>")
            strbuffer.Append("")
            strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & table_x & "px;top:" & (table_y + count) & "px;width:" & kuan & "px;height:18px;z-index:1'>")
            strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='right'>" & x & "</td></tr></table></v:textbox></v:shape>")
            x = x - y1 / 5
        Next
        strbuffer.Append("<v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + kuan) & "px," & (table_y + all_height) & "px' to='" & (table_x + all_width + kuan) & "px," & (table_y + all_height) & "px'/>")
        strbuffer.Append("<v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + kuan) & "px," & table_y & "px' to='" & (table_x + kuan) & "px," & (table_y + all_height) & "px'/>")
        ' childtotal becomes a 2-D array indexed by series and setting; row 0 and column 0 stay
        ' unused.
        ReDim childtotal(line_no, 5)
        For count = 1 To line_no
            ' Each settings string must split into at least five parts, or the index reads below
            ' fail.
            trim = Split(total(0, count), ",")
            childtotal(count, 1) = trim(0)
            childtotal(count, 2) = trim(1)
            childtotal(count, 3) = trim(2)
            childtotal(count, 4) = trim(3)
            childtotal(count, 5) = trim(4)
        Next

        ' Each series draws one segment between each pair of neighboring points, n - 1 segments
        ' for n rows. Points are all_width / n apart starting at the axis: with all_width 400 and
        ' 4 rows, x offsets are 0, 100, 200, 300. With y1 50, all_height 300 and value 20, y is
        ' table_y + 30 * 6 = table_y + 180. The coordinates are Integer, so they are rounded on
        ' assignment.
        For count2 = 1 To line_no
            For count = 1 To UBound(total) - 1
                x1 = table_x + kuan + all_width * (count - 1) / UBound(total)
                y = table_y + (y1 - total(count, count2)) * (all_height / y1)
                x2 = table_x + kuan + all_width * count / UBound(total)
                y2 = table_y + (y1 - total(count + 1, count2)) * (all_height / y1)

                strbuffer.Append("<v:line id=""_x0000_s1025"" alt="""" style='position:absolute;left:0;text-align:left;top:0;z-index:1' from=""" & x1 & "px," & y & "px"" to=""" & x2 & "px," & y2 & "px"" coordsize=""21600,21600"" strokecolor=""" & childtotal(count2, 1) & """ strokeweight=""" & childtotal(count2, 2) & """>")
                ' Dash code 1, or any code not listed, adds no stroke element, so the line stays
                ' solid.
                Select Case childtotal(count2, 3)
                    Case 1
                    Case 2
                        strbuffer.Append("<v:stroke dashstyle='1 1'/>")
                    Case 3
                        strbuffer.Append("<v:stroke dashstyle='dash'/>")
                    Case 4
                        strbuffer.Append("<v:stroke dashstyle='dashDot'/>")
                    Case 5
                        strbuffer.Append("<v:stroke dashstyle='longDash'/>")
                    Case 6
                        strbuffer.Append("<v:stroke dashstyle='longDashDot'/>")
                    Case 7
                        strbuffer.Append("<v:stroke dashstyle='longDashDotDot'/>")
                End Select
                strbuffer.Append("</v:line>" & vbCr)
                ' Marker code 2 draws a 4 px square and 3 a 4 px circle, centered on the segment's
                ' start point.
                Select Case childtotal(count2, 4)
                    Case 1
                    Case 2
                        strbuffer.Append("<v:rect id=""_x0000_s1027"" style='position:absolute;left:" & (x1 - 2) & "px;top:" & (y - 2) & "px;width:4px;height:4px; z-index:2' fillcolor=""" & childtotal(count2, 1) & """ strokecolor=""" & childtotal(count2, 1) & """/>" & vbCr)
                    Case 3
                        strbuffer.Append("<v:oval id=""_x0000_s1026"" style='position:absolute;left:" & (x1 - 2) & "px;top:" & (y - 2) & "px;width:4px;height:4px;z-index:1' fillcolor=""" & childtotal(count2, 1) & """ strokecolor=""" & childtotal(count2, 1) & """/>" & vbCr)
                End Select
            Next
            ' Segments mark only their start point, so the last point of the series is marked here
            ' using the final x2 and y2.
            Select Case childtotal(count2, 4)
                Case 1
                Case 2
                    strbuffer.Append("<v:rect id=""_x0000_s1027"" style='position:absolute;left:" & (x2 - 2) & "px;top:" & (y2 - 2) & "px;width:4px;height:4px; z-index:2' fillcolor=""" & childtotal(count2, 1) & """ strokecolor=""" & childtotal(count2, 1) & """/>" & vbCr)
                Case 3
                    strbuffer.Append("<v:oval id=""_x0000_s1026"" style='position:absolute;left:" & (x2 - 2) & "px;top:" & (y2 - 2) & "px;width:4px;height:4px;z-index:1' fillcolor=""" & childtotal(count2, 1) & """ strokecolor=""" & childtotal(count2, 1) & """/>" & vbCr)
            End Select

        Next
        ' Draws a tick under each point's x position and places the category label from column 0
        ' to the right of it, in a box one point-spacing wide.
        For count = 1 To UBound(total)
            strbuffer.Append("<v:line id='_x0000_s1027' alt='' style='position:absolute;left:0;text-align:left;top:0;flip:y;z-index:-1' from='" & (table_x + kuan + all_width * (count - 1) / UBound(total)) & "px," & (table_y + all_height) & "px' to='" & (table_x + kuan + all_width * (count - 1) / UBound(total)) & "px," & (table_y + all_height + 15) & "px'/>")
            strbuffer.Append("")
            strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & (table_x + kuan + all_width * (count - 1) / UBound(total)) & "px;top:" & (table_y + all_height) & "px;width:" & (all_width / UBound(total)) & "px;height:18px;z-index:1'>")
            strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='left'>" & total(count, 0) & "</td></tr></table></v:textbox></v:shape>")
        Next
        buttontop = 30
        ' The legend is 30 px per series plus 20 px; 3 series give 110 px. It starts 20 px right of
        ' the plot, which begins kuan px right of table_x.
        strbuffer.Append("<v:rect id='_x0000_s1025' style='position:absolute;left:" & (table_x + kuan + all_width + 20) & "px;top:" & table_y & "px;width:100px;height:" & line_no * buttontop + 20 & "px;z-index:1'/>")
        ' Each legend entry has the series name, then a 30-by-20 swatch in the series color, one
        ' row every 30 px.
        For count = 1 To line_no
            strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & (table_x + kuan + all_width + 25) & "px;top:" & (table_y + 10 + (count - 1) * buttontop) & "px;width:60px;height:" & buttontop & "px;z-index:1'>")
            strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='left'>" & childtotal(count, 5) & "</td></tr></table></v:textbox></v:shape>")
            strbuffer.Append("<v:rect id='_x0000_s1040' alt='' style='position:absolute;left:" & (table_x + kuan + all_width + 80) & "px;top:" & (table_y + 10 + (count - 1) * buttontop + 4) & "px;width:30px;height:20px;z-index:1' fillcolor='" & childtotal(count, 1) & "'><v:fill color2='" & childtotal(count, 1) & "' rotate='t' focus='100%' type='gradient'/></v:rect>")
        Next

        strbuffer.Append("</body></html>")
        ZXT = strbuffer.ToString
    End Function
    ''' <summary>
    ''' Draws a pie chart from total, whose rows 1 to UBound hold a label in column 0 and a value in
    ''' column 1. Every slice is its own shape covering the same box, so the slices overlap into one
    ''' pie. Type "A" adds a legend box with percentages; type "B" adds leader lines with labels.
    ''' </summary>
    Function BT(ByVal total, ByVal table_x, ByVal table_y, ByVal all_width, ByVal all_height, ByVal table_type) As String
        Dim count As Integer
        Dim pi As Decimal
        Dim childtotal As Decimal
        Dim angle As Decimal
        Dim x, y, x2, y2, x3, x4 As Decimal
        Dim buttontop As Integer
        Dim strbuffer As New System.Text.StringBuilder
        strbuffer.Append("<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""><!--[if !mso]><style>v\:*         { behavior: url(#default#VML) }" & _
                         "o\:*         { behavior: url(#default#VML) }" & _
                         ".shape       { behavior: url(#default#VML) }</style><![endif]-->" & _
                         "<head><meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">" & _
                         "<title></title><style>TD {" & vbTab & "FONT-SIZE: 9pt}</style></head>" & _
                         "<body topmargin=5 leftmargin=0 scroll=AUTO>")
        buttontop = 30
        Dim avgcolor(0 To UBound(total), 0 To 2) As String

        ' Two random colors per slice: the fill and the gradient's second color.
        For count = 1 To UBound(total)
            avgcolor(count, 1) = RAGB()
            avgcolor(count, 2) = RAGB()
        Next
        Dim valueSum As Decimal
        valueSum = 0
        For count = 1 To UBound(total)
            ' Every slice and percentage divides by this sum.
            valueSum = valueSum + total(count, 1)
        Next
        Dim drawnShare As Decimal
        drawnShare = 0
        ' The path is an elliptic arc from the center of the 1500-by-1400 coordinate box, with
        ' radii reaching its edges. The start and sweep are the running share and the slice's
        ' share, both multiplied by the same constant and truncated by Int. For values 30, 10, 60,
        ' the slices start at shares 0, 0.3 and 0.4 and sweep 0.3, 0.1 and 0.6.
        For count = 1 To UBound(total)
            strbuffer.Append("<v:shape id='_x0000_s1025' alt='' style='position:absolute;" & _
                             "left:" & table_x & "px;top:" & table_y & "px;" & _
                             "width:" & all_width & "px;height:" & all_height & "px;z-index:1' " & _
                             "coordsize='1500,1400' " & _
                             "o:spt='100' adj='0,,0' " & _
                             "path='m750,700ae750,700,750,700," & Int(23592960 * drawnShare) & "," & _
                             Int(23592960 * total(count, 1) / valueSum) & "xe' fillcolor='" & avgcolor(count, 1) & "' strokecolor='#FFFFFF'><v:fill color2='" & avgcolor(count, 2) & "' rotate='t' focus='100%' type='gradient'/><v:stroke joinstyle='round'/><v:formulas/><v:path o:connecttype='segments'/></v:shape>" & vbCr)
            ' The running share moves the next slice's start to where this one ends.
            drawnShare = drawnShare + (total(count, 1) / valueSum)
        Next
        ' Each legend row has the label, a swatch in the slice's colors and the percentage.
        ' FormatNumber with two decimals and a leading digit turns 30 of 100 into "30.00%".
        If table_type = "A" Then
            strbuffer.Append("<v:rect id='_x0000_s1025' style='position:absolute;left:" & (table_x + all_width + 20) & "px;top:" & (table_y + 20) & "px;width:100px;height:" & UBound(total) * buttontop + 20 & "px;z-index:1'/>")
            For count = 1 To UBound(total)
                strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & (table_x + all_width + 25) & "px;top:" & (table_y + 30 + (count - 1) * buttontop) & "px;width:60px;height:" & buttontop & "px;z-index:1'>")
                strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='left'><a title=" & total(count, 0) & total(count, 1) & ">" & total(count, 0) & "<a></td></tr></table></v:textbox></v:shape>")
                strbuffer.Append("<v:rect id='_x0000_s1040' alt='' style='position:absolute;left:" & (table_x + all_width + 80) & "px;top:" & (table_y + 30 + (count - 1) * buttontop + 3) & "px;width:30px;height:20px;z-index:1' fillcolor='" & avgcolor(count, 1) & "'><v:fill color2='" & avgcolor(count, 2) & "' rotate='t' focus='100%' type='gradient'/></v:rect>")
                strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & (table_x + all_width + 110) & "px;top:" & (table_y + 30 + (count - 1) * buttontop) & "px;width:60px;height:" & buttontop & "px;z-index:1'>")
                strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='left'>" & FormatNumber(total(count, 1) * 100 / valueSum, 2, TriState.True) & "%</td></tr></table></v:textbox></v:shape>")
            Next
        End If
        If table_type = "B" Then
            pi = 3.14159265358979D
            childtotal = 0
            For count = 1 To UBound(total)
                ' The angle points at the middle of the slice: 2π times (half its share plus the
                ' share before it). For the first slice of 30, 10, 60 that is 2π * 0.15, about
                ' 0.94 radians.
                angle = pi * 2 * (total(count, 1) / (valueSum * 2) + childtotal)
                ' The dot sits 3/8 of the box size from the center and the elbow at 3/4. y
                ' subtracts the sine because page y grows downward.
                x = table_x + all_width / 2 + Math.Cos(angle) * all_width * 3 / 8
                y = (table_y + all_height / 2) - Math.Sin(angle) * all_height * 3 / 8
                x2 = table_x + all_width / 2 + Math.Cos(angle) * all_width * 3 / 4
                y2 = (table_y + all_height / 2) - Math.Sin(angle) * all_height * 3 / 4
                ' On the right half the horizontal stub runs 20 px right and the label starts at
                ' its end; on the left half it runs 20 px left and the 100 px label box ends
                ' there.
                If x2 > table_x + all_width / 2 Then
                    x3 = x2 + 20
                    x4 = x3
                Else
                    x3 = x2 - 20
                    x4 = x3 - 100
                End If
                strbuffer.Append("<v:oval id='_x0000_s1027' style='position:absolute;left:" & (x - 2) & "px;top:" & y - 2 & "px;width:4px;height:4px; z-index:2' fillcolor='#111111' strokecolor='#111111'/>" & vbCr)
                strbuffer.Append("<v:line id='_x0000_s1025' alt='' style='position:absolute;left:0;text-align:left;top:0;z-index:1' from='" & x & "px," & y & "px' to='" & x2 & "px," & y2 & "px' coordsize='21600,21600' strokecolor='#111111' strokeweight='1px'></v:line>")
                strbuffer.Append("<v:line id='_x0000_s1025' alt='' style='position:absolute;left:0;text-align:left;top:0;z-index:1' from='" & x2 & "px," & y2 & "px' to='" & x3 & "px," & y2 & "px' coordsize='21600,21600' strokecolor='#111111' strokeweight='1px'></v:line>")
                strbuffer.Append("<v:shape id='_x0000_s1025' type='#_x0000_t202' alt='' style='position:absolute;left:" & x4 & "px;top:" & (y2 - 10) & "px;width:100px;height:20px;z-index:1'>")
                strbuffer.Append("<v:textbox inset='0px,0px,0px,0px'><table cellspacing='3' cellpadding='0' width='100%' height='100%'><tr><td align='left'><a title=" & total(count, 0) & total(count, 1) & ">" & total(count, 0) & "<a> " & FormatNumber(total(count, 1) * 100 / valueSum, 2, TriState.True) & "%</td></tr></table></v:textbox></v:shape>")
                ' Running share used by the next slice's angle, kept in step with the drawnShare
                ' loop above.
                childtotal = childtotal + total(count, 1) / valueSum
            Next
        End If
        strbuffer.Append("</body></html>")
        BT = strbuffer.ToString
    End Function

    'random RGB:
    Public Function RAGB() As String
        ' Joins three hex parts with a leading "#". Convert.ToString in base 16 gives lowercase
        ' digits without padding, so 200 becomes "c8" and 10 becomes "a".
        Dim str As String = "#" + getNum() + getNum() + getNum()
        RAGB = str
    End Function

    'private functions:
    Private Function getNum() As String
        ' Creates a new Random for each part, seeded from Rnd scaled to the Integer range. Next(0,
        ' 254) excludes its upper bound, so each part is 0 to 253.
        Dim newRan As New Random(CInt(Rnd() * Integer.MaxValue))
        getNum = Convert.ToString(newRan.Next(0, 254), 16)
    End Function

    'get random number
    Public Function getRandomNum(ByVal num As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer()
        ' arrNum(num) has num + 1 slots, but the loop fills only 0 to num - 1, so the last slot
        ' keeps 0. Each draw comes from Next(minValue, maxValue), which excludes maxValue.
        Dim ranNum As New Random
        Dim tmpNum As Integer
        Dim arrNum(num) As Integer
        tmpNum = 0
        Dim i As Integer
        i = 0
        While i <= num - 1
            tmpNum = ranNum.Next(minValue, maxValue)
            ' With i = 0 this declares an empty array; otherwise it receives the i values drawn so
            ' far. The overload therefore compares only against earlier draws, never the unfilled
            ' zeros.
            Dim drawn(i - 1) As Integer
            Array.Copy(arrNum, drawn, i)
            ' With num 3 and range 1 to 5, draws of 2, 2 and 4 become, for example, 2, 4, 4
            ' redrawn to 1, so the filled slots stay distinct.
            arrNum(i) = getNum(drawn, tmpNum, minValue, maxValue, ranNum)
            i = i + 1
        End While
        getRandomNum = arrNum
    End Function

    'Get not repeat number
    Private Function getNum(ByVal arrNum() As Integer, ByVal tmp As Integer, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal ra As Random) As Integer
        Dim i As Integer
        i = 0
        ' Every slot is scanned. On a match a new number is drawn and the recursive call rescans
        ' the whole array before this scan continues. Only the values drawn so far are passed in.
        ' If the range has no unused value left, the recursion never ends and the stack overflows.
        While i <= (arrNum.Length - 1)
            ' A match replaces tmp with a value the recursive call has already checked against
            ' every slot; the outer loop then keeps scanning with that value.
            If arrNum(i) = tmp Then
                tmp = ra.Next(minValue, maxValue)
                tmp = getNum(arrNum, tmp, minValue, maxValue, ra)
            End If
            i = i + 1
        End While
        ' Only the candidate changes; the array passed in is read and never written.
        getNum = tmp
    End Function

End Class
