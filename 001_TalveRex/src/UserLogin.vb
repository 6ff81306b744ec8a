Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpContext
Imports System.Text
''' <summary>
''' Tracks online visitors in the application-wide string Application("online"), which every request
''' shares. Each record holds six |-separated fields: name, last-seen time, the code cookie, IP, and
''' two more fields. Each record ends with a comma, so splitting on commas leaves one empty element
''' at the end, and every loop here skips it by running only while UBound is greater than the index.
''' </summary>
Public Class UserLogin
    Public Function FirstLooking()
        Dim strCode As String
        ' Before anything else, every guest record (first field 客人) is removed from the list, so
        ' at most the current visitor is added back as a guest below.
        DelKR()
        Dim iLimitWaitMinutes As Integer = 20
        If HttpContext.Current.Request.Cookies("code") Is Nothing Then
            Randomize()
            ' Builds a 12-character code. 9 * Rnd() + 48 falls between 48 and 57 and is rounded
            ' when passed to Chr, so every character is a digit 0 to 9.
            Do While (Len(strCode) < 12)
                Dim strNewAdd As String
                strNewAdd = (Chr((9 * Rnd()) + 48))
                strCode = strCode & strNewAdd
            Loop
            HttpContext.Current.Response.Cookies("code").Value = strCode
            HttpContext.Current.Response.Cookies("code").Expires = DateTime.Now.AddYears(1)
            ' Copying the new cookie into the request collection lets the rest of this method read
            ' Request.Cookies("code") on the same request that created it.
            HttpContext.Current.Request.Cookies.Set(HttpContext.Current.Response.Cookies("code"))
            '输出Cookie，随机码(12位)，纪录客人登陆IP
        End If
        Dim ltmpDates As Date = DateTime.Now
        Dim byMeUrl As New UrlFormat
        Dim sUserIP As String = byMeUrl.GetUserIP()
        ' The lock serializes changes to the shared online string across concurrent requests until
        ' UnLock at the end.
        HttpContext.Current.Application.Lock()
        ' A substring test: the visitor counts as already listed if the code text appears anywhere
        ' in the string.
        If InStr(HttpContext.Current.Application("online"), HttpContext.Current.Request.Cookies("code").Value) = 0 Then
            If HttpContext.Current.Application("online") = "" Then
                HttpContext.Current.Application("online") = "客人|" & ltmpDates & "|" & HttpContext.Current.Request.Cookies("code").Value & "|" & sUserIP & "|" & "客户" & "|" & "客户编号" & ","
                '如果这个人第一次访问本站，将在线客人加入
            Else
                ' New visitors are appended as a guest with placeholder values in the last two
                ' fields.
                HttpContext.Current.Application("online") = HttpContext.Current.Application("online") + "客人" + "|" + ltmpDates.ToString + "|" + HttpContext.Current.Request.Cookies("code").Value + "|" + sUserIP + "|" + "客户" + "|" + "客户编号" + ","
            End If
        Else
            '如果曾经访问过本站
            Dim intI As Integer = 0
            Dim TempList() As String '临时变量
            Dim Temp() As String
            TempList = Split(HttpContext.Current.Application("online"), ",")
            While UBound(TempList) > intI
                Temp = Split(TempList(intI), "|")
                '列出在线人列表，是纪录的一条，用|分开
                If Temp(2) = HttpContext.Current.Request.Cookies("code").Value Then
                    Exit While '强制中止循环
                End If
                intI += 1
            End While
            ' Replace removes the matching record together with its trailing comma. The record is
            ' then re-appended at the end with the current time, keeping its name and last two
            ' fields from Temp.
            HttpContext.Current.Application("online") = Replace(HttpContext.Current.Application("online"), TempList(intI) & ",", "")
            '将已有人的信息删除，但保留信息数组在Temp，用于给已有人加入新信息
            HttpContext.Current.Application("online") = HttpContext.Current.Application("online") + Temp(0) + "|" + ltmpDates.ToString + "|" + HttpContext.Current.Request.Cookies("code").Value + "|" + sUserIP + "|" + Temp(4) + "|" + Temp(5) + ","
            '给已有人加入新信息
        End If

        ' 可以根据需要设置多个在线用户接受在线限制时间。
        Dim intJ As Integer = 0
        Dim OnlineList() As String = Split(HttpContext.Current.Application("online"), ",")
        ' Prunes records whose last-seen time, parsed from field 1 by DateDiff, is more than
        ' iLimitWaitMinutes (20) minutes before now. The body does not use intK, so the same
        ' removal is repeated once per field; after the first removal, Replace finds nothing.
        While UBound(OnlineList) > intJ
            Dim Temp() As String '时间临时变量
            Temp = Split(OnlineList(intJ), "|")
            Dim intK As Integer ''value
            For intK = 0 To UBound(Temp)
                Try
                    If HttpContext.Current.Request.Cookies("userInfo") IsNot Nothing Then
                        If DateDiff("n", Temp(1), ltmpDates) <= iLimitWaitMinutes Then
                        Else
                            HttpContext.Current.Application("online") = Replace(HttpContext.Current.Application("online"), OnlineList(intJ) & ",", "")
                            '将超时无动作人员信息删除
                        End If
                    Else
                        ' And evaluates both sides. In this branch the userInfo cookie is Nothing,
                        ' so reading its RYDM value throws, and control goes to the Catch below.
                        If DateDiff("n", Temp(1), ltmpDates) > iLimitWaitMinutes And Temp(0) <> HttpContext.Current.Request.Cookies("userInfo")("RYDM") Then
                            HttpContext.Current.Application("online") = Replace(HttpContext.Current.Application("online"), OnlineList(intJ) & ",", "") '将超时无动作人员信息删除
                        End If
                    End If

                Catch
                    ' Creates an empty userInfo cookie lasting 20 minutes and puts it in both
                    ' response and request, then applies the same timeout rule to the current
                    ' record.
                    Dim JcookieClientHy As New HttpCookie("userInfo")
                    JcookieClientHy.Values("RYID") = ""
                    JcookieClientHy.Values("RYDM") = ""
                    JcookieClientHy.Values("RYMC") = ""
                    JcookieClientHy.Values("BMID") = ""
                    JcookieClientHy.Values("RYQX") = ""
                    JcookieClientHy.Values("BCDLSJ") = DateTime.Now.ToString()
                    JcookieClientHy.Expires = DateTime.Now.AddMinutes(20)
                    HttpContext.Current.Response.Cookies.Add(JcookieClientHy)
                    HttpContext.Current.Request.Cookies.Set(JcookieClientHy)
                    If DateDiff("n", Temp(1), ltmpDates) > iLimitWaitMinutes Then
                        HttpContext.Current.Application("online") = Replace(HttpContext.Current.Application("online"), OnlineList(intJ) & ",", "")
                        '将超时无动作人员信息删除
                    End If
                End Try
            Next
            intJ += 1
        End While
        HttpContext.Current.Application.UnLock()

    End Function
    '  ``````````让假/VIP/会员//访客真正退出
    Public Function DelKR()
        Dim intJ As Integer = 0
        Dim OnlineList() As String = Split(HttpContext.Current.Application("online"), ",")
        While UBound(OnlineList) > intJ
            Dim Temp() As String '时间临时变量
            Temp = Split(OnlineList(intJ), "|")
            Dim intK As Integer ''value
            For intK = 0 To UBound(Temp)
                ' Any record whose first field is 客人 is removed, together with its trailing comma;
                ' the other records stay.
                If Temp(0).ToString = "客人" Then
                    HttpContext.Current.Application("online") = Replace(HttpContext.Current.Application("online"), OnlineList(intJ) & ",", "")
                End If
            Next
            intJ += 1
        End While
    End Function

    ''' <summary>
    ''' Counts the records whose first field is not 客人, that is, the visitors listed under a name.
    ''' </summary>
    Public Function CountHY() As Integer
        Dim intJ As Integer = 0
        Dim intY As Integer = 0
        Dim OnlineList() As String = Split(HttpContext.Current.Application("online"), ",")
        While UBound(OnlineList) > intJ
            Dim Temp() As String '时间临时变量
            Temp = Split(OnlineList(intJ), "|")
            If Temp(0).ToString <> "客人" Then
                intY += 1
            End If
            intJ += 1
        End While
        Return intY
    End Function
    Public Function LoginOut()
        '登出操作，清除Cookie，清除用户在线信息
        Dim intJ As Integer = 0
        Dim OnlineList() As String = Split(HttpContext.Current.Application("online"), ",")
        While UBound(OnlineList) > intJ
            Dim Temp() As String '时间临时变量

            Temp = Split(OnlineList(intJ), "|")
            Dim intK As Integer ''value
            For intK = 0 To UBound(Temp)
                ' Matches the visitor by the code cookie in field 2 and removes that record. The
                ' GoTo then leaves both loops at once.
                If Temp(2) = HttpContext.Current.Request.Cookies("code").Value Then
                    HttpContext.Current.Application("online") = Replace(HttpContext.Current.Application("online"), OnlineList(intJ) & ",", "")
                    GoTo ExpireCookie
                End If
            Next

            intJ += 1
        End While
ExpireCookie:
        ' Reached whether or not a record matched. Setting the expiry to yesterday makes the
        ' browser discard the userInfo cookie.
        HttpContext.Current.Response.Cookies("userInfo").Expires = DateTime.Now.AddDays(-1)
    End Function
    ''' <summary>
    ''' Takes a string in the same comma and | format as the online list and returns field 4
    ''' followed by field 3 in parentheses, with a comma after each record. The For loop runs
    ''' exactly once per record.
    ''' </summary>
    Public Function OnlineUser(ByVal UserList) As String
        '编写在线用户列表
        Dim intJ As Integer = 0
        Dim ClmList As New StringBuilder
        Dim UserRows() As String = Split(UserList, ",")
        While UBound(UserRows) > intJ
            Dim ClomList() As String '列表临时变量
            Dim intK As Integer
            ClomList = Split(UserRows(intJ), "|")

            For intK = 0 To 0
                ClmList.Append(ClomList(4))
                ClmList.Append("(")
                ClmList.Append(ClomList(3))
                ClmList.Append("),")
            Next
            intJ += 1
        End While
        Return ClmList.ToString

    End Function

    ''' <summary>
    ''' Returns a one-table DataSet with a row for each non-guest record in the online list. Columns
    ''' map to fields 0 to 5 in order.
    ''' </summary>
    Public Function MakeParentTable() As DataSet

        ' Create a new DataTable.
        Dim parentTable As DataTable = New DataTable("ParentTable")
        ' Declare variables for DataColumn and DataRow objects.
        Dim column As DataColumn
        Dim row As DataRow
        Dim strOnline As String
        ' Create new DataColumn, set DataType, 
        ' ColumnName and add to DataTable.    
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.Int32")
        column.ColumnName = "id"
        column.ReadOnly = True
        ' id is the primary key and is filled with the record's position in the list, so positions
        ' skipped for guests leave gaps in the ids.
        column.Unique = True
        ' Add the Column to the DataColumnCollection.
        parentTable.Columns.Add(column)

        ' Create second column.
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.String")
        column.ColumnName = "C_ZXYH"
        column.AutoIncrement = False
        column.Caption = "C_ZXYH"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        parentTable.Columns.Add(column)

        ' Create third column.
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.DateTime")
        column.ColumnName = "DT_ZXYH"
        column.AutoIncrement = False
        column.Caption = "DT_ZXYH"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        parentTable.Columns.Add(column)
        ' Create fourth column.
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.String")
        column.ColumnName = "C_BSMM"
        column.AutoIncrement = False
        column.Caption = "C_BSMM"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        parentTable.Columns.Add(column)
        ' Create fifth column.
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.String")
        column.ColumnName = "C_MMIP"
        column.AutoIncrement = False
        column.Caption = "C_MMIP"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        parentTable.Columns.Add(column)
        ' Create sixth column.
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.String")
        column.ColumnName = "C_ZSXM"
        column.AutoIncrement = False
        column.Caption = "C_ZSXM"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        parentTable.Columns.Add(column)
        ' Create seventh column.
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.Int32")
        column.ColumnName = "N_YHID"
        column.AutoIncrement = False
        column.Caption = "N_YHID"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        parentTable.Columns.Add(column)

        ' Make the ID column the primary key column.
        Dim PrimaryKeyColumns(0) As DataColumn
        PrimaryKeyColumns(0) = parentTable.Columns("id")
        parentTable.PrimaryKey = PrimaryKeyColumns

        ' Instantiate the DataSet variable.
        Dim dataSet As DataSet = New DataSet()
        ' Add the new DataTable to the DataSet.
        dataSet.Tables.Add(parentTable)
        strOnline = HttpContext.Current.Application("online")
        '列出在线人列表，是纪录的一条，用|分开
        Dim intJ As Integer = 0
        Dim Temp() As String
        Temp = Split(strOnline, ",")
        While UBound(Temp) > intJ
            Dim Temp1() As String '列表临时变量
            Temp1 = Split(Temp(intJ), "|")
            If Temp1(0).ToString <> "客人" Then
                row = parentTable.NewRow()
                row("id") = intJ
                row("C_ZXYH") = Temp1(0).ToString
                ' The text of fields 1 and 5 is converted to the column types DateTime and Int32
                ' on assignment, so a record whose field 5 is not numeric makes this method throw.
                row("DT_ZXYH") = Temp1(1).ToString
                row("C_BSMM") = Temp1(2).ToString
                row("C_MMIP") = Temp1(3).ToString
                row("C_ZSXM") = Temp1(4).ToString
                row("N_YHID") = Temp1(5).ToString
                parentTable.Rows.Add(row)
            End If
            intJ += 1
        End While
        Return dataSet
    End Function

End Class
