Imports System.Text.RegularExpressions
Imports System.Text

''' <summary>
''' Stateless helpers for turning user text into HTML and for small string checks; no fields are
''' kept, so each method works only on its arguments, except Escape and UnEscape, which also
''' register one shared client script on the page they are given.
''' </summary>
Public Class StringFormat

    ''' <summary>
    ''' Selects the direction for CH_CZ: TW_CN runs StrConv toward simplified characters and CN_TW
    ''' toward traditional ones.
    ''' </summary>
    Public Enum CNTW '简繁体装换
        TW_CN = 0
        CN_TW = 1
    End Enum

#Region "Html 转换编码处理"
    ''' <summary>
    ''' A null FString appends nothing, so the result is an empty string; if any step throws, the
    ''' exception message is returned in place of encoded text.
    ''' </summary>
    Public Function HTMLEncode(ByVal FString As String) As String
        Try

            Dim TmpStr As New System.Text.StringBuilder
            TmpStr.Append(FString)

            TmpStr.Replace(">", "&gt;")
            TmpStr.Replace("<", "&lt;")
            TmpStr.Replace(" ", "&nbsp;")
            TmpStr.Replace(vbTab, "&nbsp;")
            TmpStr.Replace("""", "&quot;")
            TmpStr.Replace("'", "&#39;")
            ' Carriage returns are dropped first so CRLF becomes a bare LF. Then double LFs become
            ' a paragraph break before single LFs become BR; in the reverse order every LF would
            ' already be BR. For example "a\r\n\r\nb" gives "a</P><P>b".
            TmpStr.Replace(vbCr, "")
            TmpStr.Replace(vbLf & vbLf, "</P><P>")
            TmpStr.Replace(vbLf, "<BR>")

            Return TmpStr.ToString()
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Reverses HTMLEncode only in part: both spaces and tabs came out as &amp;nbsp;, so tabs
    ''' return as spaces, and removed carriage returns are not restored.
    ''' </summary>
    Public Function HTMLDecode(ByVal FString As String) As String
        Try
            Dim TmpStr As New System.Text.StringBuilder
            TmpStr.Append(FString)

            TmpStr.Replace("&gt;", ">")
            TmpStr.Replace("&lt;", "<")
            TmpStr.Replace("&nbsp;", " ")
            TmpStr.Replace("&quot;", """")
            TmpStr.Replace("&#39;", "'")
            ' The paragraph marker must be replaced before BR so that each P pair yields two LFs.
            TmpStr.Replace("</P><P>", vbLf & vbLf)
            TmpStr.Replace("<BR>", vbLf)

            Return TmpStr.ToString()
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
#End Region

#Region "Left 截取"
    ''' <summary>
    ''' Truncates by display width, where a character whose Asc magnitude exceeds 255 counts 2 and
    ''' any other counts 1, and appends an ellipsis when text was cut. The returned text is
    ''' HTML-encoded for spaces, quotes and angle brackets.
    ''' </summary>
    Public Function LeftTrue(ByVal str As String, ByVal strlen As Integer, ByVal EndPoint As Boolean) As String '截取字符串
        Try

            If str = "" Then Return ""
            str = Replace(Replace(Replace(Replace(str, "&nbsp;", " "), "&quot;", """"), "&gt;", ">"), "&lt;", "<")
            Dim l As Integer, t As Integer, c As Integer
            Dim i As Integer
            Dim re As String

            l = Len(str)
            re = str
            t = 0
            For i = 1 To l
                ' Math.Abs folds negative Asc results into the above-255 range, so such characters
                ' count as 2.
                c = Math.Abs(Asc(Mid(str, i, 1)))
                If c > 255 Then
                    t = t + 2
                Else
                    t = t + 1
                End If
                ' The cut includes the character that reaches the limit. With strlen 5 and "ab"
                ' followed by three wide characters, t runs 1, 2, 4, 6, so the loop stops at i = 4
                ' and keeps four characters.
                If t >= strlen Then
                    re = Left(str, i)
                    Exit For
                End If
            Next
            ' Comparing with the decoded str, not the caller's text, tells whether anything was
            ' cut.
            If re <> str Then re = re + "…"
            Return Replace(Replace(Replace(Replace(re, " ", "&nbsp;"), """", "&quot;"), ">", "&gt;"), "<", "&lt;")
        Catch
            ' On an exception the function returns str, which by then may already be
            ' entity-decoded.
            Return str
        End Try

    End Function
#End Region

#Region "字符串长度"
    ''' <summary>
    ''' Counts each character once, plus one more for each character whose Asc code, shifted into
    ''' 0–65535 when negative, exceeds 255. For example "ab" plus one such character gives 3 + 1 =
    ''' 4.
    ''' </summary>
    Public Function strLength(ByVal str As String) As Integer
        On Error Resume Next

        ' The branch depends on how Len measures a two-character test string; when it gives 2,
        ' wide characters get the extra count.
        If Len("中国") = 2 Then '//双字节
            Dim l As Integer, t As Integer, i As Integer, c As Integer
            l = Len(str)
            t = l
            For i = 1 To l
                c = Asc(Mid(str, i, 1))
                If c < 0 Then
                    c = c + 65536
                End If
                If c > 255 Then
                    t = t + 1
                End If
            Next
            Return t
        Else '//单字节,汉字3个
            Return Len(str)
        End If
    End Function

#End Region

#Region "判断是否在数组里面"
    ''' <summary>
    ''' Checks whether strToFind is one of the strSplit-separated items of strArr. The comparison
    ''' trims and lowercases both sides, so "a, B ,c" with "," contains "b".
    ''' </summary>
    Public Function FoundInArr(ByVal strArr As String, ByVal strToFind As String, ByVal strSplit As String) As Boolean
        Dim arrTemp As String()
        Dim i As Integer
        If InStr(strArr, strSplit) > 0 Then
            ' CChar keeps only the first character of strSplit, although InStr above tested for
            ' the whole separator.
            arrTemp = strArr.Split(CChar(strSplit))
            For i = 0 To arrTemp.Length - 1
                If arrTemp(i).Trim.ToLower = strToFind.Trim.ToLower Then
                    Return True
                End If
            Next
        Else
            ' Without the separator, the whole list is compared as a single item.
            If strArr.Trim.ToLower = strToFind.Trim.ToLower Then
                Return True
            End If
        End If
        Return False
    End Function
#End Region

#Region "过滤非法字符"

    ''' <summary>
    ''' Removes every occurrence of each listed character. A comma cannot be listed because it is
    ''' the split delimiter, so commas pass through unchanged.
    ''' </summary>
    Public Function ReplaceBadChar(ByVal strChar As String) As String '过滤非法字符
        If strChar = "" Then
            Return ""
        End If
        Dim strBadChar As String
        Dim arrBadChar As String()
        Dim tempChar As String
        Dim i As Integer
        ' The doubled quote is one " character, and the final element is the NUL character, so the
        ' split yields nineteen single-character entries.
        strBadChar = "',%,^,&,?,(,),<,>,[,],{,},/,\,;,:,""," & vbNullChar

        arrBadChar = strBadChar.Split(CChar(","))
        tempChar = strChar
        For i = 0 To arrBadChar.Length - 1
            tempChar = Replace(tempChar, arrBadChar(i), "")
        Next
        Return tempChar
    End Function

#End Region


#Region "CLng,CDbl"

    ''' <summary>
    ''' IsNumeric accepts text such as "2.5" or " 7 ", and CLng rounds halves to even, so "2.5"
    ''' gives 2. Numeric text beyond the Long range makes CLng throw.
    ''' </summary>
    Public Function PE_CLng(ByVal str As String) As Long
        If IsNumeric(str) Then
            Return CLng(str)
        Else
            Return 0
        End If
    End Function

    Public Function PE_CDbl(ByVal str As String) As Double '数字处理
        If IsNumeric(str) Then
            Return CDbl(str)
        Else
            Return 0
        End If
    End Function
#End Region

#Region "CHCZ"

    ''' <summary>
    ''' StrConv is called with locale ID 0 in both directions; the direction depends only on T as
    ''' defined in CNTW.
    ''' </summary>
    Public Function CH_CZ(ByVal str As String, ByVal T As CNTW) As String '简繁互转
        'T 0 简体转繁体
        If T = CNTW.CN_TW Then
            CH_CZ = StrConv(str, VbStrConv.TraditionalChinese, 0)
            Return CH_CZ
        ElseIf T = CNTW.TW_CN Then
            CH_CZ = StrConv(str, VbStrConv.SimplifiedChinese, 0)  '繁体转换简体
            Return CH_CZ
        End If
    End Function

#End Region

#Region "DoWhiteSpace"

    ''' <summary>
    ''' Only CRLF pairs become &lt;br&gt;, not lone LFs. Spaces are replaced two at a time, so a run
    ''' of three gives "&amp;nbsp;&amp;nbsp; " with one plain space left over.
    ''' </summary>
    Public Function DoWhiteSpace(ByVal str As String) As String '空格回车等等处理
        Try
            DoWhiteSpace = Replace(Replace(str, vbCrLf, "<br>"), "  ", "&nbsp;&nbsp;")
        Catch ex As Exception
            Return str
        End Try
    End Function

#End Region

#Region "判断是否是中文字符串"
    ''' <summary>
    ''' Returns True only when every character's Asc value is negative; empty or whitespace-only
    ''' input returns False.
    ''' </summary>
    Public Function isChinese(ByVal para As String) As Boolean
        On Error Resume Next

        Dim sCode As String
        Dim j As Integer
        Dim sTemp As String
        If para = "" Then
            isChinese = False
            Exit Function
        End If
        sTemp = para
        If Trim(sTemp) = "" Then
            isChinese = False
            Exit Function
        End If
        ' The first character with a non-negative code ends the check at once, so "中a" is False.
        For j = 1 To Len(sTemp)
            sCode = Asc(Mid(sTemp, j, 1))
            If CDbl(sCode) >= 0 Then
                isChinese = False
                Exit Function
            End If
        Next j
        isChinese = True
        '//如果有错误，则清除错误
        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Function
#End Region

#Region "字符串里面对于"",进行转码"
    ''' <summary>
    ''' Replaces straight double quotes with alternating opening and closing typographic quotes
    ''' (U+201C, U+201D). For example, say "hi" now splits into three parts, and the first quote
    ''' becomes an opening quote and the second a closing quote. With an odd count, the last quote
    ''' stays an opening one.
    ''' </summary>
    Public Function new_str(ByVal str As String) As String
        Dim i As Integer, times As Integer
        If Not (InStr(str, """") = 0) And Not (str = "") Then
            Dim str_arr As Object = Split(str, """")
            Dim strNew As String

            i = 1
            strNew = ""
            ' Each part except the last is followed by a quote, and i decides the opening or
            ' closing form; the last part is appended after the loop.
            For times = 0 To UBound(str_arr) - 1
                If i Mod 2 <> 0 Then
                    strNew = strNew & str_arr(times) & ChrW(&H201C)
                Else
                    strNew = strNew & str_arr(times) & ChrW(&H201D)
                End If
                i = i + 1
            Next
            new_str = strNew & str_arr(UBound(str_arr))
        Else
            new_str = str
        End If

    End Function
#End Region

#Region "邮件处理"
    ''' <summary>
    ''' Returns the distinct address-like matches in the order they first appear; an empty input
    ''' gives an empty list.
    ''' </summary>
    Public Function GetMailListFromStrStream(ByVal StrStream As String) As System.Collections.ArrayList
        Dim mc As MatchCollection
        Dim i As Integer
        Dim FindStr As String = "[a-zA-Z0-9]+@([a-zA-Z0-9]+\.)+[a-zA-Z0-9]+"
        mc = Regex.Matches(StrStream, FindStr)

        Dim MailList As New System.Collections.ArrayList
        For i = 0 To mc.Count - 1
            ' ArrayList.Contains compares strings exactly, so addresses differing only in case are
            ' both kept.
            If Not MailList.Contains(mc.Item(i).ToString()) Then
                MailList.Add(mc.Item(i).ToString())
            End If
        Next
        Return MailList
    End Function
#End Region

#Region "GetNotRepeat"
    ''' <summary>
    ''' Keeps the first occurrence of each item in order, using Equals through ArrayList.Contains.
    ''' Each item scans the new list, so the work grows with the square of the count.
    ''' </summary>
    Public Function GetNotRepeat(ByVal ArrList As System.Collections.ArrayList) As System.Collections.ArrayList
        Dim i As Integer
        Dim NewArrList As New System.Collections.ArrayList
        For i = 0 To ArrList.Count - 1
            If Not NewArrList.Contains(ArrList.Item(i)) Then
                NewArrList.Add(ArrList.Item(i))
            End If
        Next
        Return NewArrList
    End Function
#End Region


    '// 过滤js
    Public Function FilterJS(ByVal v As String) As String
        ' Trim on a null v throws here, outside the Try.
        If v.Trim = "" Then Return ""

        Try
            Dim re As Regex

            ' Each pass is case-insensitive and rewrites one character of the keyword, either its
            ' first letter or its colon or dot, as an HTML numeric reference, so the keyword no
            ' longer appears as plain text. The passes run on the previous result, so
            ' "JavaScript:" is changed by the first pass only.
            re = New Regex("(javascript)", RegexOptions.IgnoreCase)
            FilterJS = re.Replace(v, "&#106avascript")

            re = New Regex("(jscript:)", RegexOptions.IgnoreCase)
            FilterJS = re.Replace(FilterJS, "&#106script:")

            re = New Regex("(js:)", RegexOptions.IgnoreCase)
            FilterJS = re.Replace(FilterJS, "&#106s:")

            re = New Regex("(about:)", RegexOptions.IgnoreCase)
            FilterJS = re.Replace(FilterJS, "about&#58")

            re = New Regex("(file:)", RegexOptions.IgnoreCase)
            FilterJS = re.Replace(FilterJS, "file&#58")

            re = New Regex("(document.cookie)", RegexOptions.IgnoreCase)
            FilterJS = re.Replace(FilterJS, "documents&#46cookie")

            re = New Regex("(vbscript:)", RegexOptions.IgnoreCase)
            FilterJS = re.Replace(FilterJS, "&#118bscript:")

            re = New Regex("(vbs:)", RegexOptions.IgnoreCase)
            FilterJS = re.Replace(FilterJS, "&#118bs:")


            Return FilterJS
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    '//过滤html
    Public Function nohtml(ByVal str As String) As String
        If str.Trim = "" Then
            Return ""
        End If
        Dim r As Regex
        ' Each tag becomes one space. The dot lets the tag start with "/", so "<b>hi</b>" becomes
        ' " hi ".
        r = New Regex("(\<.[^\<]*\>)")
        str = r.Replace(str, " ")


        r = New Regex("(\<\/[^\<]*\>)")
        str = r.Replace(str, " ")

        ' Quote marks are removed from the whole string, not just from tags.
        str = str.Replace("""", "")
        str = str.Replace("'", "")
        Return str
    End Function

    '//邮件加密
    Public Function CloakText(ByVal PersonalInfo As String) As String
        ' Writes each character's Asc code, comma-separated, into a script that rebuilds the text
        ' with String.fromCharCode in the browser. For ASCII text the codes are code points, so
        ' "ab" becomes 97,98.
        If PersonalInfo Is Nothing Then Return ""
        Dim nowstring, cloakstring As StringBuilder

        nowstring = New StringBuilder()

        Dim i As Integer
        For i = 0 To PersonalInfo.Length - 1
            nowstring.Append(Asc(PersonalInfo.Substring(i, 1)).ToString())
            If (i < PersonalInfo.Length - 1) Then
                nowstring.Append(",")
            End If
        Next
        cloakstring = New StringBuilder()

        '//The following javascript will do the decoding on the user's browser:
        '//Decoding the text -- 下面的javascript可以在用户浏览器上解码恢复原始数据	
        cloakstring.Append(vbCrLf & "<script language=""javascript"">" & vbCrLf)
        cloakstring.Append("<!-- " & vbCrLf)
        ' An empty input gives fromCharCode() with no arguments, which writes nothing.
        cloakstring.Append("   document.write(String.fromCharCode(" + nowstring.ToString() & "))" & vbCrLf)
        cloakstring.Append("// -->" & vbCrLf)
        cloakstring.Append("</script>" & vbCrLf)

        Return cloakstring.ToString()
    End Function

#Region "java script 处理"

    ''' <summary>
    ''' Registers the encode function on Page, then returns an inline script that writes str
    ''' converted by that function.
    ''' </summary>
    Public Function Escape(ByVal Page As Web.UI.Page, ByVal str As String) As String

        '/'''// Follwing writes the javascript so that the Browser will do the decoding.
        '/'''//##################################################################################################

        '//Something additional: no need to write so much for no reason. Use a function to write javascript.
        '//So that if you want to change something you don't have to change in the whole site. 
        ' /'''// Just change on that function

        HtmlEncodeAndHtmlDecodeJavascrip(Page)

        '//Writing the Javascrip -- 下面的javascript将向访问者浏览器写信息
        Return "<script>document.write(encode('" & str.Replace("\", "\\").Replace("'", "\'").Replace("</", "<\/") & "','encode'));</script>"
    End Function


    ''' <summary>
    ''' Emits one JavaScript function. In mode "encode" it turns each character outside
    ''' U+0000–U+00FF into &amp;#xHHHH; and in any other mode it reverses that. The fixed key below
    ''' adds the block once per page however many times Escape or UnEscape run.
    ''' </summary>
    Public Sub HtmlEncodeAndHtmlDecodeJavascrip(ByVal Page As Web.UI.Page)
        Dim cloakstring As StringBuilder
        cloakstring = New StringBuilder()

        cloakstring.Append("<script>" & vbCrLf)
        cloakstring.Append("function encode(str,mode)" & vbCrLf)
        cloakstring.Append("{" & vbCrLf)
        cloakstring.Append(vbTab & "if(mode==""encode"")" & vbCrLf)
        cloakstring.Append(vbTab & "{" & vbCrLf)
        ' escape() gives %uHHHH for such characters, and the inner replace rewrites that as a hex
        ' character reference.
        cloakstring.Append(vbTab & vbTab & "str=str.replace(/[^\u0000-\u00FF]/g,function($0){return escape($0).replace(/(%u)(\w{4})/gi,""&#x$2;"")});" & vbTab & vbTab & vbCrLf)
        cloakstring.Append(vbTab & "}" & vbCrLf)
        cloakstring.Append(vbTab & "else" & vbCrLf)
        cloakstring.Append(vbTab & "{" & vbCrLf)
        ' Turning &#x back into %u and dropping semicolons gives unescape the %uHHHH form.
        cloakstring.Append(vbTab & vbTab & "str=unescape(str.replace(/&#x/g,'%u').replace(/;/g,''));" & vbTab & vbTab & vbCrLf)
        cloakstring.Append(vbTab & "}" & vbCrLf)
        cloakstring.Append(vbTab & "//document.write(str); " & vbCrLf)
        cloakstring.Append(vbTab & "return str; " & vbCrLf)
        cloakstring.Append("}" & vbCrLf)
        cloakstring.Append("</script>" & vbCrLf)
        If Not Page.IsClientScriptBlockRegistered("HtmlEncodeAndHtmlDecodeJavascrip") Then
            Page.RegisterClientScriptBlock("HtmlEncodeAndHtmlDecodeJavascrip", cloakstring.ToString())
        End If
    End Sub

    ''' <summary>
    ''' The backslash is escaped before the quote, or the backslashes added for quotes would be
    ''' doubled. "&lt;/" is broken up so the literal cannot end the script block early. The mode
    ''' 'Decode' is not "encode", so it selects the decoding branch.
    ''' </summary>
    Public Function UnEscape(ByVal Page As Web.UI.Page, ByVal str As String) As String
        HtmlEncodeAndHtmlDecodeJavascrip(Page)

        Return "<script>" & "encode('" & str.Replace("\", "\\").Replace("'", "\'").Replace("</", "<\/") & "','Decode')</script>"
    End Function

#End Region

#Region "UBBCODE"

    ''' <summary>
    ''' Converts bracket tags into HTML by running a fixed sequence of regex replacements over the
    ''' whole text. No RegexOptions are given, so tag names must match case exactly, for example
    ''' [IMG] but not [img].
    ''' </summary>
    Function UBBCode(ByVal strContent As String) As String
        Dim re As Regex
        Dim installDir As String
        Dim upFileDir As String
        Dim imgurl As String
        Dim emotdir As String
        imgurl = installDir & "images/"
        emotdir = installDir & "guestbook/images/emot/"
        ' FilterJS runs before the tags are expanded. Run later, it would also rewrite the
        ' javascript: onload handlers these replacements insert.
        strContent = FilterJS(strContent)

        '以下是非嵌套标签
        ' 处理图片[img][/img]
        re = New Regex("\[IMG\](.)\[\/IMG\]")
        strContent = re.Replace(strContent, "<img src='$1' border=0>")

        ' 处理图片[img][/img]
        re = New Regex("\[IMG\](http|https|ftp):\/\/(.[^\[]*)\[\/IMG\]")
        strContent = re.Replace(strContent, "<a onfocus=this.blur() href=""$1://$2"" target=_blank><IMG SRC=""$1://$2"" border=0 alt=按此在新窗口浏览图片 onload=""javascript:if(this.width>screen.width-333)this.width=screen.width-333""></a>")

        ' The extension group repeats at the end, so "[UPLOAD=jpg]a/b.jpg[/UPLOAD]" gives $1 "jpg"
        ' and $2 "a/b.", and "$2$1" rebuilds "a/b.jpg". It runs before the generic UPLOAD pattern,
        ' which would otherwise take image uploads as plain file links.
        re = New Regex("\[UPLOAD=(gif|jpg|jpeg|bmp|png)\](.[^\[]*)(gif|jpg|jpeg|bmp|png)\[\/UPLOAD\]")
        strContent = re.Replace(strContent, "<br><IMG SRC=""" & imgurl & "$1.gif"" border=0>此主题相关图片如下：<br><A HREF=""$2$1"" TARGET=_blank><IMG SRC=""$2$1"" border=0 alt=按此在新窗口浏览图片 onload=""javascript:if(this.width>screen.width-333)this.width=screen.width-333""></A>")

        ' Content of the form (.[^\[]*) cannot contain "[", so these non-nested tags match only
        ' when nothing bracketed is inside them.
        re = New Regex("\[UPLOAD=(.[^\[]*)\](.[^\[]*)\[\/UPLOAD\]")
        strContent = re.Replace(strContent, "<br><IMG SRC=""" & imgurl & "$1.gif"" border=0> <a href=""" & installDir & upFileDir & "/$2"">点击浏览该文件</a>")

        ' Width and height are both optional: "[DIR=320,240]x[/DIR]" gives 320, 240 and x, while
        ' "[DIR]x[/DIR]" leaves both attributes empty.
        re = New Regex("\[DIR=*([0-9]*),*([0-9]*)\](.[^\[]*)\[\/DIR]")
        strContent = re.Replace(strContent, "<object classid=clsid:166B1BCA-3F9C-11CF-8075-444553540000 codebase=http://download.macromedia.com/pub/shockwave/cabs/director/sw.cab#version=7,0,2,0 width=$1 height=$2><param name=src value=$3><embed src=$3 pluginspage=http://www.macromedia.com/shockwave/download/ width=$1 height=$2></embed></object>")

        re = New Regex("\[QT=*([0-9]*),*([0-9]*)\](.[^\[]*)\[\/QT]")
        strContent = re.Replace(strContent, "<embed src=$3 width=$1 height=$2 autoplay=true loop=false controller=true playeveryframe=false cache=false scale=TOFIT bgcolor=#000000 kioskmode=false targetcache=false pluginspage=http://www.apple.com/quicktime/>")

        re = New Regex("\[MP=*([0-9]*),*([0-9]*)\](.[^\[]*)\[\/MP]")
        strContent = re.Replace(strContent, "<object align=middle classid=CLSID:22d6f312-b0f6-11d0-94ab-0080c74c7e95 class=OBJECT id=MediaPlayer width=$1 height=$2 ><param name=ShowStatusBar value=-1><param name=Filename value=$3><embed type=application/x-oleobject codebase=http://activex.microsoft.com/activex/controls/mplayer/en/nsmp2inf.cab#Version=5,1,52,701 flename=mp src=$3  width=$1 height=$2></embed></object>")

        re = New Regex("\[RM=*([0-9]*),*([0-9]*)\](.[^\[]*)\[\/RM]")
        strContent = re.Replace(strContent, "<OBJECT classid=clsid:CFCDAA03-8BE4-11cf-B84B-0020AFBBCCFA class=OBJECT id=RAOCX width=$1 height=$2><PARAM NAME=SRC VALUE=$3><PARAM NAME=CONSOLE VALUE=Clip1><PARAM NAME=CONTROLS VALUE=imagewindow><PARAM NAME=AUTOSTART VALUE=true></OBJECT><br><OBJECT classid=CLSID:CFCDAA03-8BE4-11CF-B84B-0020AFBBCCFA height=32 id=video2 width=$1><PARAM NAME=SRC VALUE=$3><PARAM NAME=AUTOSTART VALUE=-1><PARAM NAME=CONTROLS VALUE=controlpanel><PARAM NAME=CONSOLE VALUE=Clip1></OBJECT>")

        ' The plain form uses a fixed 500×400 size. It needs "]" right after FLASH, so sized tags
        ' are left for the next pattern, where the outer group shifts the size and source to $2,
        ' $3 and $4.
        re = New Regex("(\[FLASH\])(.[^\[]*)(\[\/FLASH\])")
        strContent = re.Replace(strContent, "<a href=""$2"" TARGET=_blank><IMG SRC=" & imgurl & "swf.gif border=0 alt=点击开新窗口欣赏该FLASH动画! height=16 width=16>[全屏欣赏]</a><br><OBJECT codeBase=http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=5,0,0,0 classid=clsid:D27CDB6E-AE6D-11cf-96B8-444553540000 width=500 height=400><PARAM NAME=movie VALUE=""$2""><PARAM NAME=quality VALUE=high><embed src=""$2"" quality=high pluginspage='http://www.macromedia.com/shockwave/download/index.cgi?P1_Prod_Version=ShockwaveFlash' type='application/x-shockwave-flash' width=500 height=400>$2</embed></OBJECT>")

        re = New Regex("(\[FLASH=*([0-9]*),*([0-9]*)\])(.[^\[]*)(\[\/FLASH\])")
        strContent = re.Replace(strContent, "<a href=""$4"" TARGET=_blank><IMG SRC=" & imgurl & "swf.gif border=0 alt=点击开新窗口欣赏该FLASH动画! height=16 width=16>[全屏欣赏]</a><br><OBJECT codeBase=http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=5,0,0,0 classid=clsid:D27CDB6E-AE6D-11cf-96B8-444553540000 width=$2 height=$3><PARAM NAME=movie VALUE=""$4""><PARAM NAME=quality VALUE=high><embed src=""$4"" quality=high pluginspage='http://www.macromedia.com/shockwave/download/index.cgi?P1_Prod_Version=ShockwaveFlash' type='application/x-shockwave-flash' width=$2 height=$3>$4</embed></OBJECT>")


        '//以下是嵌套标签
        re = New Regex("(\[URL\])([^\[""]+)(\[\/URL\])") 'a href单一
        strContent = re.Replace(strContent, "<A HREF=""$2"" TARGET=_blank>$2</A>")

        ' Excluding the double quote from the address keeps it from closing the HREF attribute's
        ' quotes.
        re = New Regex("(\[URL=([^\[""]+)\])(.[^\[]*)(\[\/URL\])") 'a href匹配
        strContent = re.Replace(strContent, "<A HREF=""$2"" TARGET=_blank>$3</A>")

        re = New Regex("(\[EMAIL\])(\S+\@.[^\[]*)(\[\/EMAIL\])") '邮件处理
        strContent = re.Replace(strContent, "<img align=absmiddle src=" & imgurl & "email1.gif><A HREF=""mailto:$2"">$2</A>")
        re = New Regex("(\[EMAIL=(\S+\@.[^\[]*)\])(.[^\[]*)(\[\/EMAIL\])")
        strContent = re.Replace(strContent, "<img align=absmiddle src=" & imgurl & "email1.gif><A HREF=""mailto:$2"" TARGET=_blank>$3</A>")

        ' Without Multiline, ^ and $ match only at the very start and end of the whole text, so
        ' these two passes link a URL there. The next pass handles URLs elsewhere.
        re = New Regex("^((http|https|ftp|rtsp|mms):(\/\/|\\\\)[A-Za-z0-9\./=\?%\-&_~`@':+!]+)") 'url处理
        strContent = re.Replace(strContent, "<img align=absmiddle src=pic/url.gif border=0><a target=_blank href=$1>$1</a>")

        re = New Regex("((http|https|ftp|rtsp|mms):(\/\/|\\\\)[A-Za-z0-9\./=\?%\-&_~`@':+!]+)$")
        strContent = re.Replace(strContent, "<img align=absmiddle src=pic/url.gif border=0><a target=_blank href=$1>$1</a>")

        ' The required preceding character may not be ">", "=" or a quote, so URLs already placed
        ' in href= or between tags by earlier passes are not wrapped again.
        re = New Regex("([^>=""])((http|https|ftp|rtsp|mms):(\/\/|\\\\)[A-Za-z0-9\./=\?%\-&_~`@':+!]+)")
        strContent = re.Replace(strContent, "$1<img align=absmiddle src=pic/url.gif border=0><a target=_blank href=$2>$2</a>")

        'New simple URL recognize expression
        re = New Regex("([^(http://|http:\\)])((www|cn)[.](\w)+[.]{1,}(net|com|cn|org|cc)(((\/[\~]*|\\[\~]*)(\w)+)|[.](\w)+)*(((([?](\w)+){1}[=]*))*((\w)+){1}([\&](\w)+[\=](\w)+)*)*)") 'url处理
        strContent = re.Replace(strContent, "$1<img align=absmiddle src=pic/url.gif border=0><a target=_blank href=http://$2>$2</a>")

        ' A preceding "=", ":", ">", parenthesis or word character blocks the match, so addresses
        ' already in mailto: links are left alone.
        re = New Regex("([^(=):>\w])((\w)+[@]{1}((\w)+[.]){1,3}(\w)+)")
        strContent = re.Replace(strContent, "$1<img align=absmiddle src=pic/url.gif border=0><a target=_blank href=""mailto:$2"">$2</a>")

        ' "[em12]" becomes an image named em12.gif in the emoticon folder.
        re = New Regex("\[em(.[^\[]*)\]") '表情处理
        strContent = re.Replace(strContent, "<img src=" & emotdir & "em$1.gif border=0 align=middle>")

        ' [HTML] and [code] give identical output.
        re = New Regex("\[HTML\](.[^\[]*)\[\/HTML\]")
        strContent = re.Replace(strContent, "<table width='100%' border='0' cellspacing='0' cellpadding='6' class=tableborder1><td><b>以下内容为程序代码:</b><br>$1</td></table>")

        re = New Regex("\[code\](.[^\[]*)\[\/code\]")
        strContent = re.Replace(strContent, "<table width='100%' border='0' cellspacing='0' cellpadding='6' class=tableborder1><td><b>以下内容为程序代码:</b><br>$1</td></table>")

        ' The quote is excluded from the value for the same reason as in the URL patterns.
        re = New Regex("\[color=([^\[""]+)\](.[^\[]*)\[\/color\]")
        strContent = re.Replace(strContent, "<font color=""$1"">$2</font>")

        re = New Regex("\[face=([^\[""]+)\](.[^\[]*)\[\/face\]")
        strContent = re.Replace(strContent, "<font face=""$1"">$2</font>")

        ' These patterns use greedy .* and no Singleline, so content must stay on one line. Two
        ' blocks on one line merge from the first opening tag to the last closing tag.
        re = New Regex("\[align=(center|left|right)\](.*)\[\/align\]")
        strContent = re.Replace(strContent, "<div align=$1>$2</div>")

        re = New Regex("\[QUOTE\](.*)\[\/QUOTE\]")
        strContent = re.Replace(strContent, "<table style=""width:80%"" cellpadding=5 cellspacing=1 class=tableborder1><TR><TD class=tableborder1>$1</td></tr></table><br>")

        re = New Regex("\[fly\](.*)\[\/fly\]")
        strContent = re.Replace(strContent, "<marquee width=90% behavior=alternate scrollamount=3>$1</marquee>")

        re = New Regex("\[move\](.*)\[\/move\]")
        strContent = re.Replace(strContent, "<MARQUEE scrollamount=3>$1</marquee>")

        ' "[GLOW=255,red,2]t[/GLOW]" gives width 255, glow colour red and strength 2.
        re = New Regex("\[GLOW=*([0-9]*),*(#*[a-z0-9]*),*([0-9]*)\](.[^\[]*)\[\/GLOW]")
        strContent = re.Replace(strContent, "<table width=$1 style=""filter:glow(color=$2, strength=$3)"">$4</table>")

        re = New Regex("\[SHADOW=*([0-9]*),*(#*[a-z0-9]*),*([0-9]*)\](.[^\[]*)\[\/SHADOW]")
        strContent = re.Replace(strContent, "<table width=$1 style=""filter:shadow(color=$2, strength=$3)"">$4</table>")

        re = New Regex("\[i\](.[^\[]*)\[\/i\]")
        strContent = re.Replace(strContent, "<i>$1</i>")

        re = New Regex("\[u\](.[^\[]*)(\[\/u\])")
        strContent = re.Replace(strContent, "<u>$1</u>")

        re = New Regex("\[b\](.[^\[]*)(\[\/b\])")
        strContent = re.Replace(strContent, "<b>$1</b>")

        ' Only sizes 1 to 7 match; other values stay as bracket text.
        re = New Regex("\[size=([1-7])\](.[^\[]*)\[\/size\]")
        strContent = re.Replace(strContent, "<font size=$1>$2</font>")

        '后期处理
        '--------------------------------------------

        '补不成对的 i标签
        strContent = Replace(strContent, "<I></I>", "")

        ' Tags that match no pattern, such as lowercase [img] or a [b] whose text contains "[",
        ' are returned unchanged as bracket text.
        Return strContent
    End Function

#End Region


End Class
