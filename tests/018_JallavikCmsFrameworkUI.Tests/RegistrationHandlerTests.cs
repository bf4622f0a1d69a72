using System.Text.RegularExpressions;
using System.Web;
using Jallavik.Cms.Tests.Site;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Tests
{
    /// <summary>The registered scripts' handler, in the site as ./start.sh lays it out (HostedSite).</summary>
    public class RegistrationHandlerTests
    {
        private const string Page = @"<%@ Page Language=""C#"" %>
<script runat=""server"">
    protected override void OnLoad(EventArgs e)
    {
        base.OnLoad(e);
        new Jallavik.Cms.Framework.UI.JavaScriptResolver { Path = ""/scripts/first.js"", Aggregate = true }.Register(this);
        new Jallavik.Cms.Framework.UI.JavaScriptResolver { Path = ""/scripts/second.js"", Aggregate = true }.Register(this);
    }
</script>
<html><head runat=""server""></head><body></body></html>";

        /// <summary>
        /// Two scripts registered for aggregation on a page make one script tag, whose address the
        /// handler answers with both scripts; an id it never registered is not found.
        /// </summary>
        [Fact]
        public void AggregatedScriptsAreServedByTheirIds()
        {
            // The site ships with registration off (the framework's client scripts are not in it);
            // this page's scripts are.
            string[] withRegistration = { "<add name=\"AllowJavaScriptRegistration\" value=\"false\" />", "<add name=\"AllowJavaScriptRegistration\" value=\"true\" />" };
            HostedSite site = HostedSite.Start(withRegistration, "scripts/first.js", "var first = 1;", "scripts/second.js", "var second = 2;", "aggregated.aspx", Page);

            SiteResponse page = site.Request("GET", "/aggregated.aspx");
            Match script = Regex.Match(page.Text, "<script[^>]*src=\"(/WorkArea/FrameworkUI/js/jallavik\\.javascript\\.ashx\\?id=[^\"]+)\"");
            Assert.True(script.Success, page.Text);

            SiteResponse scripts = site.Request("GET", HttpUtility.HtmlDecode(script.Groups[1].Value));
            Assert.Equal(200, scripts.Status);
            Assert.StartsWith("text/javascript", scripts.Header("Content-Type"));
            Assert.Matches("var first = 1;\\s+var second = 2;", scripts.Text);

            Assert.Equal(404, site.Request("GET", "/WorkArea/FrameworkUI/js/jallavik.javascript.ashx?id=12345").Status);
        }
    }
}
