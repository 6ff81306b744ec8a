Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Shared string helpers for formatting, validation, truncation and money text; the only shared
''' data are the two lookup arrays read by GB2Spell.
''' </summary>
Public Class NukeString

    ''' <summary>
    ''' pystr and pyvalue are parallel 23-entry arrays: entry j of pyvalue is the lowest code mapped
    ''' to letter j. They must stay aligned, and pyvalue must stay ascending for the backward scan
    ''' in GB2Spell.
    ''' </summary>
    Private Shared pystr() As String = {"a", "b", "c", "d", "e", "f", "g", "h", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "w", "x", "y", "z"}

    Private Shared pyvalue() As Integer = {-20319, -20283, -19775, -19218, -18710, -18526, -18239, -17922, -17417, -16474, -16212, -15640, -15165, -14922, -14914, -14630, -14149, -14090, -13318, -12838, -12556, -11847, -11055}

    '/// <summary>
    '/// 根据类型格式化时间
    '/// </summary>
    '/// <param name="CDate">需要格式化的时间文本</param>
    '/// <param name="Type">格式化的类型 1:完整时分秒 2:只有年月日 3:中文完整时分秒 4:中文只有年月日 5:中文只有到分钟 6:带斜杠类型</param>
    Public Shared Function FormatDate(ByVal [CDate] As Object, ByVal Type As Integer) As String
        ' Parsing uses the current culture and throws FormatException on unreadable text. Types 3
        ' to 6 pad month, day, hour, minute and second to two digits, so month 3 becomes 03.
        Dim MyDate As DateTime = DateTime.Parse([CDate].ToString())
        Select Case Type
            Case 1
                Return MyDate.ToString
            Case 2
                Return MyDate.ToShortDateString
            Case 3
                Return MyDate.Year & "年" & MyDate.Month.ToString("00") & "月" & MyDate.Day.ToString("00") & "日 " & MyDate.Hour.ToString("00") & "点" & MyDate.Minute.ToString("00") & "分" & MyDate.Second.ToString("00") & "秒"
            Case 4
                Return MyDate.Year & "年" & MyDate.Month.ToString("00") & "月" & MyDate.Day.ToString("00") & "日"
            Case 5
                Return MyDate.Year & "年" & MyDate.Month.ToString("00") & "月" & MyDate.Day.ToString("00") & "日 " & MyDate.Hour.ToString("00") & "点" & MyDate.Minute.ToString("00") & "分"
            Case 6
                Return MyDate.Year & "-" & MyDate.Month.ToString("00") & "-" & MyDate.Day.ToString("00") & " " & MyDate.Hour.ToString("00") & ":" & MyDate.Minute.ToString("00")
            Case Else
                Return MyDate.ToString
        End Select
    End Function
    ''' <summary>
    ''' 中文转拼音缩写
    ''' </summary>
    ''' <param name="str">中文汉字</param>
    ''' <returns>拼音</returns>
    Public Shared Function GB2Spell(ByVal str As String) As String

        Dim asc As Byte()

        Dim i As Integer = 0

        Dim j As Integer = 0

        Dim k As Integer = 0

        Dim result As String = ""

        Dim chr() As Char = str.ToCharArray()

        Dim j1 As Integer = 0

        While j1 < chr.Length

            asc = System.Text.Encoding.Default.GetBytes(chr(j1).ToString())

            i = asc(0)

            j = If(asc.Length > 1, asc(1), 0)

            ' Two bytes combine as i*256+j-65536, which is always negative: lead 200 and trail 161
            ' give -14175. A single byte keeps its value, and values 1 to 159 are copied through
            ' unchanged.
            k = If(asc.Length > 1, i * 256 + j - 65536, i)

            If k > 0 AndAlso k < 160 Then

                result += chr(j1)

            Else

                Dim j2 As Integer = pyvalue.Length - 1

                ' Scanning from the end picks the letter whose bound is the largest not above k; a
                ' code below the first bound adds nothing.
                While j2 >= 0

                    If pyvalue(j2) <= k Then

                        result += pystr(j2)

                        Exit While

                    End If

                    j2 -= 1

                End While


            End If

            j1 += 1

        End While

        Return result

    End Function


    ''' <summary>
    ''' 返回字符串的长度，双字节的字符串计算长度为2
    ''' </summary>
    ''' <param name="str">字符串</param>
    ''' <returns>字符串长度</returns>
    Public Shared Function GetGBLength(ByVal str As String) As Integer

        Dim L As Integer = 0

        ' ASCII encoding turns each non-ASCII character into '?', which then counts 2, so 'a中'
        ' measures 3; a literal '?' also counts 2.
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(str)

        Dim i As Integer = 0

        While i < bytes.Length

            If bytes(i) = AscW("?"c) Then

                L += 1

            End If

            L += 1

            i += 1

        End While
        Return L
    End Function

    ''' <summary>
    ''' 得到随机数
    ''' </summary>
    ''' <param name="Length">随机数长度</param>
    ''' <returns>返回一个指定长度的随机数。</returns>
    ''' <remarks>长度不能大于10</remarks>
    Public Shared Function GetRandomNext(ByVal Length As Integer) As Integer
        If Length > 9 Then
            Throw New ArgumentNullException("Length", "Length的长度不能大于10")
        End If
        Dim myGuid As Guid = System.Guid.NewGuid
        Dim tmp As String = ""
        ' IsNumber accepts each single decimal digit character, so tmp collects the GUID's digits
        ' in order and skips hex letters and hyphens.
        For i As Integer = 0 To myGuid.ToString.Length - 1
            If IsNumber(myGuid.ToString.Chars(i)) Then
                tmp &= myGuid.ToString.Chars(i)
            End If
        Next

        ' Substring throws if the GUID holds fewer digits than Length, and Length 0 makes
        ' Integer.Parse fail on an empty string.
        Dim returnValue As Integer = Integer.Parse(tmp.Replace("-", "").Substring(0, Length))
        ' A leading zero shortens the parsed value, for example 0123 becomes 123 of length 3. The
        ' method then recurses with a new GUID until the first digit is nonzero.
        If returnValue.ToString.Length <> Length Then
            returnValue = GetRandomNext(Length)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' 截取字符串,如果长度超过length并且存在keyWord，则会居中截取
    ''' </summary>
    ''' <param name="input">原字符串</param>
    ''' <param name="keyWord">关 键 字</param>
    ''' <param name="length">指定长度</param>
    Public Shared Function GetSubStringKeyWordLength(ByVal input As String, ByVal keyWord As String, ByVal length As Integer) As String
        Dim LenInput As Integer = input.Length
        Dim Idx As Integer = input.IndexOf(keyWord)
        Dim ret As String = String.Empty
        If LenInput > length Then
            ' The window starts half a length before the keyword and is pulled back so it does not
            ' pass the end. Input length 100, keyword at 50 and length 20 give start 40. A missing
            ' keyword gives index -1, so the cut starts at 0.
            Dim newStart As Integer = Idx - CInt(Math.Ceiling(length / 2))
            If newStart + length > LenInput Then newStart = LenInput - length
            If newStart > 0 Then
                ret = "......" & input.Substring(newStart, length) & "......"
            Else
                ret = input.Substring(0, length) & "......"
            End If
        Else
            ret = input
        End If
        ' Every occurrence in the cut text is wrapped in red font markup; an empty keyWord makes
        ' String.Replace throw ArgumentException.
        Return ret.Replace(keyWord, "<Font Color=Red>" & keyWord & "</Font>")
    End Function

    ''' <summary>
    ''' 截取字符串
    ''' </summary>
    ''' <param name="input">原字符串</param>
    ''' <param name="length">长度</param>
    Public Shared Function GetSubStringLength(ByVal input As String, ByVal length As Integer) As String
        Dim LenInput As Integer = input.Length
        If LenInput > length Then Return input.Substring(0, length) & "..."
        Return input
    End Function

    ''' <summary>
    ''' HTML编码
    ''' </summary>
    ''' <param name="text">需要编码的文本</param>
    ''' <returns>返回编码后的HTML文本</returns>
    ''' <remarks>自动处理空格、引号、回车、字符等</remarks>
    Public Shared Function HTMLEncode(ByVal text) As String
        If text Is Nothing Then
            Return String.Empty
        End If
        Dim str As String = text.ToString
        ' Ampersands are escaped first so that entities added below are not escaped again: <
        ' becomes &lt;, not &amp;lt;.
        str = str.Replace("&", "&amp;")
        str = str.Replace(ControlChars.Quote, "&quot;")
        str = str.Replace("<", "&lt;")
        str = str.Replace(">", "&gt;")
        str = str.Replace("'", "&#146;")
        ' VB strings have no backslash escapes, so this replaces the two-character sequence
        ' backslash-space, not a lone space.
        Return str.Replace("\ ", "&nbsp;")
    End Function

    ''' <summary>
    ''' 获取人民币
    ''' </summary>
    ''' <param name="num"></param>
    Private Shared Function HZ(ByVal num As Char) As String
        ' Only 1 to 9 map; 0 and any other character give an empty string, so RY writes 零 itself.
        Select Case num
            Case "1"c
                Return "壹"
            Case "2"c
                Return "贰"
            Case "3"c
                Return "叁"
            Case "4"c
                Return "肆"
            Case "5"c
                Return "伍"
            Case "6"c
                Return "陆"
            Case "7"c
                Return "柒"
            Case "8"c
                Return "捌"
            Case "9"c
                Return "玖"
        End Select
        Return ""
    End Function

    Public Shared Function IsDateTimeShort(ByVal obj) As Boolean
        ' The \2 back-reference makes both separators match, so 1-2/3 fails. Only digit counts are
        ' checked, not whether that month or day exists.
        Return Regex.Match(obj.ToString, "^(\d{1,4})(-|\/)(\d{1,2})\2(\d{1,2})$", RegexOptions.IgnoreCase).Success
    End Function

    Public Shared Function IsDecimal(ByVal obj) As Boolean
        ' Signed integers pass through IsNumber; the fallback accepts only unsigned digits.digits,
        ' so -1.5 returns False.
        If IsNumber(obj) Then
            Return True
        End If
        Return Regex.Match(obj.ToString, "^\d+\.\d+$", RegexOptions.IgnoreCase).Success
    End Function

    Public Shared Function IsEmail(ByVal obj) As Boolean
        Dim email As New Regex("^\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*$")
        Dim regm As Match = email.Match(obj.ToString)
        Dim blnResult As Boolean = regm.Success
        Return blnResult
    End Function

    Public Shared Function IsGUID(ByVal obj) As Boolean
        ' The hyphen is captured as group 2 and reused, so only the hyphenated 8-4-4-4-12 hex form
        ' passes; braces or 32 bare digits fail.
        Dim guidPattern As New Regex("^([a-fA-F0-9]{8})(-)([a-fA-F0-9]{4})\2([a-fA-F0-9]{4}\2([a-fA-F0-9]{4})\2([a-fA-F0-9]{12}))$")
        Dim regm As Match = guidPattern.Match(obj.ToString)
        Dim blnResult As Boolean = regm.Success
        Return blnResult
    End Function

    Public Shared Function IsNumber(ByVal obj) As Boolean
        Return Regex.Match(obj.ToString, "^[-+]?\d+$", RegexOptions.IgnoreCase).Success
    End Function

    '金额转换小写=》大写
    Public Shared Function Money2RMB(ByVal m As Double) As String
        ' Double.ToString uses the current culture and drops trailing zeros, so 1.50 arrives as
        ' 1.5 and takes the one-digit branch. The integer part goes through RY.
        Dim start As Integer = m.ToString.IndexOf(".", 0)
        ' 如果为整数
        If start = -1 Then
            Return RY(m.ToString)
        End If
        ' 否则为浮点类型的
        Dim rmb As String = ""
        Dim s_ As String = m.ToString
        Dim f_temp As String = s_.Substring(0, start)

        Dim t_temp As String = RY(f_temp)
        Dim l_temp As String = s_.Substring(start, s_.Length - start)
        Dim r_temp As String = l_temp.Substring(1)


        If r_temp.Length = 1 Then
            If r_temp(0).ToString = "0" Then
                rmb = ""
            Else
                rmb = NukeString.HZ(r_temp(0)) + "角" + "零" + "分"
            End If
        End If
        ' With two digits, 12.05 gives RY("12") = 壹拾贰元 plus 伍分. Fractions longer than two digits
        ' match neither branch and are dropped.
        If r_temp.Length = 2 Then
            If r_temp(1).ToString <> "0" AndAlso r_temp(0).ToString <> "0" Then
                rmb = NukeString.HZ(r_temp(0)) + "角" + NukeString.HZ(r_temp(1)) + "分"
            ElseIf r_temp(0).ToString = "0" Then
                rmb = NukeString.HZ(r_temp(1)) + "分"
            End If
        End If

        Return (t_temp + rmb)
    End Function

    Public Shared Function Number2ChineseUpper(ByVal index As Integer) As String
        Dim num As New Hashtable
        num.Add("0", "○"c)
        num.Add("1", "一"c)
        num.Add("2", "二"c)
        num.Add("3", "三"c)
        num.Add("4", "四"c)
        num.Add("5", "五"c)
        num.Add("6", "六"c)
        num.Add("7", "七"c)
        num.Add("8", "八"c)
        num.Add("9", "九"c)
        ' Each decimal digit maps to its plain numeral, so 205 gives 二○五. The minus sign of a
        ' negative value is not a key, so the Hashtable yields Nothing and adds no text.
        Dim s As String = index.ToString
        Dim re As String = ""
        For i As Integer = 0 To s.Length - 1
            Dim c As Char = s.Chars(i)
            re &= num(c.ToString)
        Next
        Return re
    End Function

    ' 大于10000部分
    Public Shared Function RY(ByVal DX As String) As String
        Dim temp As String = ""
        Dim len As Integer = DX.Length
        ' Zero returns an empty string, so Money2RMB prints only the fraction for amounts below
        ' one yuan: 0.5 gives 伍角零分.
        If DX = "0" Then
            Return temp
        End If

        Dim static_flag As Integer = 0

        Dim i As Integer = 0
        Do While i < DX.Length
            ' cc is the digit's place counted from the right. 元, 万 and 亿 go after places 1, 5 and
            ' 9; places 2 to 4, 6 to 8 and 10 to 12 take 拾, 佰 or 仟, but only after a nonzero
            ' digit.
            Dim cc As Integer = DX.Length - i
            temp += NukeString.HZ(DX(i))
            If DX(i) <> "0"c Then static_flag = 0
            ' 如果中间有零则转为零：一串零只在其最后一位、下一位不是零时写一个零
            If static_flag = 0 AndAlso DX(i) = "0"c AndAlso cc <> 9 AndAlso cc <> 5 AndAlso cc <> 1 AndAlso i < DX.Length - 1 Then
                Dim b_flag As Boolean = True
                If DX(i + 1) = "0"c Then
                    b_flag = False
                End If
                If True = b_flag Then
                    temp += "零"
                    static_flag = 1 ' 标示已经打印零
                End If
            End If

            If 12 = cc AndAlso DX(i) <> "0"c Then temp += "仟"
            If 11 = cc AndAlso DX(i) <> "0"c Then temp += "佰"
            If 10 = cc AndAlso DX(i) <> "0"c Then temp += "拾"
            If 9 = cc Then temp += "亿"

            ' 仟
            If 8 = cc AndAlso DX(i) <> "0"c Then
                temp += "仟"
            End If

            If 7 = cc AndAlso DX(i) <> "0"c Then
                temp += "佰"
            End If

            If 6 = cc AndAlso DX(i) <> "0"c Then
                temp += "拾"
            End If

            ' 万 is skipped when places 8 to 5 are all zero in a number of nine or more digits, so
            ' 100000000 gives 壹亿元 rather than 壹亿万元.
            If 5 = cc AndAlso (DX.Length < 9 OrElse DX.Substring(DX.Length - 8, 4) <> "0000") Then
                temp += "万"
            End If

            If 4 = cc AndAlso DX(i) <> "0"c Then
                temp += "仟"
            End If

            If 3 = cc AndAlso DX(i) <> "0"c Then
                temp += "佰"
            End If

            If 2 = cc AndAlso DX(i) <> "0"c Then
                temp += "拾"
            End If

            If 1 = cc Then
                temp += "元"
            End If
            i += 1
        Loop

        Return temp
    End Function

End Class
