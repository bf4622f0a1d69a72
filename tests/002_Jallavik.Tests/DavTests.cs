using Jallavik.Cms.Tests.Site;
using Xunit;

namespace Jallavik.ASM.BrameRia.Tests
{
    /// <summary>WebDAV requests of the site, served by the handler factory 029's Web.config names on the ekdavroot paths.</summary>
    [Collection("Site")]
    public class DavTests
    {
        private readonly SiteDomain site;

        public DavTests(SiteDomain site)
        {
            this.site = site;
        }

        [Fact]
        public void AWebDavRequestIsRefusedWithoutTheDocumentManagementLicence()
        {
            int traced = site.Site.Trace.Length;
            SiteResponse response = site.Site.Request("PROPFIND", "/ekdavroot_5_7_1033/Docs/", "Authorization: Basic ZWRpdG9yOnMzY3JldA==", "Depth: 1");
            Assert.Equal(200, response.Status);
            Assert.Equal("", response.Text);
            Assert.Null(response.Header("DAV"));
            Assert.Contains("DMS feature is locked", site.Site.Trace.Substring(traced));
        }
    }
}
