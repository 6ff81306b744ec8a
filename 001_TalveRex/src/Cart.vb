Imports System.web

Public Class Cart
		''' <summary>
		''' Indexes into the first dimension of the cart array, each picking one field of an item,
		''' while the second dimension picks the item; CartToCookie writes fields 0 through 14.
		''' </summary>
		Private Const CC_ProductID = 0
		Private Const CC_Quantity = 1
		Private Const CC_Name = 2
		Private Const CC_Price = 3
		Private Const CC_UniqueKey = 4
		Private Const CC_C_SHBH = 5 '厂商编号
		Private Const CC_C_SPZT = 6 '商品主题
		Private Const CC_C_SPBH = 7 '商品编号
		Private Const CC_C_JCBH = 8 '检测编号
		Private Const CC_C_SPPP = 9 '商品品牌
		Private Const CC_C_DLB = 10 '大类别的英文缩写
		Private Const CC_C_XLB = 11 '小类别的英文缩写
		Private Const CC_C_XH = 12 '型号
		Private Const CC_C_JCGG = 13 '交叉规格

    ''' <summary>
    ''' Sums quantity times price over the cart read back from the CharonCart cookie, returning 0
    ''' when the request has no such cookie; e.g. items (2 at 3.5) and (1 at 10) give 17.
    ''' </summary>
    Public Function dd() '得到总金额
        Dim arr 
        ' Checked first because CookieToCart reads the cookie's Value without testing whether the
        ' cookie is present.
        If HttpContext.Current.Request.Cookies("CharonCart") IsNot Nothing Then
                arr = CookieToCart("CharonCart")
        Else
            Return 0
        End If
        Dim total As Decimal
        total = 0
        Dim intI As Integer
        For intI = 0 To UBound(arr, 2)
            ' Unused slots of the fixed-size array hold Nothing, which VB compares equal to "", so
            ' they are skipped along with blank items.
            If arr(CC_ProductID, intI) <> "" Then
                ' Fields come back as strings and are converted to numbers by late binding before
                ' the multiplication.
                total = (total + arr(CC_Quantity, intI) * (arr(CC_Price, intI)))
            End If
        Next
        Return total
    End Function

    Public Function CCcart_LineTotal(ByVal CCcart,ByVal i) '得到每一种商品的总金额和数量
        ' Quantity times price for item column i, e.g. quantity 3 at price 4 gives 12.
        CCcart_LineTotal = CCcart(CC_Quantity, i) * CCcart(CC_Price, i)
	End Function 
	Public Function CCcart_GrandTotal(ByVal CCcart_SubTotal,ByVal CCcart_Shipping,ByVal CCcart_SalesTax,ByVal CCcart_Discount) '得到总金额
		' e.g. subtotal 100, shipping 10, tax 8 and discount 5 give 113.
		CCcart_GrandTotal = CCcart_SubTotal + CCcart_Shipping + CCcart_SalesTax - CCcart_Discount
	End Function
	
    ''' <summary>
    ''' Serializes each item whose product ID is non-empty as its 15 fields joined by "^", with
    ''' items joined by "|", and stores the text in the response cookie named cookiename, the format
    ''' CookieToCart parses.
    ''' </summary>
    Public Function CartToCookie(ByVal CCcart,ByVal cookiename) As String '把数组变成串，转化成cookie
		' Any exception raised while building the string is swallowed, and the cookie is then not
		' written.
		Try        
            Dim intI, intJ As Integer
            Dim strtemp As String = ""

            For intI = 0 To UBound(CCcart, 2)
                If CCcart(0, intI) <> "" Then
                    For intJ = 0 To 14 '将每一样商品的“信息”列连接到串中
                        strtemp = strtemp & CCcart(intJ, intI) & "^"
                    Next
                    ' Drops the "^" that follows the item's last field.
                    strtemp = Left(strtemp, Len(strtemp) - 1)
                    strtemp = strtemp & "|"
                End If

            Next
        ' Drops the "|" after the last item; with no items the cookie is set to an empty string.
        If strtemp <> "" Then strtemp = Left(strtemp, Len(strtemp) - 1)
        HttpContext.Current.Response.Cookies(cookiename).Value = strtemp
	        Catch
		End Try 
    End Function

    ''' <summary>
    ''' Rebuilds the cart array from the request cookie, splitting items on "|" and fields on "^",
    ''' so item n of the cookie lands in column n; the cookie must exist.
    ''' </summary>
    Public Function CookieToCart(ByVal cookiename)
        ' Fixed capacity of 15 fields by 51 items; a cookie with more of either raises an index
        ' out-of-range exception.
        Dim CCcart(14, 50)
        Dim intI, intJ As Integer
        Dim strTemp As String
        Dim arrTemp(), arrLineItem() As String
        strTemp = HttpContext.Current.Request.Cookies(cookiename).Value '得到所有的商品并放入字符串中格式是商品1|商品2|商品3、、、
        arrTemp = Split(strTemp, "|") '用|把字符串分离为数组
        For intI = 0 To UBound(arrTemp)
            arrLineItem = Split(arrTemp(intI), "^") '将每个商品的各项加入到数组中
            For intJ = 0 To UBound(arrLineItem)
                If arrLineItem(intJ) <> "" Then
                    CCcart(intJ, intI) = arrLineItem(intJ)
                Else
                    ' An empty cookie value splits into one empty item, so column 0 gets an empty
                    ' product ID and callers skip it.
                    CCcart(intJ, intI) = String.Empty
                End If
            Next
        Next
        Return CCcart '返回所有的购物车里的商品保存到二维数组中，也就是所有的商品
    End Function

    '返回数据集的父表
    Public Function MakeParentTable() As DataSet
        ' Create a new DataTable.构建一个新DATATABLE
        Dim table As DataTable
        ' Builds a one-table DataSet listing the CharonCart cookie's items, one row per item with
        ' a non-empty product ID.
        table = New DataTable("ParentTable")

        ' Create a DataColumn and set various properties.
        Dim column As DataColumn
        column = New DataColumn
        column.DataType = System.Type.GetType("System.Int32")
        column.ColumnName = "N_ID"
        column.ReadOnly = True
        column.Unique = True
        ' Add the column to the DataColumnCollection.
        table.Columns.Add(column)

        column = New DataColumn()
        ' Create second column.
        column.DataType = System.Type.GetType("System.Int32")
        column.ColumnName = "N_ProductID"
        column.AutoIncrement = False
        column.Caption = "N_ProductID"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        table.Columns.Add(column)

        ' Create third column.
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.String")
        column.ColumnName = "C_ProductName"
        column.AutoIncrement = False
        column.Caption = "C_ProductName"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        table.Columns.Add(column)

        ' Create fourth column.
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.String")
        ' Price is kept as a string column, unlike the integer ID and quantity columns.
        column.ColumnName = "N_Price"
        column.AutoIncrement = False
        column.Caption = "N_Price"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        table.Columns.Add(column)

        ' Create fifth column.
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.Int32")
        column.ColumnName = "N_Quantity"
        column.AutoIncrement = False
        column.Caption = "N_Quantity"
        column.ReadOnly = False
        column.Unique = False
        ' Add the column to the table.
        table.Columns.Add(column)

        ' Make the ID column the primary key column.
        Dim PrimaryKeyColumns(0) As DataColumn
        ' N_ID takes the item's column index in the cart array, which differs for every row, so
        ' the key cannot repeat.
        PrimaryKeyColumns(0) = table.Columns("N_ID")
        table.PrimaryKey = PrimaryKeyColumns

        ' Instantiate a DataSet.将表增加到记录集中
        Dim dataset As DataSet
        dataset = New DataSet
        dataset.Tables.Add(table)


        Dim arr = CookieToCart("CharonCart")
        ' i starts at 0 by default and walks every item column of the array, 0 to 50.
        Dim i As Integer 'Here is where we'll keep track of which row number we're
        ' Add DataRow object to the table.
        While UBound(arr, 2) >= i
            If arr(CC_ProductID, i) <> "" Then
                Dim row As DataRow
                row = table.NewRow() '构建新的行
                row("N_ID") = i
                ' The strings are converted to Int32 for the integer columns; a non-numeric ID or
                ' quantity makes the assignment throw.
                row("N_ProductID") = arr(CC_ProductID, i)
                row("C_ProductName") = arr(CC_Name, i)
                row("N_Price") = arr(CC_Price, i)
                row("N_Quantity") = arr(CC_Quantity, i)
                table.Rows.Add(row)
            End If

            i = i + 1

        End While

        Return dataset
    End Function
End Class
