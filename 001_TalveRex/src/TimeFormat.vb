' Supplies time helpers: the current time as text, the signed seconds between two "HH:MM:SS"
' strings, and conversion between lunar and solar dates for years 1900 to 2011. GetChgDate
' rebuilds its per-year table on every call, then either counts forward from the solar date of
' lunar new year, or finds the lunar new year that precedes a solar date and walks day by day
' through the month lengths. The ChgType enum picks the direction, and no state is kept between
' calls.
Option Explicit On 

Imports System.Math
Imports System.Text


Public Class TimeFormat

    Public Function GetTime() As String
        Dim TimeStr As New StringBuilder
        ' The long time string follows the current culture's format and is prefixed with one
        ' space.
        TimeStr.Append(" " + Now.ToLongTimeString)
        Return TimeStr.ToString
    End Function

    Public Function TimeDiff(ByVal sBegin As String, ByVal sEnd As String) As Integer
        '计算时间相距秒数
        Dim iBegin As Integer, iEnd As Integer, i As Integer
        Dim hBegin As Integer
        Dim mBegin As Integer
        Dim sBeginP As Integer
        Dim hEnd As Integer
        Dim mEnd As Integer
        Dim sEndP As Integer

        ' Fields are read from fixed positions 1-2, 4-5 and 7-8, so both inputs must be
        ' zero-padded "HH:MM:SS"; a non-numeric field makes the conversion throw.
        hBegin = CType(Left(sBegin, 2), Long)
        mBegin = CType(Mid(sBegin, 4, 2), Long)
        sBeginP = CType(Mid(sBegin, 7, 2), Long)
        hEnd = CType(Left(sEnd, 2), Long)
        mEnd = CType(Mid(sEnd, 4, 2), Long)
        sEndP = CType(Mid(sEnd, 7, 2), Long)
        iBegin = hBegin * 3600 + mBegin * 60 + sBeginP
        iEnd = hEnd * 3600 + mEnd * 60 + sEndP
        ' The result is begin minus end: sBegin "10:00:30" and sEnd "09:59:00" give 36030 - 35940
        ' = 90, and swapping them gives -90.
        i = iBegin - iEnd
        Return i
    End Function

    ''' <summary>
    ''' Value 1 asks GetChgDate for lunar-to-solar conversion, value 0 for solar-to-lunar.
    ''' </summary>
    Public Enum ChgType
        阴历转阳历 = 1
        阳历转阴历 = 0
    End Enum

    Public Function GetChgDate(ByVal vDate As String, ByVal ChgType As ChgType) As String

        ' vDate is expected as year-month-day joined by hyphens; the lunar branch uses all three
        ' parts, while the solar branch reparses the whole string as a Date and takes only the
        ' year from this split.
        Dim arrDate() As String = Split(vDate, "-")

        ' Years outside 1900-2011 throw before any lookup, which keeps mYearStr(mYear) within the
        ' entries filled below.
        If arrDate(0) > 2011 Or arrDate(0) < 1900 Then Throw New NotSupportedException("本函数只提供1900年至2011年的日历转换！")


        ' Each year's string is read by position. Characters 1-13 give the lengths of the year's
        ' months in calendar order (digit 0 or 1 added to 29), the leap month right after the month
        ' it repeats. Character 14 is a hex digit naming the leap month, 0 for none. Characters
        ' 15-16 and 17-18 give the solar month and day of lunar new year.
        Dim mYearStr(2011) As String
        Dim mNLMont, mNLDay, mYDay, i As Integer
        Dim mYDate As Date
        Dim mInDate As Date
        Dim mYear As Integer = 0

        mYearStr(1900) = "010010110110180131" '与“年.月.闰月大小.日期”定义一致
        mYearStr(1901) = "010010101110000219"
        mYearStr(1902) = "101001010111000208"
        mYearStr(1903) = "010100100110150129"
        mYearStr(1904) = "110100100110000216"
        mYearStr(1905) = "110110010101000204"
        mYearStr(1906) = "011010101010140125"
        mYearStr(1907) = "010101101010000213"
        mYearStr(1908) = "100110101101000202"
        mYearStr(1909) = "010010101110120122"
        mYearStr(1910) = "010010101110000210"
        mYearStr(1911) = "101001001101160130"
        mYearStr(1912) = "101001001101000218"
        mYearStr(1913) = "110100100101000206"
        mYearStr(1914) = "110101010010150126"
        mYearStr(1915) = "101101010101000214"
        mYearStr(1916) = "110101101010000203"
        mYearStr(1917) = "100101101101020123"
        mYearStr(1918) = "100101011011000211"
        mYearStr(1919) = "010010011011170201"
        mYearStr(1920) = "010010010111000220"
        mYearStr(1921) = "101001001011000208"
        mYearStr(1922) = "101100100101150128"
        mYearStr(1923) = "011010100101000216"
        mYearStr(1924) = "011011010100000205"
        mYearStr(1925) = "101011011010140124"
        mYearStr(1926) = "001010110110000213"
        mYearStr(1927) = "100101010111000202"
        mYearStr(1928) = "010010010111120123"
        mYearStr(1929) = "010010010111000210"
        mYearStr(1930) = "011001001011060130"
        mYearStr(1931) = "110101001010000217"
        mYearStr(1932) = "111010100101000206"
        mYearStr(1933) = "011011010100150126"
        mYearStr(1934) = "010110101101000214"
        mYearStr(1935) = "001010110110000204"
        mYearStr(1936) = "100100110111030124"
        mYearStr(1937) = "100100101110000211"
        mYearStr(1938) = "110010010110170131"
        mYearStr(1939) = "110010010101000219"
        mYearStr(1940) = "110101001010000208"
        mYearStr(1941) = "110110100101060127"
        mYearStr(1942) = "101101010101000215"
        mYearStr(1943) = "010101101010000205"
        mYearStr(1944) = "101010101101140125"
        mYearStr(1945) = "001001011101000213"
        mYearStr(1946) = "100100101101000202"
        mYearStr(1947) = "110010010101120122"
        mYearStr(1948) = "101010010101000210"
        mYearStr(1949) = "101101001010170129"
        mYearStr(1950) = "011011001010000217"
        mYearStr(1951) = "101101010101000206"
        mYearStr(1952) = "010101011010150127"
        mYearStr(1953) = "010011011010000214"
        mYearStr(1954) = "101001011011000203"
        mYearStr(1955) = "010100101011130124"
        mYearStr(1956) = "010100101011000212"
        mYearStr(1957) = "101010010101080131"
        mYearStr(1958) = "111010010101000218"
        mYearStr(1959) = "011010101010000208"
        mYearStr(1960) = "101011010101060128"
        mYearStr(1961) = "101010110101000215"
        mYearStr(1962) = "010010110110000205"
        mYearStr(1963) = "101001010111040125"
        mYearStr(1964) = "101001010111000213"
        mYearStr(1965) = "010100100110000202"
        mYearStr(1966) = "111010010011030121"
        mYearStr(1967) = "110110010101000209"
        mYearStr(1968) = "010110101010170130"
        mYearStr(1969) = "010101101010000217"
        mYearStr(1970) = "100101101101000206"
        mYearStr(1971) = "010010101110150127"
        mYearStr(1972) = "010010101101000215"
        mYearStr(1973) = "101001001101000203"
        mYearStr(1974) = "110100100110140123"
        mYearStr(1975) = "110100100101000211"
        mYearStr(1976) = "110101010010180131"
        mYearStr(1977) = "101101010100000218"
        mYearStr(1978) = "101101101010000207"
        mYearStr(1979) = "100101101101060128"
        mYearStr(1980) = "100101011011000216"
        mYearStr(1981) = "010010011011000205"
        mYearStr(1982) = "101001001011140125"
        mYearStr(1983) = "101001001011000213"
        mYearStr(1984) = "1011001001011A0202"
        mYearStr(1985) = "011010100101000220"
        mYearStr(1986) = "011011010100000209"
        mYearStr(1987) = "101011011010060129"
        mYearStr(1988) = "101010110110000217"
        mYearStr(1989) = "100101010111000206"
        mYearStr(1990) = "010010010111150127"
        mYearStr(1991) = "010010010111000215"
        mYearStr(1992) = "011001001011000204"
        mYearStr(1993) = "011010100101030123"
        mYearStr(1994) = "111010100101000210"
        mYearStr(1995) = "011010110010180131"
        mYearStr(1996) = "010110101100000219"
        mYearStr(1997) = "101010110110000207"
        mYearStr(1998) = "100100110110150128"
        mYearStr(1999) = "100100101110000216"
        mYearStr(2000) = "110010010110000205"
        mYearStr(2001) = "110101001010140124"
        mYearStr(2002) = "110101001010000212"
        mYearStr(2003) = "110110100101000201"
        mYearStr(2004) = "010110101010120122"
        mYearStr(2005) = "010101101010000209"
        mYearStr(2006) = "101010101101170129"
        mYearStr(2007) = "001001011101000218"
        mYearStr(2008) = "100100101101000207"
        mYearStr(2009) = "110010010101150126"
        mYearStr(2010) = "101010010101000214"
        mYearStr(2011) = "101101001010000203"

        ' mYear is the year the search starts from; the solar branch may lower it.
        mYear = CType(arrDate(0), Integer)

        ' Starts from the solar date of lunar new year, then adds the whole lunar months before
        ' the given month, the leap month too when the given month comes after it. Each month adds
        ' 29 plus its digit.
        If (ChgType = TimeFormat.ChgType.阴历转阳历) Then
            mNLMont = CType(Val(Mid(mYearStr(mYear), 15, 2)), Integer) '农历月份
            mNLDay = CType(Val(Mid(mYearStr(mYear), 17, 2)), Integer) '农历日数

            ' mYDate is the solar date of lunar new year, which is day 1 of month 1 of that lunar
            ' year.
            mYDate = DateSerial(mYear, mNLMont, mNLDay) '阳历与农历年头的公历对应时间

            mNLDay = CType(arrDate(2), Integer)
            ' With month 3, day 10 and digits 1 and 0 for months 1 and 2, mNLDay becomes 10 + 30 +
            ' 29 = 69, so the result lands 68 days after new year.
            For i = 1 To arrDate(1) - 1
                '加上农历月份中已过天数
                mNLDay = mNLDay + 29 + CType(Val(Mid(mYearStr(arrDate(0)), i, 1)), Integer)
            Next i
            ' Val with the "&H" prefix reads the leap digit as hex, so "A" means 10. When a leap
            ' month exists and the given month is past it, one more month of 29 plus the digit at
            ' the given month's position is added.
            If Mid(mYearStr(mYear), 14, 1) <> "0" And arrDate(1) > Val("&H" & Mid(mYearStr(mYear), 14, 1)) Then mNLDay = mNLDay + 29 + CType(Val(Mid(mYearStr(mYear), arrDate(1), 1)), Integer)


            '返回阳历日期
            Return CType(DateAdd(DateInterval.Day, mNLDay - 1, mYDate), String)

        Else

            ' Each pass takes the solar new-year date of mYear; if the input falls before it, the
            ' date belongs to the previous lunar year, so mYear drops by one and the test repeats.
            Do
                mNLMont = CType(Val(Mid(mYearStr(mYear), 15, 2)), Integer) '农历月份
                mNLDay = CType(Val(Mid(mYearStr(mYear), 17, 2)), Integer) '农历日数
                mYDate = DateSerial(mYear, mNLMont, mNLDay) '阳历与农历年头的公历对应时间

                Try

                    ' A string that cannot become a Date is reported as NotSupportedException
                    ' instead of the conversion's own exception.
                    mInDate = CType(vDate, Date)
                Catch ex As Exception
                    Throw New NotSupportedException("阳历日期输入错误！")
                End Try

                ' DateDiff with a Day interval counts whole days, so the week arguments do not
                ' change the result; mYDay is the zero-based day offset from lunar new year.
                mYDay = DateDiff(DateInterval.Day, mYDate, mInDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                If mYDay >= 0 Then Exit Do
                mYear = mYear - 1

            Loop
            ' Walks forward mYDay days from the first day of the first month. A month ends when
            ' the day reaches 30 plus the digit at its position, so digit 0 gives 29 days.
            mNLDay = 1
            mNLMont = 1
            Dim Runyue As Boolean = False
            Dim mPos As Integer = 1
            ' With first digit 0, mYDay 28 ends on month 1 day 29, while mYDay 29 moves the day to
            ' 30, which closes the 29-day month and gives month 2 day 1.
            For i = 1 To mYDay '判断日期落在哪天
                mNLDay = mNLDay + 1
                If (mNLDay = 30 + CType(Mid(mYearStr(mYear), mPos, 1), Double)) Then
                    ' Hex lets months 10-12 fit in one character. A value of 0 never matches,
                    ' because mNLMont starts at 1 and only grows. After the named month ends, the
                    ' leap month repeats the same month number, using the length from the next
                    ' position.
                    mPos = mPos + 1
                    ' Runyue is cleared as soon as the leap month ends, so a month number is
                    ' repeated at most once.
                    If (Not Runyue And mNLMont = Val("&H" & Mid(mYearStr(mYear), 14, 1))) Then
                        Runyue = True   '判断闰月
                    Else
                        Runyue = False
                        mNLMont = mNLMont + 1
                    End If
                    mNLDay = 1

                End If

            Next i
            ' The result is not zero-padded and carries no leap flag, so a day in a leap month
            ' shows the same month number as the regular month; the year may be one less than the
            ' input year.
            Return mYear & "-" & mNLMont & "-" & mNLDay
        End If

    End Function
End Class
