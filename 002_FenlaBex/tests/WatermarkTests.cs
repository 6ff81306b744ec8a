using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using FenlaBex.Watermark;
using Xunit;

public class WatermarkTests
{
    static string MakeImage(int width, int height, Color color)
    {
        string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".png");
        using (Bitmap bm = new Bitmap(width, height))
        {
            using (Graphics g = Graphics.FromImage(bm))
                g.Clear(color);
            bm.Save(path, ImageFormat.Png);
        }
        return path;
    }

    [Fact]
    public void TiledWatermarkGivesEveryTile()
    {
        Watermark mark = new ImageWatermark(MakeImage(20, 10, Color.Red), 10);
        RectangleF[] tiles = mark.GetPositions(new Size(100, 50));
        Assert.Equal(new[] { new RectangleF(10, 10, 20, 10), new RectangleF(40, 10, 20, 10), new RectangleF(70, 10, 20, 10),
                             new RectangleF(10, 30, 20, 10), new RectangleF(40, 30, 20, 10), new RectangleF(70, 30, 20, 10) }, tiles);
        Assert.Equal(6, mark.GetPositions(new Size(100, 50)).Length);
    }
}
