Imports TalveRex

Public Class StringTests
    <Fact>
    Public Sub MoneyFormatWritesAmountsInChinese()
        Dim m As New MoneyFormat()
        ' The yuan come from the integer part, and the jiao and fen from the two decimals.
        Assert.Equal("壹仟贰佰叁拾肆元伍角陆分", m.YtoC(1234.56D))
        Assert.Equal("壹仟贰佰叁拾肆", m.CChinese("1234"))
        ' CChinese takes only whole numbers: a decimal yields a message, and empty input yields
        ' empty output.
        Assert.Equal("无效的数字", m.CChinese("12.5"))
        Assert.Equal("", m.CChinese(""))
        ' More than two decimals returns a message instead of throwing.
        Assert.Equal("此函数只能转换小数点后有两位以内的数！", m.YtoC(12.345D))
        ' When there is no fen, the result ends in 整.
        Assert.Equal("壹拾贰元伍角整", m.YtoC(12.5D))
        Assert.Equal("壹拾贰元叁角肆分", m.YtoC(12.34D))
    End Sub

    <Fact>
    Public Sub NukeStringFunctions()
        ' Style 3 pads the month, day, hour, minute and second to two digits each.
        Assert.Equal("2024年03月05日 14点07分09秒", NukeString.FormatDate("2024-03-05 14:07:09", 3))
        ' Gives one initial per Chinese character; ASCII letters, spaces and digits pass through
        ' unchanged, as the next line shows.
        Assert.Equal("zhrmghg", NukeString.GB2Spell("中华人民共和国"))
        Assert.Equal("zwABC 1", NukeString.GB2Spell("中文ABC 1"))
        ' A Chinese character counts as 2 and an ASCII character as 1, so 中a is 3.
        Assert.Equal(3, NukeString.GetGBLength("中a"))
        Assert.Equal(5, CStr(NukeString.GetRandomNext(5)).Length)
        ' The window is 4 characters around the keyword, the keyword is wrapped in red, and
        ' "......" marks the text that was cut.
        Assert.Equal("中文<Font Color=Red>字</Font>符......", NukeString.GetSubStringKeyWordLength("中文字符串测试", "字", 4))
        ' Here the window is the last 10 characters, yet "......" still follows the end.
        Assert.Equal("......klmnopq<Font Color=Red>rs</Font>t......", NukeString.GetSubStringKeyWordLength("abcdefghijklmnopqrst", "rs", 10))
        ' The length counts characters, not bytes, and "..." is appended.
        Assert.Equal("中文字符...", NukeString.GetSubStringLength("中文字符串测试", 4))
        Assert.Equal("&lt;a&gt; &amp; &quot;b&quot;", NukeString.HTMLEncode("<a> & ""b"""))
        Assert.True(NukeString.IsDateTimeShort("2024-03-05") And NukeString.IsDecimal("1.5") And NukeString.IsEmail("a@b.com") And NukeString.IsGUID(Guid.NewGuid().ToString()) And NukeString.IsNumber("123"))
        Assert.False(NukeString.IsNumber("12a") Or NukeString.IsNumber("") Or NukeString.IsEmail("a@") Or NukeString.IsGUID("x"))
        Assert.Equal("壹仟贰佰叁拾肆元伍角陆分", NukeString.Money2RMB(1234.56))
        ' A run of zeros inside the number becomes a single 零, and trailing zeros vanish: 1050
        ' gives 壹仟零伍拾元 and 1000100 gives 壹佰万零壹佰元.
        Assert.Equal("壹仟零伍拾元|壹万零壹佰零壹元|壹佰万零壹佰元", NukeString.Money2RMB(1050) & "|" & NukeString.Money2RMB(10101) & "|" & NukeString.Money2RMB(1000100))
        Assert.Equal("壹亿贰仟叁佰肆拾伍万陆仟柒佰捌拾玖元|壹亿零壹元", NukeString.Money2RMB(123456789) & "|" & NukeString.Money2RMB(100000001))
        ' Each digit maps on its own, with ○ for zero.
        Assert.Equal("二○二四", NukeString.Number2ChineseUpper(2024))
    End Sub

    <Fact>
    Public Sub StringFormatFunctions()
        Dim f As New StringFormat()
        ' Spaces become &nbsp; and CRLF becomes <BR>.
        Assert.Equal("&lt;a&nbsp;b&gt;<BR>c", f.HTMLEncode("<a b>" & vbCrLf & "c"))
        Assert.Equal("<a>", f.HTMLDecode("&lt;a&gt;"))
        ' Input with LF line ends round-trips, including the empty line.
        Assert.Equal("a b" & vbLf & "c" & vbLf & vbLf & "d", f.HTMLDecode(f.HTMLEncode("a b" & vbLf & "c" & vbLf & vbLf & "d")))
        ' Chinese characters count double: 2+2+1+1+1 = 7.
        Assert.Equal(7, f.strLength("中文abc"))
        Assert.Equal("中文…", f.LeftTrue("中文abc", 3, True))
        Assert.True(f.FoundInArr("a,b,c", "b", ","))
        Assert.False(f.FoundInArr("a,b,c", "d", ","))
        Assert.Equal("abc", f.ReplaceBadChar("a'b;c"))
        ' A string that is only partly numeric gives 0, not 12.
        Assert.Equal(0, f.PE_CLng("12x"))
        Assert.Equal(1.5, f.PE_CDbl("1.5"))
        Assert.Equal("中國", f.CH_CZ("中国", StringFormat.CNTW.CN_TW))
        Assert.Equal("中国", f.CH_CZ("中國", StringFormat.CNTW.TW_CN))
        Assert.Equal("a b<br>c", f.DoWhiteSpace("a b" & vbCrLf & "c"))
        Assert.True(f.isChinese("中文"))
        Assert.False(f.isChinese("中a"))
        Assert.False(f.isChinese(""))
        ' Straight double quotes alternate between opening and closing curly quotes.
        Assert.Equal("a" & ChrW(&H201C) & "b" & ChrW(&H201D) & "c", f.new_str("a""b""c"))
        Assert.Equal("abc", f.new_str("abc"))
        ' Only the first two addresses are compared, so whether the repeated address is kept is
        ' not checked.
        Assert.Equal(New Object() {"a@b.com", "c@d.cn"}, f.GetMailListFromStrStream("x a@b.com y c@d.cn a@b.com").ToArray().Take(2).ToArray())
        Dim list As New ArrayList() From {"a", "b", "a"}
        Assert.Equal(New Object() {"a", "b"}, f.GetNotRepeat(list).ToArray())
        Assert.Equal("<a href=&#106avascript:x>", f.FilterJS("<a href=javascript:x>"))
        ' The javascript check ignores case and leaves the rest of the tag as it was.
        Assert.Equal("<a href=&#106avascript:x>", f.FilterJS("<a href=JavaScript:x>"))
        ' Each tag becomes a space, so <b>x</b>y gives " x y".
        Assert.Equal(" x y", f.nohtml("<b>x</b>y"))
        Assert.Contains("String.fromCharCode(97,64,98,46,99,111,109)", f.CloakText("a@b.com"))
        Assert.StartsWith("<b>x</b>", f.UBBCode("[b]x[/b][url]http://a[/url]"))
        Assert.Contains("<a target=_blank href=http://a>http://a</a>", f.UBBCode("[url]http://a[/url]"))
        ' [color] and [face] become font tags, while a [URL=...] tag with quotes in it is left as
        ' written.
        Assert.Equal("<font color=""red"">x</font><font face=""Times New Roman"">y</font>[URL=say ""hi""]t[/URL]", f.UBBCode("[color=red]x[/color][face=Times New Roman]y[/face][URL=say ""hi""]t[/URL]"))
        Assert.Equal("see <img align=absmiddle src=pic/url.gif border=0><a target=_blank href=http://www.abc.com>www.abc.com</a>", f.UBBCode("see www.abc.com"))
        Assert.Equal("mail <img align=absmiddle src=pic/url.gif border=0><a target=_blank href=""mailto:a@b.com"">a@b.com</a>", f.UBBCode("mail a@b.com"))
        Assert.Equal("<img align=absmiddle src=images/email1.gif><A HREF=""mailto:a@b.com"">a@b.com</A>", f.UBBCode("[EMAIL]a@b.com[/EMAIL]"))
        ' Backslashes and apostrophes are escaped, and </ becomes <\/ so the text cannot close the
        ' script block.
        Assert.Equal("<script>document.write(encode('C:\\new it\'s <\/b>','encode'));</script>", f.Escape(New Web.UI.Page(), "C:\new it's </b>"))
        ' UnEscape emits the call without document.write.
        Assert.Equal("<script>encode('C:\\new','Decode')</script>", f.UnEscape(New Web.UI.Page(), "C:\new"))
    End Sub

    <Fact>
    Public Sub StringOperationsFunctions()
        Dim so As New StringOperations()
        Assert.Equal("ab", so.arrayToString(so.toCharArray("ab")))
        Assert.True(so.startsWith("abc", "ab") And so.endsWith("abc", "bc") And so.isAlphabetic("a"))
        Assert.Equal("abab", so.clone("ab", 2))
        Assert.Equal("bc", so.trimStart("abc", 1))
        Assert.Equal("ab", so.trimEnd("abc", 1))
        Assert.Equal("Ab", so.swapCase("aB"))
        Assert.Equal("Ab", so.capitalize("ab"))
        ' Single quotes are doubled.
        Assert.Equal("a''b", so.checkstr("a'b"))
        Assert.Equal("&lt;a&gt;", so.HtmlEncode("<a>"))
        Assert.Equal(3, so.strLen("中a"))
        ' The limit of 4 counts each Chinese character as 2, so only 中文 fits.
        Assert.Equal("中文...", so.CutStr("中文abc", 4))
    End Sub

    <Fact>
    Public Sub TimeFormatFunctions()
        Dim t As New TimeFormat()
        ' The time starts with a space, and the hour may be a single digit.
        Assert.Matches("^ \d{1,2}:\d\d:\d\d$", t.GetTime())
        ' 10:00:30 minus 09:59:00 is 90 seconds.
        Assert.Equal(90, t.TimeDiff("10:00:30", "09:59:00"))
        ' Solar 2008-02-07 is lunar 2008-1-1; the next line converts it back.
        Assert.Equal("2008-1-1", t.GetChgDate("2008-02-07", TimeFormat.ChgType.阳历转阴历))
        Assert.Equal(#2/7/2008#, CDate(t.GetChgDate("2008-01-01", TimeFormat.ChgType.阴历转阳历)))
        Assert.Equal(#10/3/2009#, CDate(t.GetChgDate("2009-8-15", TimeFormat.ChgType.阴历转阳历)))
        Assert.Equal("2009-6-1", t.GetChgDate("2009-07-22", TimeFormat.ChgType.阳历转阴历))
        Assert.Equal("2011-1-1", t.GetChgDate("2011-02-03", TimeFormat.ChgType.阳历转阴历))
        ' Callers must expect NotSupportedException for dates the converter refuses, such as this
        ' one in 2012.
        Assert.Throws(Of NotSupportedException)(Function() t.GetChgDate("2012-01-01", TimeFormat.ChgType.阳历转阴历))
    End Sub

    <Fact>
    Public Sub YZChecksEmailsAndIdNumbers()
        Dim y As New YZ()
        Assert.True(y.IsValidEmail("a.b@c.com"))
        Assert.False(y.IsValidEmail("a@@c"))
        ' A 15-digit number gains 19 before its two-digit year and a check digit at the end, here
        ' X.
        Assert.Equal("11010519000101001X", y.GetNewIDCard("110105000101001"))
        Assert.Equal("110105198503120311", y.GetNewIDCard("110105850312031"))
        ' The birth date inside the number must equal the given date exactly; one day off fails.
        Assert.True(y.idcard_check("110105491231002", "1949-12-31", 0))
        Assert.False(y.idcard_check("110105491231002", "1949-12-30", 0))
        ' An 18-digit number ending in X is accepted, and a 4-digit one is not.
        Assert.True(y.idcard_check("11010519491231002X", "1949-12-31", 0))
        Assert.False(y.idcard_check("1101", "1949-12-31", 0))
    End Sub

    <Fact>
    Public Sub RandomNumbersStayInRange()
        Dim r As New cRandom()
        For i = 1 To 20
            ' The upper bound is exclusive, so (1,3) gives only 1 or 2.
            Assert.InRange(CInt(r.RangedRandom(1, 3)), 1, 2)
        Next
        Dim values = CType(r.RangedRandomArray(1, 10, 4, False), Object())
        ' Asking for 4 yields 5 distinct values, all from 1 to 9.
        Assert.Equal(5, values.Distinct().Count())
        Assert.All(values, Sub(v) Assert.InRange(CInt(v), 1, 9))
        ' Five values drawn from 0 to 4 must be all of them, each once.
        Assert.Equal({0, 1, 2, 3, 4}, CType(r.RangedRandomArray(0, 5, 4, False), Object()).Select(Function(v) CInt(v)).OrderBy(Function(v) v).ToArray())
    End Sub
End Class
