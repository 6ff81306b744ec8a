Imports System.Text.RegularExpressions
''' <summary>
''' Validators for e-mail addresses and identity card numbers.
''' </summary>
Public Class YZ
    ''' <summary>
    ''' The function name holds the result: it starts True, and each failed rule sets it to False
    ''' and exits. The rules are: exactly one "@"; both parts non-empty and made only of letters,
    ''' digits, "_", "-" and "."; no part starting or ending with "."; a "." in the domain; a last
    ''' label of 2 or 3 characters; and no "..".
    ''' </summary>
    Public Function IsValidEmail(ByVal email As String) As Boolean

        Dim sTmp
        Dim i
        Dim j
        Dim k

        IsValidEmail = True

        sTmp = Split(email, "@")

        ' We expect a single "@" in an email address.
        If UBound(sTmp) <> 1 Then
            IsValidEmail = False
            Exit Function
        End If
        For Each i In sTmp
            If Len(i) <= 0 Then
                IsValidEmail = False
                Exit Function
            End If

            ' Check that only appropriate chars have been used.
            For j = 1 To Len(i)
                k = LCase(Mid(i, j, 1))
                If InStr("abcdefghijklmnopqrstuvwxyz_-.", k) <= 0 _
                    And Not IsNumeric(k) Then
                    IsValidEmail = False
                    Exit Function
                End If
            Next

            If Left(i, 1) = "." Or _
               Right(i, 1) = "." Then
                IsValidEmail = False
                Exit Function
            End If

        Next

        ' We expect at least one "." after the "@".
        If InStr(sTmp(1), ".") <= 0 Then
            IsValidEmail = False
            Exit Function
        End If

        ' For "mail.com", the length is 8 and the last dot is at 5, so j is 3 and passes; "y.info"
        ' gives 4 and fails.
        j = Len(sTmp(1)) - InStrRev(sTmp(1), ".")
        If (j <> 2 And j <> 3) Then
            IsValidEmail = False
            Exit Function
        End If

        ' Any occurance of ".." won't make sense.
        If InStr(email, "..") > 0 Then
            IsValidEmail = False
            Exit Function
        End If

    End Function

    ''验证身份证号.生日 性别
    Public Function idcard_check(ByVal id As String, ByVal birthday As String, ByVal sex As Integer) As Boolean
        ' The birthday is read by position as yyyy-mm-dd. A 15-digit id must hold yymmdd at digits
        ' 7–12, and an 18-digit id must hold yyyymmdd at digits 7–14. The 15th or 17th digit must
        ' be odd for sex 1 and even for sex 0. Any other sex value gives False, and no check digit
        ' is tested.
        Dim d As String, c As Integer
        Dim datestring, datestring2 As String
        If Len(id) <> 15 And Len(id) <> 18 Then
            Return False
        End If
        For c = 1 To Len(id)
            d = Mid(id, c, 1)
            If (d < "0" Or d > "9") And Not (c = 18 And d = "X") Then
                Return False
            End If
        Next
        datestring = Left(birthday, 4) + Mid(birthday, 6, 2) + Mid(birthday, 9, 2)
        datestring2 = Mid(birthday, 3, 2) + Mid(birthday, 6, 2) + Mid(birthday, 9, 2)
        If Len(id) = 15 Then
            If Mid(id, 7, 6) <> datestring2 Then
                Return False
            ElseIf (Int(Mid(id, 15, 1)) Mod 2 = 1) And (sex = 1) Then
                Return True
            ElseIf (Int(Mid(id, 15, 1)) Mod 2 = 0) And (sex = 0) Then
                Return True
            Else
                Return False
            End If
        ElseIf Mid(id, 7, 8) <> datestring Then
            Return False
        ElseIf (Int(Mid(id, 17, 1)) Mod 2 = 1) And (sex = 1) Then
            Return True
        ElseIf (Int(Mid(id, 17, 1)) Mod 2 = 0) And (sex = 0) Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Returns "region,yyyy-mm-dd,True|False", where the last part is True when the 17th digit is
    ''' odd. It returns "" when the format fails, and a message for a bad region, date or checksum.
    ''' </summary>
    Private Function CheckCidInfo(ByVal cid As String) As String
        Dim area As String() = New String() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "北京", "天津", "河北", "山西", "内蒙古", Nothing, Nothing, Nothing, Nothing, Nothing, "辽宁", "吉林", "黑龙江", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "上海", "江苏", "浙江", "安微", "福建", "江西", "山东", Nothing, Nothing, Nothing, "河南", "湖北", "湖南", "广东", "广西", "海南", Nothing, Nothing, Nothing, "重庆", "四川", "贵州", "云南", "西藏", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "陕西", "甘肃", "青海", "宁夏", "新疆", Nothing, Nothing, Nothing, Nothing, Nothing, "台湾", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "香港", "澳门", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "国外"}
        Dim iSum As Double = 0
        Dim info As String = ""
        Dim objReg As New System.Text.RegularExpressions.Regex("^\d{17}(\d|x)$")
        Dim objMatch As System.Text.RegularExpressions.Match = objReg.Match(cid)
        If (Not objMatch.Success) Then
            Return ""
        End If
        cid = cid.ToLower()
        ' Mapping x to "a" lets the hex parse read the check character as 10.
        cid = cid.Replace("x", "a")
        If (area(Integer.Parse(cid.Substring(0, 2))) Is Nothing) Then
            Return "非法地区"
        End If
        Try
            Dim strDate As String = (cid.Substring(6, 4) + "-" + cid.Substring(10, 2) + "-" + cid.Substring(12, 2))
            Dim time As DateTime = DateTime.Parse(strDate)
        Catch
            Return "非法生日"
        End Try

        Dim i As Integer = 17
        While (i >= 0)
            ' Digit 18-i is weighted by 2^i mod 11. For the first digit that is 2^17 mod 11 = 7,
            ' matching ArrInt. The check digit is weighted 1, and a valid number gives a sum with
            ' remainder 1.
            iSum = (iSum + ((Math.Pow(2, i) Mod 11) * Integer.Parse(cid(17 - i).ToString(), System.Globalization.NumberStyles.HexNumber)))
            i = (i - 1)
        End While
        If ((iSum Mod 11) <> 1) Then
            Return "非法证号"
        End If
        Return (area(Integer.Parse(cid.Substring(0, 2))) + ",") _
                    + (cid.Substring(6, 4) + "-") _
                    + (cid.Substring(10, 2) + "-") _
                    + (cid.Substring(12, 2) + ",") _
                    & (Integer.Parse(cid.Substring(16, 1)) Mod 2 = 1)
    End Function

    ''' <summary>
    ''' Expects 15 digits. It inserts "18" after the six-digit prefix when 19yy is no earlier than
    ''' 14 years before now, and "19" otherwise, then appends a check character.
    ''' </summary>
    Public Function GetNewIDCard(ByVal IDCard As String) As String '15到18位身份证函数
        Dim ArrInt() As String = Split("7,9,10,5,8,4,2,1,6,3,7,9,10,5,8,4,2,1", ",")
        Dim ArrCh() As String = Split("1,0,X,9,8,7,6,5,4,3,2", ",")
        Dim i As Integer
        Dim s As Integer
        Dim year As String = Mid(IDCard, 7, 2)
        Dim nowyear As Date = Now.AddYears(-14)
        If CInt("19" & year) >= nowyear.Year Then
            IDCard = Mid(IDCard, 1, 6) & "18" & Mid(IDCard, 7, 9)
        Else
            IDCard = Mid(IDCard, 1, 6) & "19" & Mid(IDCard, 7, 9)
        End If
        For i = 0 To 16
            ' The string operands are converted for the multiplication, so a non-digit raises an
            ' error. The sum mod 11 indexes ArrCh, so remainder 2 gives "X".
            s = s + ArrInt(i) * Mid(IDCard, i + 1, 1)
        Next
        Return IDCard & ArrCh(s Mod 11)
    End Function
End Class
