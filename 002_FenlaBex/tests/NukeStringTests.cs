/*
 * Checks NukeString's pinyin initials, the spelling of amounts in Chinese capital numerals, and
 * that empty or sign-only text is not accepted as a number.
 */
using FenlaBex;
using Xunit;

public class NukeStringTests
{
    [Fact]
    public void GB2SpellGivesInitials()
    {
        Assert.Equal("zhrmghg", NukeString.GB2Spell("中华人民共和国"));
        Assert.Equal("ab", NukeString.GB2Spell("啊芭"));
        // Characters that are not Chinese, including letters, spaces and digits, pass through
        // unchanged.
        Assert.Equal("zwABC 1", NukeString.GB2Spell("中文ABC 1"));
        // Zeros inside an amount collapse to a single 零 per gap. For example, 1050 gives 壹仟零伍拾元,
        // and 100000001 gives 壹亿零壹元.
        Assert.Equal("壹仟零伍拾元|壹万零壹佰零壹元|壹佰万零壹佰元|壹亿贰仟叁佰肆拾伍万陆仟柒佰捌拾玖元|壹亿零壹元",
            NukeString.Money2RMB(1050) + "|" + NukeString.Money2RMB(10101) + "|" + NukeString.Money2RMB(1000100) + "|" + NukeString.Money2RMB(123456789) + "|" + NukeString.Money2RMB(100000001));
        Assert.False(NukeString.IsNumber("") || NukeString.IsNumber("-") || NukeString.IsDecimal(""));
    }
}
