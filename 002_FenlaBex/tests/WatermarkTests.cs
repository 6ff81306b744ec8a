/*
 * Draws image and text watermarks on generated PNGs and checks single pixels against the expected
 * placement: alignment with a margin, half transparency, a fixed point with a green key, tiling,
 * and a JPEG source. It also checks that WatermarkSaver writes marked copies by suffix, over the
 * original, and into a new subfolder.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using FenlaBex.Watermark;
using Xunit;

public class WatermarkTests
{
    static string MakeImage(int width, int height, Color color)
    {
        return MakeImage(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".png"), width, height, color);
    }

    static string MakeImage(string path, int width, int height, Color color)
    {
        using (Bitmap bm = new Bitmap(width, height))
        {
            using (Graphics g = Graphics.FromImage(bm))
                g.Clear(color);
            bm.Save(path, ImageFormat.Png);
        }
        return path;
    }

    /// <summary>
    /// The bitmap is disposed before returning, so the file is not held open when a later save
    /// overwrites it.
    /// </summary>
    static Color Pixel(string file, int x, int y)
    {
        using (Bitmap bm = new Bitmap(file))
            return bm.GetPixel(x, y);
    }

    [Fact]
    public void MarkItDrawsPicturesAndTextWhereTheirPositionsSay()
    {
        string blueWithGreenKey = MakeImage(20, 10, Color.Blue);
        using (Bitmap bm = new Bitmap(blueWithGreenKey))
        {
            using (Graphics g = Graphics.FromImage(bm))
                g.FillRectangle(new SolidBrush(Color.FromArgb(255, 0, 255, 0)), 0, 0, 10, 10);
            bm.Save(blueWithGreenKey + ".png", ImageFormat.Png);
        }
        // A 20x10 mark, bottom right, margin 5, on a 200x100 page covers x 175 to 195 and y 85 to
        // 95. So (180,90) is red and (170,90) stays white.
        Watermark corner = new ImageWatermark(MakeImage(20, 10, Color.Red), 100m, ContentAlignment.BottomRight, 5);
        // At 50 percent over white, red blends to R 255 with G near 127, which the range 100 to
        // 155 accepts, at (180,10) in the top-right box.
        Watermark half = new ImageWatermark(MakeImage(20, 10, Color.Red), 50m, ContentAlignment.TopRight, 5);
        Watermark point = new ImageWatermark(blueWithGreenKey + ".png", 100m);
        point.SetPosition(new PointF(10, 10));
        Watermark text = new TextWatermark("WM", new Font(FontFamily.GenericSansSerif, 20), Color.Black, 100m, ContentAlignment.MiddleCenter);

        using (Bitmap marked = (Bitmap)Watermarker.Instance(new Watermark[] { corner, half, point, text }).MarkIt(MakeImage(200, 100, Color.White)))
        {
            Assert.Equal(Color.Red.ToArgb(), marked.GetPixel(180, 90).ToArgb());
            Assert.Equal(Color.White.ToArgb(), marked.GetPixel(170, 90).ToArgb());
            Color blended = marked.GetPixel(180, 10);
            Assert.True(blended.R == 255 && blended.G > 100 && blended.G < 155, blended.ToString());
            Assert.Equal(Color.Blue.ToArgb(), marked.GetPixel(25, 15).ToArgb());
            // The point mark starts at (10,10). Pixel (25,15) falls in its blue half, while
            // (15,15) in the green half stays white, so pure green is not drawn.
            Assert.Equal(Color.White.ToArgb(), marked.GetPixel(15, 15).ToArgb());
            // The centered text must darken more than 20 pixels in the middle band 40..160 by
            // 30..70.
            int dark = 0;
            for (int x = 40; x < 160; x++)
                for (int y = 30; y < 70; y++)
                    if (marked.GetPixel(x, y).R < 100)
                        dark++;
            Assert.True(dark > 20, dark.ToString());
        }

        string jpeg = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".jpg");
        using (Bitmap bm = new Bitmap(MakeImage(40, 20, Color.White)))
            bm.Save(jpeg, ImageFormat.Jpeg);
        using (Bitmap marked = (Bitmap)Watermarker.Instance(new[] { corner }).MarkIt(jpeg))
            Assert.Equal(Color.Red.ToArgb(), marked.GetPixel(30, 12).ToArgb());
    }

    [Fact]
    public void TiledWatermarkCoversEveryTile()
    {
        // The integer overload tiles the mark with a gap of 10: x = 10, 40, 70 (20 wide + 10) and
        // y = 10, 30 (10 high + 10). The next tile would pass the 100x50 edge.
        Watermark mark = new ImageWatermark(MakeImage(20, 10, Color.Red), 10);
        RectangleF[] tiles = mark.GetPositions(new Size(100, 50));
        Assert.Equal(new[] { new RectangleF(10, 10, 20, 10), new RectangleF(40, 10, 20, 10), new RectangleF(70, 10, 20, 10),
                             new RectangleF(10, 30, 20, 10), new RectangleF(40, 30, 20, 10), new RectangleF(70, 30, 20, 10) }, tiles);
        ((ImageWatermark)mark).ImageProperty.Transparency = 100;
        using (Bitmap marked = (Bitmap)Watermarker.Instance(new Watermark[] { mark }).MarkIt(MakeImage(100, 50, Color.White)))
        {
            foreach (RectangleF tile in tiles)
                Assert.Equal(Color.Red.ToArgb(), marked.GetPixel((int)tile.X + 5, (int)tile.Y + 5).ToArgb());
            // (35,25) lies in the gap between tiles, both across and down, so it stays white.
            Assert.Equal(Color.White.ToArgb(), marked.GetPixel(35, 25).ToArgb());
        }
    }

    [Fact]
    public void SaverWritesBySuffixOverTheOriginalAndIntoANewFolder()
    {
        string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(dir);
        string file = MakeImage(Path.Combine(dir, "pic.png"), 100, 50, Color.White);
        Watermark mark = new ImageWatermark(MakeImage(20, 10, Color.Red), 100m, ContentAlignment.TopLeft, 0);
        WatermarkSaver saver = new WatermarkSaver(new[] { file }, Watermarker.Instance(new[] { mark }));

        // The suffix goes before the extension, pic_marked.png beside the source, which stays
        // white. The result is the number of files written.
        Assert.Equal(1, saver.SaveByAddSuffix("_marked"));
        Assert.Equal(Color.Red.ToArgb(), Pixel(Path.Combine(dir, "pic_marked.png"), 5, 5).ToArgb());
        Assert.Equal(Color.White.ToArgb(), Pixel(file, 5, 5).ToArgb());
        Assert.Equal(1, saver.SaveByReplaceOrigin());
        Assert.Equal(Color.Red.ToArgb(), Pixel(file, 5, 5).ToArgb());

        Directory.CreateDirectory(Path.Combine(dir, "photos"));
        saver.Files = new[] { MakeImage(Path.Combine(dir, "photos", "pic.png"), 100, 50, Color.White) };
        // The new folder is created inside the source file's own folder, here photos/Marked,
        // keeping the file name.
        Assert.Equal(1, saver.SaveByAddNewFolder("Marked"));
        Assert.Equal(Color.Red.ToArgb(), Pixel(Path.Combine(dir, "photos", "Marked", "pic.png"), 5, 5).ToArgb());
    }
}
