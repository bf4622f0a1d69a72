using System.IO;
using Jallavik.Cms.Framework.UI.Services;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Tests
{
    public class ContextTests
    {
        /// <summary>
        /// The context's paths follow the request information (site /site/, work area under it):
        /// the UI framework and its templates are under the work area, "~/" stands for the site,
        /// and a site path maps under the site's physical folder.
        /// </summary>
        [Fact]
        public void TheContextPathsFollowTheSiteAndWorkArea()
        {
            var context = new CmsContextService();

            Assert.Equal("/site", context.SitePath);
            Assert.Equal("/site/WorkArea/FrameworkUI/Templates", context.ServerControlTemplatePath);
            Assert.Equal("~/js/a.js", context.TokenizePath("/site/js/a.js"));
            Assert.Equal("/other/a.js", context.TokenizePath("/other/a.js"));
            Assert.Equal("/site/js/a.js", context.VirtualPath("~/js/a.js"));
            Assert.Equal(Path.Combine(Path.GetTempPath(), "site", "js", "a.js"), context.MapPath("~/js/a.js"));
            Assert.Equal(context.MapPath("~/js/a.js"), context.MapPath("/site/js/a.js"));
        }
    }
}
