''' <summary>
''' Saves one file posted through an HtmlInputFile control into a server directory, after a fixed
''' series of checks. Callers set UploadDir, and optionally AllowOverWrite, AllowMaxSize and
''' AllowExtFile, then call Upload. Upload strips the client path with GetBaseName, takes the
''' extension with GetExtName, and chooses either a time-plus-random name from GetRandomFileName or
''' the original base name. It then checks the directory, an existing file, the extension and the
''' size, in that order, and only then saves. Upload returns True on success; on failure it returns
''' False and puts the reason in ErrMsg, which a later success does not clear.
''' </summary>
Public Class UploadFile
    '-------------------
    '功能：上传单个文件
    '-------------------

    '文件名,不包括路径
    Private LocOrgFileName As String
    ''' <summary>
    ''' Holds the name exactly as the browser posted it, which may include a client-side path; only
    ''' Upload sets it.
    ''' </summary>
    Public ReadOnly Property OrgFileName() As String
        Get
            Return LocOrgFileName
        End Get
    End Property

    '设定或返回新的文件名,不包括路径
    Private LocNewFileName As String
    ''' <summary>
    ''' Upload overwrites this before any check runs, so after a failed call it still holds the name
    ''' that was attempted.
    ''' </summary>
    Public Property NewFileName() As String
        Get
            Return LocNewFileName
        End Get
        Set
        LocNewFileName = Value
        End Set
    End Property

    '设定或返回上传目录
    Private LocUploadDir As String = ""
    ''' <summary>
    ''' Must name an existing directory; an empty value makes Upload fail with a message. The file
    ''' path is built as UploadDir &amp; "\" &amp; name, so a trailing backslash here gives a
    ''' doubled separator.
    ''' </summary>
    Public Property UploadDir() As String
        Get
            Return LocUploadDir
        End Get
        Set
            LocUploadDir = Value
        End Set
    End Property

    '设定或返回是否允许覆盖已存在的同名文件
    Private LocAllowOverWrite As Boolean = False
    Public Property AllowOverWrite() As Boolean
        Get
            Return LocAllowOverWrite
        End Get
        Set
            LocAllowOverWrite = Value
        End Set
    End Property

    '设定或返回允许上传的文件大小(单位:字节)
    'Byte 的范围：0 到 255（有符号字节类型的范围是 -128 到 127）。
    'SByte 的范围：-128 到 127。
    'Single 的范围：-3.4028235E+38 到 3.4028235E+38。
    'Object 的范围：任何类型都可存入 Object 类型的变量。
    'Integer 的范围：-2,147,483,648 到 2,147,483,647。
    'Char 的范围：0 到 65535（无符号）。
    'Long 的范围：-9 223 372 036 854 775 808 到 9 223 372 036 854 775 807。
    'Decimal 的范围：对于带符号的十进制数字，为 +/-7.9228162514264337593543950335；对于带有 28 位小数的数字，则为 +/-0.0000000000000000000000000001。

    '3MB=3x(1024x1024)=3145728。
    Private LocAllowMaxSize As Int32 = 3145728
    ''' <summary>
    ''' Compared with &lt;=, so at the default 3145728 a file of exactly 3145728 bytes passes and
    ''' one of 3145729 bytes is rejected.
    ''' </summary>
    Public Property AllowMaxSize() As Int32
        Get
            Return LocAllowMaxSize
        End Get
        Set
            LocAllowMaxSize = Value
        End Set
    End Property

    '设定或返回允许上传的文件后缀名
    Private LocAllowExtFile As String = "doc,jpg,gif,zip"
    ''' <summary>
    ''' Comma-separated list; IsAllowedExt trims spaces and leading dots from each entry and
    ''' compares without case, so " .JPG" matches a file ending in .jpg.
    ''' </summary>
    Public Property AllowExtFile() As String
        Get
            Return LocAllowExtFile
        End Get
        Set
            LocAllowExtFile = Value
        End Set
    End Property

    '出错误时返回具体的错误信息
    Public ErrMsg As String

    '返回是否上传成功

    Public Function Upload(ByRef file As Web.UI.HtmlControls.HtmlInputFile, Optional ByVal IsRandom As Boolean = True) As Boolean
        ' An empty posted file, or no file chosen, gives length 0 and stops here before any
        ' property is set.
        If file.PostedFile.ContentLength = 0 Then
            ErrMsg = "没有上传文件"
            Return False
        End If

        LocOrgFileName = file.PostedFile.FileName
        Dim StrBaseName As String = GetBaseName(LocOrgFileName)
        ' Takes the extension from the base name, not the full posted path, so a dot in a client
        ' folder name cannot be mistaken for the extension.
        Dim StrExtName As String = GetExtName(StrBaseName)
        Dim NewName As String
        If IsRandom Then
            ' Random names keep the original extension, including its dot, so the extension check
            ' below still applies to them.
            LocNewFileName = GetRandomFileName(LocOrgFileName, StrExtName)
            NewName = LocNewFileName
        Else
            LocNewFileName = StrBaseName
            NewName = LocNewFileName
        End If
        '判断上传目录是否已设定
        If LocUploadDir <> "" Then
            '判断文件夹是否存在
            If System.IO.Directory.Exists(LocUploadDir) = False Then
                ErrMsg = "上传目录" & LocUploadDir & "不存在"
                Return False
            Else
                '判断文件是否已经存在于服务器上
                If System.IO.File.Exists(LocUploadDir & "\" & NewName) And LocAllowOverWrite = False Then
                    ErrMsg = "对不起，服务器上此文件已经存在!"
                    Return False
                End If

                '判断文件扩展名是否合法
                If IsAllowedExt(StrExtName) Then
                    '判断文件是否超过了规定的大小
                    If file.PostedFile.ContentLength <= LocAllowMaxSize Then
                        ' A failure while writing to disk is reported through ErrMsg and returns
                        ' False, like every other failed check.
                        Try
                            '上传文件
                            file.PostedFile.SaveAs(LocUploadDir & "\" & NewName)
                        Catch e As Exception
                            ErrMsg = e.Message
                            Upload = False
                            Exit Function
                        End Try
                    Else
                        ErrMsg = "对不起，只允许上传小于" & LocAllowMaxSize & "字节的文件，上传文件超出最大的允许的大小!"
                        Return False
                    End If
                Else
                    ErrMsg = "对不起，只允许上传以下格式的文件" & LocAllowExtFile & "!"
                    Return False
                End If
            End If
        Else
            ErrMsg = "上传目录未设置"
            Return False
        End If

        Return True
    End Function

    '生成随机文件名.
    '注意同一秒内上传文件过多,还是有可能有相同的文件名,多运行几次
    '1000个,应该就不会重复了.如果企业内部上传,可以不用1-100 的随机数
    Function GetRandomFileName(strFileName As String, strExtName As String) As String
        ' Now is converted to text in the server's current culture, so the digits left after
        ' removing separators depend on the date and time format.
        Dim strTempName As String
        strTempName = Now
        strTempName = Replace(strTempName, "-", "")
        strTempName = Replace(strTempName, ":", "")
        strTempName = Replace(strTempName, "/", "")
        strTempName = Replace(strTempName, " ", "")
        ' Appends a number from 1 to 1000, then the extension with its dot, giving a name such as
        ' the date digits followed by 537.jpg.
        strTempName = strTempName & GetRandomNumber(1, 1000)
        GetRandomFileName = strTempName & strExtName
    End Function

    '生成随机数
    Function GetRandomNumber(Optional ByVal Low As Integer = 1, Optional ByVal High As Integer = 100) As Integer
        Dim Numb As Random
        ' A new Random is seeded from the current tick count on every call, so two calls within
        ' the same tick produce the same number.
        Numb = New Random(CInt(DateTime.Now.Ticks Mod Integer.MaxValue)) '生成随机数对象
        ' Next excludes its upper bound, so High + 1 makes High itself reachable: (1, 1000)
        ' returns 1 to 1000.
        Return (Numb.Next(Low, High + 1))
    End Function

    '取得上传文件的后缀名
    Function GetExtName(strFileName As String) As String
        ' The position of the first dot in the reversed name equals the length of the extension
        ' counted from the end: "a.b.jpg" reversed is "gpj.b.a", the dot is at 4, and Right gives
        ' ".jpg". With no dot, InStr returns 0 and the result is "".
        GetExtName = Right(strFileName, InStr(StrReverse(strFileName), "."))
    End Function

    '取得不含路径的文件名
    Private Function GetBaseName(ByVal strFileName As String) As String
        If strFileName Is Nothing Then Return ""
        ' Removes everything up to the last \, / or :, so "C:\docs\a.jpg" becomes "a.jpg". When
        ' none is found, LastIndexOfAny returns -1, and adding 1 keeps the whole string.
        Return strFileName.Substring(strFileName.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c}) + 1)
    End Function

    '判断后缀名是否在允许列表中
    Private Function IsAllowedExt(ByVal strExtName As String) As Boolean
        If strExtName Is Nothing Then Return False
        ' GetExtName returns the extension with its dot, so the dot is removed before comparing; a
        ' name without an extension gives "" and is rejected.
        Dim strExt As String = strExtName.TrimStart("."c)
        If strExt = "" Then Return False
        Dim strAllowed As String
        For Each strAllowed In Split(LocAllowExtFile, ",")
            ' The True argument makes the comparison ignore case.
            If String.Compare(strAllowed.Trim().TrimStart("."c), strExt, True) = 0 Then Return True
        Next
        Return False
    End Function


End Class
