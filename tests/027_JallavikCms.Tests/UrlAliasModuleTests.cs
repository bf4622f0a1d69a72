using System;
using System.Linq;
using System.Xml.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.URLAliasing;
using Xunit;

namespace Jallavik.Cms.UrlAliasing.Tests
{
    /// <summary>
    /// Requests of the site through its alias module, over the site's aliasing objects and caches
    /// as 029's Web.config names them (the alias rows and settings in memory, see Site.cs).
    /// </summary>
    public class UrlAliasModuleTests : IClassFixture<SiteDomain>
    {
        private readonly SiteDomain siteDomain;
        private readonly Site site;

        public UrlAliasModuleTests(SiteDomain siteDomain)
        {
            this.siteDomain = siteDomain;
            site = siteDomain.Site;
            site.Reset(EkEnumeration.QueryStringActionType.RemoveQueryString);
        }

        [Fact]
        public void TheSiteRunsTheAliasModuleOnItsRequests()
        {
            XElement config = XDocument.Parse(siteDomain.WebConfig).Root;
            foreach (var modules in new[] { new[] { "system.web", "httpModules" }, new[] { "system.webServer", "modules" } })
            {
                XElement module = config.Elements(modules[0]).Elements(modules[1]).Elements("add").Single(a => (string)a.Attribute("name") == "UrlAliasModule");
                Assert.Equal(typeof(UrlAliasModule), Type.GetType((string)module.Attribute("type"), true));
            }
        }

        [Fact]
        public void AManualAliasIsRewrittenToItsTarget()
        {
            Assert.Equal("/about.aspx?id=30", site.Request("/about-us.aspx"));
        }

        [Fact]
        public void AnAutomaticAliasIsRewrittenToItsTarget()
        {
            Assert.Equal("/linkit.aspx?LinkIdentifier=id&ItemID=31", site.Request("/products/widget.aspx"));
        }

        /// <summary>
        /// No alias row names the page; past the rows, the pattern aliases are read from SQL Server
        /// only, which no server here holds, and the request goes on as it came.
        /// </summary>
        [Fact]
        public void AnUnknownPageIsLeftAlone()
        {
            Assert.Equal("/no-such-page.aspx?x=1", site.Request("/no-such-page.aspx?x=1"));
            Assert.Equal(1, site.Lookups);
        }

        [Fact]
        public void OnlyPagesAndFolderAddressesAreLookedUp()
        {
            foreach (string path in new[] { "/api/ux/site/DevicePreviews", "/styles/site.css", "/news" })
            {
                Assert.Equal(path, site.Request(path));
            }
            Assert.Equal(0, site.Lookups);

            Assert.Equal("/news/", site.Request("/news/"));
            Assert.Equal(1, site.Lookups);
        }

        [Fact]
        public void TheRequestsQueryIsKeptOrDroppedAsTheSiteSaysAndPreviewModeIsKept()
        {
            Assert.Equal("/about.aspx?id=30", site.Request("/about-us.aspx?utm=mail"));
            Assert.Equal("/about.aspx?id=30&cmsMode=Preview", site.Request("/about-us.aspx?cmsMode=Preview"));

            site.Reset(EkEnumeration.QueryStringActionType.AppendQueryString);
            Assert.Equal("/about.aspx?id=30&utm=mail", site.Request("/about-us.aspx?utm=mail"));
        }
    }
}
