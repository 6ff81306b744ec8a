/*
 * Serves the example site and checks that friendly paths are rewritten to Product.aspx with their
 * query, and that a direct Product.aspx request passes through unchanged.
 */
using Xunit;

public class URLRewriterTests
{
    [Fact]
    public void ExampleSiteRewritesByItsRules()
    {
        using (Site site = new Site(Site.RepoPath("example")))
        {
            string page = site.Get("/products/7.aspx?from=home");
            Assert.Contains("Product page: /Product.aspx", page);
            // The original query string follows the id taken from the path, so both reach the
            // page.
            Assert.Contains("id=7 kind= query=id=7&amp;from=home", page);
            Assert.Contains("id=12 kind=sport query=kind=sport&amp;id=12", site.Get("/news/sport/12.aspx"));
            Assert.Contains("id=3 kind= query=id=3", site.Get("/Product.aspx?id=3"));
        }
    }
}
