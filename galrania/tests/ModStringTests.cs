/*
 * Checks that RightOf and RightOfRev return the whole text when the search is absent, and
 * otherwise the part after its first or last match.
 */
using galrania.cls_Extenders;
using Xunit;

public class ModStringTests
{
    [Fact]
    public void RightOfGivesTheWholeTextWhenTheSearchIsMissing()
    {
        Assert.Equal("key=value", modString.RightOf("key=value", "=>"));
        Assert.Equal("value", modString.RightOf("key=>value", "=>"));
        Assert.Equal("a/b/c", modString.RightOfRev("a/b/c", "//"));
        Assert.Equal("c", modString.RightOfRev("a//b//c", "//"));
    }
}
