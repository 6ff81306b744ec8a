using FenlaBex;
using Xunit;

public class NukeStringTests
{
    [Fact]
    public void GB2SpellGivesInitials()
    {
        Assert.Equal("zhrmghg", NukeString.GB2Spell("中华人民共和国"));
        Assert.Equal("ab", NukeString.GB2Spell("啊芭"));
        Assert.Equal("zwABC 1", NukeString.GB2Spell("中文ABC 1"));
    }
}
