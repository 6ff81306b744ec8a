Imports System.IO
Imports System.Web
Imports TalveRex

Public Class UploadTests
    ''' <summary>
    ''' The first GET returns Nothing so the page renders with its view state; Site.Upload then
    ''' posts the file back, which makes IsPostBack true.
    ''' </summary>
    Public Shared Function Picture(ByVal page As TestPage) As String
        If Not page.IsPostBack Then Return Nothing
        Dim server = HttpContext.Current.Server
        ' 20000 is the limit that the 20001-byte upload in the test goes over.
        HttpContext.Current.Application("UpFileSize") = 20000
        ' The saved picture and its thumbnail are read back below from max and from min.
        Directory.CreateDirectory(server.MapPath("upload/images/Photo/max"))
        Directory.CreateDirectory(server.MapPath("upload/images/Photo/min"))
        Try
            Dim name = New ClassUpPic(page.File, ClassUpPic.PicType.Photo).GetSavedFileName()
            Using max = Image.FromFile(server.MapPath("upload/images/Photo/max/" & name)), min = Image.FromFile(server.MapPath("upload/images/Photo/min/" & name))
                ' Returns the saved name, both sizes and the number of files in max, all matched
                ' by one pattern in the test.
                Return name & " " & max.Width & "x" & max.Height & " " & min.Width & "x" & min.Height & " " & Directory.GetFiles(server.MapPath("upload/images/Photo/max")).Length
            End Using
        Catch e As NotSupportedException
            Return e.Message
        End Try
    End Function

    Public Shared Function File(ByVal page As TestPage) As String
        If Not page.IsPostBack Then Return Nothing
        Dim upload As New UploadFile()
        upload.AllowMaxSize = 10
        ' dir=none leaves UploadDir unset, for the not-set case; any other dir is mapped under the
        ' site.
        If HttpContext.Current.Request("dir") <> "none" Then upload.UploadDir = HttpContext.Current.Server.MapPath(HttpContext.Current.Request("dir"))
        upload.AllowOverWrite = HttpContext.Current.Request("overwrite") = "1"
        Directory.CreateDirectory(HttpContext.Current.Server.MapPath("files"))
        ' On success, returns the original name, ">", the saved name, ":" and the file's content;
        ' otherwise returns ErrMsg.
        If upload.Upload(page.File, HttpContext.Current.Request("random") = "1") Then Return upload.OrgFileName & ">" & upload.NewFileName & ":" & IO.File.ReadAllText(Path.Combine(upload.UploadDir, upload.NewFileName))
        Return upload.ErrMsg
    End Function

    ''' <summary>
    ''' Encodes a blank bitmap as PNG, so the bytes are a real image of the given size.
    ''' </summary>
    Private Shared Function Png(ByVal width As Integer, ByVal height As Integer) As Byte()
        Using bm As New Bitmap(width, height), stream As New MemoryStream()
            bm.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub PictureAndThumbnailAreSaved()
        Using site As New Site()
            Dim saved = site.Upload("UploadTests.Picture.page", "C:\photos\猫.png", "image/png", Png(400, 200))
            ' 400 by 200 keeps its 2:1 ratio as a 150 by 75 thumbnail, and the saved name is a
            ' 36-character GUID-style name instead of the uploaded 猫.
            Assert.Matches("^[0-9a-f-]{36}\.png 400x200 150x75 1$", saved)
            Assert.Equal("文件为空，请您选择上传的图片文件！", site.Upload("UploadTests.Picture.page", "", "application/octet-stream", New Byte() {}))
            ' Both the content type and the extension must be an image's, and the message ends
            ' with the posted content type.
            Assert.Equal("文件格式不合法，请选取有效的图片文件！text/plain", site.Upload("UploadTests.Picture.page", "a.png", "text/plain", Png(10, 10)))
            Assert.Equal("文件格式不合法，请选取有效的图片文件！image/png", site.Upload("UploadTests.Picture.page", "a.txt", "image/png", Png(10, 10)))
            ' New Byte(20000) holds 20001 bytes.
            Assert.StartsWith("上传的图片文件太大", site.Upload("UploadTests.Picture.page", "big.png", "image/png", New Byte(20000) {}))
        End Using
    End Sub

    <Fact>
    Public Sub FileUploadKeepsItsRules()
        Dim report = System.Text.Encoding.ASCII.GetBytes("report")
        Using site As New Site()
            ' The client path is stripped down to r.doc.
            Assert.Equal("r.doc>r.doc:report", site.Upload("UploadTests.File.page", "C:\docs\r.doc", "application/msword", report, "?dir=files"))
            ' One Site keeps its files between uploads, so the same name again is refused unless
            ' overwrite is set.
            Assert.Equal("对不起，服务器上此文件已经存在!", site.Upload("UploadTests.File.page", "r.doc", "application/msword", report, "?dir=files"))
            Assert.Equal("r.doc>r.doc:report", site.Upload("UploadTests.File.page", "r.doc", "application/msword", report, "?dir=files&overwrite=1"))
            ' random=1 saves under a numeric name with the same extension.
            Assert.Matches("^r\.doc>[0-9]+\.doc:report$", site.Upload("UploadTests.File.page", "r.doc", "application/msword", report, "?dir=files&random=1"))
            Assert.Equal("对不起，只允许上传以下格式的文件doc,jpg,gif,zip!", site.Upload("UploadTests.File.page", "r.exe", "application/octet-stream", report, "?dir=files"))
            ' New Byte(10) holds 11 bytes, one over the limit of 10.
            Assert.StartsWith("对不起，只允许上传小于10字节的文件", site.Upload("UploadTests.File.page", "big.zip", "application/zip", New Byte(10) {}, "?dir=files"))
            Assert.Equal("没有上传文件", site.Upload("UploadTests.File.page", "", "application/octet-stream", New Byte() {}, "?dir=files"))
            ' A dir that does not exist fails with a message starting 上传目录.
            Assert.StartsWith("上传目录", site.Upload("UploadTests.File.page", "r.doc", "application/msword", report, "?dir=missing"))
            Assert.Equal("上传目录未设置", site.Upload("UploadTests.File.page", "r.doc", "application/msword", report, "?dir=none"))
        End Using
    End Sub
End Class
