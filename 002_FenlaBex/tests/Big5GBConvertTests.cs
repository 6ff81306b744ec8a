/*
 * Round trip between Big5 and GB files: Big5 text written with code page 950 must read back
 * unchanged as code page 936 after Big52GB, and GB2Big5 must restore the exact original bytes.
 */
using System.IO;
using System.Text;
using FenlaBex;
using Xunit;

public class Big5GBConvertTests
{
    [Fact]
    public void Big5FileToGBAndBack()
    {
        string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(dir);
        byte[] big5 = Encoding.GetEncoding(950).GetBytes("一個人在大學裡讀書，你好。");
        File.WriteAllBytes(Path.Combine(dir, "big5.txt"), big5);
        // The out folder does not exist yet, so the converter has to create the target's folder
        // itself.
        Big5GBConvert.Big52GB(dir + "\\big5.txt", dir + "\\out\\gb.txt");
        Assert.Equal("一個人在大學裡讀書，你好。", Encoding.GetEncoding(936).GetString(File.ReadAllBytes(Path.Combine(dir, "out", "gb.txt"))));
        // Prefilling back.txt with 100 zero bytes checks that GB2Big5 replaces an existing file
        // completely instead of leaving its longer tail.
        File.WriteAllBytes(Path.Combine(dir, "back.txt"), new byte[100]);
        Big5GBConvert.GB2Big5(dir + "\\out\\gb.txt", dir + "\\back.txt");
        Assert.Equal(big5, File.ReadAllBytes(Path.Combine(dir, "back.txt")));
    }
}
