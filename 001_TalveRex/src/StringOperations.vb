' Provides string helpers built on the Visual Basic runtime's one-based Mid, Left, Right, Len and
' Asc rather than on String members. The methods keep no state and mostly stand alone: swapCase
' asks isAlphabetic which characters to flip, capitalize rejoins its pieces through arrayToString,
' and CutStr measures width with strLen before deciding whether to cut.
Imports System.Text

Public Class StringOperations

#Region "自定义有关文本函数"

    ''' <summary>
    ''' 获取字符串所含单个字符
    ''' </summary>
    Public Function toCharArray(ByVal str As String) As String()
        Dim i As Integer
        ' Upper bound Len(str) gives one slot more than there are characters, so for "ab" the
        ' result is {"a", "b", Nothing}.
        Dim chars(Len(str)) As String
        For i = 1 To Len(str)
            chars(i - 1) = Mid(str, i, 1)
        Next i
        Return chars
    End Function

    ''' <summary>
    ''' 连接数组元素
    ''' </summary>
    Public Function arrayToString(ByVal arr As String()) As String
        Dim i As Integer
        Dim str As String
        For i = 0 To UBound(arr)
            ' A Nothing element concatenates as empty text, so the extra slot left by toCharArray
            ' adds nothing here.
            str = str & arr(i)
        Next i
        Return str
    End Function

    ''' <summary>
    ''' 是否以开头
    ''' </summary>
    Public Function startsWith(ByVal str As String, ByVal chars As String) As Boolean
        ' An empty prefix matches any string, since Left(str, 0) is empty.
        If Left(str, Len(chars)) = chars Then Return True
        Return False
    End Function

    ''' <summary>
    ''' 是否以结尾
    ''' </summary>
    Public Function endsWith(ByVal str As String, ByVal chars As String) As Boolean
        If Right(str, Len(chars)) = chars Then Return True
        Return False
    End Function

    ''' <summary>
    ''' 重复输出
    ''' </summary>
    ''' <param name="str">原字符串</param>
    ''' <param name="n">重复次数</param>
    Public Function clone(ByVal str As String, ByVal n As Integer) As String
        Dim i As Integer
        Dim sb As New StringBuilder
        For i = 1 To n
            sb.Append(str)
        Next i
        Return sb.ToString
    End Function

    ''' <summary>
    ''' 删除开头
    ''' </summary>
    Public Function trimStart(ByVal str As String, ByVal n As Integer) As String
        ' Mid counts from 1, so starting at n + 1 drops n characters; n = 0 returns the whole
        ' string and n past the end yields an empty string.
        Return Mid(str, n + 1)
    End Function

    ''' <summary>
    ''' 删除结尾
    ''' </summary>
    Public Function trimEnd(ByVal str As String, ByVal n As Integer) As String
        ' For "hello" and n = 2 this is Left("hello", 3) = "hel"; an n above the length gives Left
        ' a negative count, which throws.
        Return Left(str, Len(str) - n)
    End Function

    ''' <summary>
    ''' 是否为字母
    ''' </summary>
    Public Function isAlphabetic(ByVal character As String) As Boolean
        Dim ascCode As Integer = Asc(character)
        ' Only ASCII A-Z and a-z pass, and only the first character of a longer string is checked.
        If (65 <= ascCode And ascCode <= 90) Or (97 <= ascCode And ascCode <= 122) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 大小写互换
    ''' </summary>
    Public Function swapCase(ByVal str As String) As String
        Dim i, ascU, ascD, ascSum As Integer
        Dim sb As New StringBuilder
        Dim s As String
        For i = 1 To Len(str)
            s = Mid(str, i, 1)
            If isAlphabetic(s) Then
                ascU = Asc(UCase(s))
                ascD = Asc(LCase(s))
                ' Upper and lower codes sum to the same total whichever case s has, so subtracting
                ' the current code gives the other case: for "a", 65 + 97 - 97 = 65, which is "A".
                ascSum = ascU + ascD
                sb.Append(Chr(ascSum - Asc(s)))
            Else
                sb.Append(s)
            End If
        Next i
        Return sb.ToString
    End Function

    ''' <summary>
    ''' 首字母大写
    ''' </summary>
    Public Function capitalize(ByVal str As String) As String
        Dim i As Integer
        Dim s As String
        ' Pieces after the first get their space back, and runs of spaces leave empty pieces, so
        ' "ab  cd" becomes "Ab", " ", " Cd" and rejoins as "Ab  Cd".
        Dim st() As String = Split(str, " ")
        For i = 0 To UBound(st)
            If i <> 0 Then s = " "
            s = s & UCase(Left(st(i), 1)) & Mid(st(i), 2)
            st(i) = s
        Next i
        Return arrayToString(st)
    End Function

#End Region

#Region "自定义文本函数"

    Public Function checkstr(ByVal Str As String) As String
        '字符串过滤
        If Trim(Str) = "" Then
            checkstr = ""
        Else
            ' Each single quote in the trimmed text is doubled, so "it's" becomes "it''s";
            ' whitespace-only input returns an empty string.
            checkstr = Replace(Trim(Str), "'", "''")
        End If
    End Function

    Public Function HtmlEncode(ByVal str As String)
        '普通文本到html
        If Trim(str) = "" Then
            HtmlEncode = ""
        Else
            str = Replace(str, ">", "&gt;")
            str = Replace(str, "<", "&lt;")
            str = Replace(str, " ", "&nbsp;")
            str = Replace(str, Chr(9), "&nbsp;")
            str = Replace(str, Chr(34), "&quot;")
            str = Replace(str, Chr(39), "&#39;")
            ' Carriage returns go first so CR LF counts as one LF, and double LFs become a
            ' paragraph break before single LFs turn into line breaks; brackets were escaped
            ' above, so these inserted tags are left intact.
            str = Replace(str, Chr(13), "")
            str = Replace(str, Chr(10) & Chr(10), "</p><p>")
            str = Replace(str, Chr(10), "<br> ")
            HtmlEncode = str
        End If
    End Function


    Public Function strLen(ByVal Str As String) As Integer
        '判断字符串长度，一个汉字长度为2
        If Trim(Str) = "" Then
            strLen = 0
        Else
            Dim WNum
            Dim i
            WNum = 0
            strLen = 0
            WNum = Len(Trim(Str))
            For i = 1 To WNum
                ' Characters with a negative Asc value count as 2, all others as 1.
                If Asc(Mid(Str, i, 1)) < 0 Then
                    strLen = Int(strLen) + 2
                Else
                    strLen = Int(strLen) + 1
                End If
            Next
        End If
    End Function
    Public Function CutStr(ByVal Str As String, ByVal LenNum As Integer) As String
        '截取固定长度的字符
        If strLen(Str) <= LenNum Then
            CutStr = Str
            Exit Function
        Else
            Dim TotNum
            Dim i
            TotNum = 0
            i = 0
            ' Characters are taken until their width exceeds LenNum - 2, then "..." is appended:
            ' "abcdefg" with LenNum 5 stops at width 4, giving "abcd...".
            Do While Not TotNum > LenNum - 2
                i = i + 1
                If Asc(Mid(Str, i, 1)) < 0 Then
                    TotNum = Int(TotNum) + 2
                Else
                    TotNum = Int(TotNum) + 1
                End If
                CutStr = Left(Trim(Str), i) & "..."
            Loop
        End If
    End Function

#End Region

End Class
