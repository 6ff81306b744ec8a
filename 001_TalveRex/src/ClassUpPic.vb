Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Web

''' <summary>
''' Validates one uploaded image, saves it unchanged under the chosen path's "max" folder, and
''' writes a thumbnail with the same file name under its "min" folder. The constructor must run
''' first, because it fixes the path, the size limit and the new name that GetSavedFileName uses.
''' </summary>
Public Class ClassUpPic
    Dim vPicFile As UI.HtmlControls.HtmlInputFile
    Dim vSmallPicSize As Integer  ' PicSize
    Dim vUpFileSize As Integer   '文件上传的大小
    Dim vUpPicPath As String   '上传文件的路径
    Dim vNewPicName As String   '上传的新的文件
    Dim vTmpPicName As String  'ico png 过高的图片 缩小图片要先得转换成别的格式的图片

    Private PicMin, PicMax As Image
    Private PicFormat As ImageFormat
    Private MinHeight, MinWidth As Decimal


    Public Enum PicType
        Face = 1   ' 头像
        Photo = 2  ' 照片
        Pic = 3    '图片
    End Enum
    Public Sub New(ByVal PicFile As UI.HtmlControls.HtmlInputFile, ByVal UpPicType As PicType)
        vPicFile = PicFile
        ' The application value is treated as a byte limit: GetSavedFileName compares it with
        ' ContentLength, and converts it to megabytes only for the error message.
        vUpFileSize = CInt(HttpContext.Current.Application("UpFileSize"))
        Select Case UpPicType
            Case PicType.Face
                vUpPicPath = "upload/images/Face"
                vSmallPicSize = 150
                ' Face files are named after the session's member ID, so a member's repeated
                ' upload with the same extension replaces the earlier file, while the other types
                ' get a fresh GUID each time.
                vNewPicName = HttpContext.Current.Session("MemberID") & "." & GetRightByChar(vPicFile.PostedFile.FileName, ".")   '上传的新的文件
            Case PicType.Photo
                vUpPicPath = "upload/images/Photo"
                vSmallPicSize = 150
                vNewPicName = System.Guid.NewGuid.ToString & "." & GetRightByChar(vPicFile.PostedFile.FileName, ".")   '上传的新的文件
            Case PicType.Pic
                vUpPicPath = "upload/images/Pic"
                vSmallPicSize = 550
                vNewPicName = System.Guid.NewGuid.ToString & "." & GetRightByChar(vPicFile.PostedFile.FileName, ".")   '上传的新的文件
        End Select
    End Sub
    ''' <summary>
    ''' 将图片保存在 Web应用 (网站) 的一个指定目录内
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSavedFileName() As String
        If vPicFile.PostedFile.FileName = "" Then
            Throw New NotSupportedException("文件为空，请您选择上传的图片文件！")
        ElseIf Left(vPicFile.PostedFile.ContentType, 5) <> "image" OrElse InStr(",jpg,jpeg,gif,png,bmp,ico,", "," & LCase(GetRightByChar(vNewPicName, ".")) & ",") = 0 Then
            Throw New NotSupportedException("文件格式不合法，请选取有效的图片文件！" & vPicFile.PostedFile.ContentType)
        ElseIf vPicFile.PostedFile.ContentLength > vUpFileSize Then
            Dim tmpSize As Decimal
            tmpSize = vUpFileSize / 1024 / 1024
            Throw New NotSupportedException("上传的图片文件太大,最大支持" & Format(tmpSize, "##,##0") & "M！")
        End If
        '文件类型是图片 且文件大小小于上传的大小
        '将文件保存在服务器上
        vPicFile.PostedFile.SaveAs(HttpContext.Current.Server.MapPath(vUpPicPath & "/max/") & vNewPicName)
        vPicFile.Dispose()
        PicMax = Image.FromFile(HttpContext.Current.Server.MapPath(vUpPicPath & "/max/") & vNewPicName)

        '如果不是gif 或png 格式的缩小文件 图片 且图片的size 大于 设置的宽度 文件格式为png
        If Not (PicMax.RawFormat.Equals(Imaging.ImageFormat.Gif) Or PicMax.RawFormat.Equals(Imaging.ImageFormat.Png)) _
            AndAlso (PicMax.Height > vSmallPicSize Or PicMax.Width > vSmallPicSize) Then
            ' Images that are not GIF or PNG and exceed the thumbnail size in either dimension are
            ' re-saved as a temporary PNG and reloaded. The thumbnail is then built from that PNG
            ' copy.
            vTmpPicName = System.Guid.NewGuid.ToString & ".png"
            PicMax.Save(HttpContext.Current.Server.MapPath(vUpPicPath & "/max/") & vTmpPicName, Imaging.ImageFormat.Png)
            PicMax.Dispose()   '释放源图片
            PicMax = Image.FromFile(HttpContext.Current.Server.MapPath(vUpPicPath & "/max/") & vTmpPicName)
        End If


        ' The thumbnail is always encoded as JPEG, even though its file name keeps the uploaded
        ' extension.
        PicMin = GetMinPic(PicMax)
        PicMin.Save(HttpContext.Current.Server.MapPath(vUpPicPath & "/min/") & vNewPicName, Imaging.ImageFormat.Jpeg)
        PicMin.Dispose()
        PicMax.Dispose()   '释放源图片
        ' vTmpPicName stays empty unless the PNG conversion above ran, so the temporary copy is
        ' deleted only when one was made.
        If vTmpPicName <> "" Then
            System.IO.File.Delete(HttpContext.Current.Server.MapPath(vUpPicPath & "/max/") & vTmpPicName)
        End If
        Return vNewPicName
    End Function


    ''' <summary>
    '获取小照片
    ''' </summary>
    ''' <param name="MaxPic">上传的源大图片 没有保存到服务器的</param>
    ''' <returns>小图片</returns>
    ''' <remarks></remarks>
    Private Function GetMinPic(ByVal MaxPic As Image) As Image
        ' The longer side becomes vSmallPicSize and the other side is scaled by the same ratio.
        ' For example, 600x300 with a limit of 150 gives 150 by 300/(600/150) = 75.
        If MaxPic.Height > vSmallPicSize Or MaxPic.Width > vSmallPicSize Then
            '如果原图片的长度或宽度 大于设置的缩小的图片宽度
            If MaxPic.Height > MaxPic.Width Then
                '图片的高度大于宽度
                '将小图片的高度设为定值 、宽度按比例缩小
                MinWidth = MaxPic.Width / (MaxPic.Height / vSmallPicSize)
                MinHeight = vSmallPicSize
            Else
                MinWidth = vSmallPicSize
                MinHeight = MaxPic.Height / (MaxPic.Width / vSmallPicSize)
            End If
            Return MaxPic.GetThumbnailImage(CType(MinWidth, Integer), CType(MinHeight, Integer), Nothing, IntPtr.Zero)
        Else
            ' When both sides are within the limit, the same image object is returned instead of a
            ' copy.
            Return MaxPic
        End If

    End Function

    ''' <summary>
    ''' Returns the text after the last occurrence of CharValue. If CharValue does not occur, the
    ''' whole string is returned, and an empty string gives an empty result.
    ''' </summary>
    Private Function GetRightByChar(ByVal StrValue As String, ByVal CharValue As String) As String
        Dim tmpValue() As String
        tmpValue = Split(StrValue, CharValue)
        Return tmpValue(tmpValue.Length - 1)
    End Function

End Class
