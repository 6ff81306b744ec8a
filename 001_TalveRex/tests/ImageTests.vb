Imports System.Drawing.Drawing2D
Imports System.IO
Imports TalveRex

Public Class ImageTests
    ''' <summary>
    ''' Writes a solid-colour PNG to a new temp file and returns its path.
    ''' </summary>
    Public Shared Function MakeImage(ByVal width As Integer, ByVal height As Integer, ByVal color As Color) As String
        Dim file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".png")
        Using bm As New Bitmap(width, height), g = Graphics.FromImage(bm)
            g.Clear(color)
            bm.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' Masks off alpha so that pixels compare as 0xRRGGBB.
    ''' </summary>
    Private Shared Function Rgb(ByVal image As Image, ByVal x As Integer, ByVal y As Integer) As Integer
        Return CType(image, Bitmap).GetPixel(x, y).ToArgb() And &HFFFFFF
    End Function

    <Fact>
    Public Sub ThumbnailsAndOriginalsCarryTheirMarks()
        Dim f As New ImageFormat()
        Dim red = Image.FromFile(MakeImage(200, 100, Color.Red))
        Dim mark = MakeImage(20, 10, Color.Blue)
        Dim q = CompositingQuality.HighQuality, i = InterpolationMode.NearestNeighbor, s = SmoothingMode.None

        ' The 200 by 100 image scales to 100 by 50 and is centred, so rows 0 to 24 stay white and
        ' rows 25 to 74 are red: (50,10) is white and (50,50) is red.
        Dim thumb = f.GenerateThumbnail(red, 100, 100, i, q, s, Color.White)
        Assert.Equal(New Size(100, 100), thumb.Size)
        Assert.Equal(&HFFFFFF, Rgb(thumb, 50, 10))
        Assert.Equal(&HFF0000, Rgb(thumb, 50, 50))

        Dim caption = f.GenerateThumbnail(red, 100, 100, i, q, s, Color.White, True, "Ab", 20, Color.Black, 255, 0, 30)
        ' Scans x 0 to 59 and y 30 to 79 for any pixel that differs from the plain thumbnail,
        ' without fixing where the caption lands.
        Assert.True(Enumerable.Range(0, 3000).Any(Function(p) Rgb(caption, p Mod 60, 30 + p \ 60) <> Rgb(thumb, p Mod 60, 30 + p \ 60)))

        ' The 20 by 10 mark at (60,40) covers x 60 to 79 and y 40 to 49, so (65,45) is blue.
        Dim atPoint = f.GenerateThumbnail(red, 100, 100, i, q, s, Color.White, mark, 100, 60, 40)
        Assert.Equal(&HFF, Rgb(atPoint, 65, 45))
        ' RightBot places the mark against the 100 by 100 canvas, inside the white band, so
        ' (95,95) is blue and the far corner (5,5) stays white.
        Dim atPlace = f.GenerateThumbnail(red, 100, 100, i, q, s, Color.White, mark, 100, ImageFormat.Place.RightBot)
        Assert.Equal(&HFF, Rgb(atPlace, 95, 95))
        Assert.Equal(&HFFFFFF, Rgb(atPlace, 5, 5))

        ' The original keeps its size; a mark at (100,50) makes (105,55) blue, while (95,45), just
        ' outside it, stays red.
        Dim original = f.GenerateOriginal(red, mark, 100, 100, 50)
        Assert.Equal(New Size(200, 100), original.Size)
        Assert.Equal(&HFF, Rgb(original, 105, 55))
        Assert.Equal(&HFF0000, Rgb(original, 95, 45))
        ' LeftTop puts the mark at the origin of the original, so (2,2) is blue.
        Assert.Equal(&HFF, Rgb(f.GenerateOriginal(red, mark, 100, ImageFormat.Place.LeftTop), 2, 2))
        Dim text = f.GenerateOriginal(red, "Ab", 20, Color.Black, 255, 0, 0)
        Assert.True(Enumerable.Range(0, 3000).Any(Function(p) Rgb(text, p Mod 60, p \ 60) <> &HFF0000))
    End Sub
End Class
