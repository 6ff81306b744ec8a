''' <summary>
''' Converts numbers to uppercase Chinese financial text in two independent ways with no shared
''' state. YtoC scales a Decimal to hundredths and walks that digit string against place units
''' ending in yuan, jiao and fen. It counts runs of zeros to decide where 零 and the group units
''' appear. CChinese walks an integer string against four-place units and the group units 万, 亿 and
''' 兆.
''' </summary>
Public Class MoneyFormat

    Sub New()

    End Sub

    Function YtoC(ByVal a As Decimal) As String
        Dim i As Decimal
        Dim zeroCount As Decimal
        Dim strYB As String
        Dim strCB As String
        Dim strS As String
        Dim strC As String
        strS = "零壹贰叁肆伍陆柒捌玖"
        strC = "万仟佰拾亿仟佰拾万仟佰拾元角分"
        zeroCount = 0
        ' Rejects more than two decimals: 1.234 scales to 123.4, which still contains a point.
        If InStr(1, CStr(CDbl(a * 100)), ".") <> 0 Then
            YtoC = "此函数只能转换小数点后有两位以内的数！"
            Exit Function
        End If
        ' 105.2 gives 10520, so k = 5 and strC keeps only the units 佰拾元角分.
        Dim k As Decimal = Len(CStr(Convert.ToInt64(a * 100)))
        strC = Right(strC, k)
        For i = 1 To k
            Dim ii As String = Mid(a * 100, i, 1)
            ' Positions k-2, k-6, k-10 and k-14 hold 元, 万, 亿 and 万. At any other position a zero
            ' is only counted, so the next nonzero digit gets a single 零.
            If i <> (k - 3 + 1) And i <> (k - 7 + 1) And i <> (k - 11 + 1) And i <> (k - 15 + 1) Then
                If ii = 0 Then
                    strYB = ""
                    strCB = ""
                    zeroCount = zeroCount + 1
                ElseIf ii <> 0 And zeroCount <> 0 Then
                    strYB = "零" & Mid(strS, ii + 1, 1)
                    strCB = (Mid(strC, i, 1))
                    zeroCount = 0
                Else
                    strYB = Mid(strS, ii + 1, 1)
                    strCB = (Mid(strC, i, 1))
                    zeroCount = 0
                End If
            Else
                ' A group unit still follows a zero digit unless three zeros precede it; 元 and 亿
                ' are forced back below. Tracing 10520 gives 壹佰, a skipped 0, 零伍元, 贰角, then a
                ' final 0 that adds 整: 壹佰零伍元贰角整.
                If ii <> 0 And zeroCount <> 0 Then
                    strYB = "零" & (Mid(strS, ii + 1, 1))
                    strCB = Mid(strC, i, 1)
                    zeroCount = 0
                ElseIf ii <> 0 And zeroCount = 0 Then
                    strYB = (Mid(strS, ii + 1, 1))
                    strCB = (Mid(strC, i, 1))
                    zeroCount = 0
                ElseIf ii = 0 And zeroCount >= 3 Then
                    strYB = ""
                    strCB = ""
                    zeroCount = zeroCount + 1
                Else
                    strYB = ""
                    strCB = (Mid(strC, i, 1))
                    zeroCount = zeroCount + 1
                End If
                If i = k - 11 + 1 Or i = k - 3 + 1 Then
                    strCB = (Mid(strC, i, 1))
                End If

            End If
            YtoC = YtoC & strYB & strCB
            If i = k And ii = 0 Then
                YtoC = YtoC & "整"
            End If
        Next

        If a = 0 Then
            YtoC = "零元整"
        End If

    End Function

    Function CChinese(ByVal StrEng As String) As String
        If ((Not IsNumeric(StrEng)) Or StrEng Like "*.*" Or StrEng Like "*-*") AndAlso Trim(StrEng) <> "" Then CChinese = "无效的数字" : Exit Function
        If Trim(StrEng) = "" Then CChinese = "" : Exit Function
        Dim NumCh As String, Units As String, BigUnits As String
        NumCh = "零壹贰叁肆伍陆柒捌玖"
        Units = " 拾佰仟 拾佰仟 拾佰仟 拾佰仟"
        BigUnits = " 万亿兆"
        Dim Maxlen As Integer, Pl As Integer
        Dim Ch As String, Result As String
        StrEng = CStr(CDec(StrEng))
        Maxlen = Len(StrEng)
        For Pl = 1 To Maxlen
            Ch = Mid(NumCh, Val(Mid(StrEng, Pl, 1)) + 1, 1)
            ' A zero is dropped when the next digit is also zero or when it ends a four-digit
            ' group, so each run of zeros gives at most one 零.
            If Ch = "零" And Maxlen <> 1 Then
                If Mid(StrEng, Pl + 1, 1) = "0" Or ((Maxlen - Pl + 1) Mod 4) = 1 Then
                    Ch = ""
                End If
            Else
                Ch = Ch + Trim(Mid(Units, Maxlen - Pl + 1, 1))
            End If
            If (Maxlen - Pl + 1) Mod 4 = 1 Then
                Ch = Ch + Mid(BigUnits, (Maxlen - Pl + 1) \ 4 + 1, 1)
                If Pl > 3 Then
                    ' An all-zero group takes back the big unit it just added, so 100000000 yields
                    ' 壹亿 rather than 壹亿万.
                    If Mid(StrEng, Pl - 3, 4) = "0000" Then Ch = Left(Ch, Len(Ch) - 1)
                End If
            End If
            Result = Result + Trim(Ch)
        Next Pl
        CChinese = Result
    End Function

End Class
