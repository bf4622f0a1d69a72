using System;
using System.Text;
using Xunit;

namespace Jallavik.ASM.BrameRia.Tests
{
    /// <summary>WebDAV requests of the site, served by the handler factory 029's Web.config names on the ekdavroot paths and WebDAV methods.</summary>
    [Collection("Site")]
    public class DavTests
    {
        private const string Credentials = "Authorization: Basic ZWRpdG9yOnMzY3JldA=="; // editor:s3cret
        private readonly SiteDomain site;

        public DavTests(SiteDomain site)
        {
            this.site = site;
        }

        [Fact]
        public void AWebDavRequestIsRefusedWithoutTheDocumentManagementLicence()
        {
            Response response = site.Site.Request("PROPFIND", "/ekdavroot_5_7_1033/Docs/", Credentials, "Depth: 1");
            Assert.True(false, response.Status + response.Text);
            Assert.NotEqual(207, response.Status);
            Assert.Null(response.Header("DAV"));
            Assert.Equal("", response.Text);
            Assert.Contains("DMS feature is locked", site.Site.Trace);
        }

        [Fact]
        public void AWebDavRequestForAConfigurationFileIsForbidden()
        {
            Assert.Equal(403, site.Site.Request("PROPFIND", "/Docs/site.config", Credentials).Status);
        }
    }
}
