using System;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.Hosting;
using Xunit;

namespace Jallavik.Cms.Tests
{
    public class LocaleParserTests
    {
        /// <summary>
        /// The language a visitor chose, as the site's request information reads it on every
        /// request with a language cookie: the site's ObjectFactory (029's Web.config, in a domain
        /// of its own) hands out the selected locale parser, which reads the ecm cookie's
        /// SiteLanguage, or the query's langtype before it.
        /// </summary>
        [Fact]
        public void TheSiteReadsTheLanguageAVisitorChoseFromTheCookieOrTheQuery()
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            string root = Path.GetFullPath(Path.Combine(bin, "../../../../.."));
            var setup = new AppDomainSetup { ApplicationBase = bin, ConfigurationFile = Path.Combine(root, "029_JallavikCmsUXSiteWeb/Web.config") };
            // The domain stays until the process ends (Mono 6.8 may crash unloading a domain whose timers run).
            var site = (LocaleProbe)AppDomain.CreateDomain("site", null, setup).CreateInstanceAndUnwrap(typeof(LocaleProbe).Assembly.FullName, typeof(LocaleProbe).FullName);
            site.Start(root, Path.GetFileName(Path.GetDirectoryName(bin.TrimEnd('/', '\\'))));

            Assert.Equal("Jallavik.Cms.Localization.SelectedLocaleParser 0", site.SelectedLanguage(null, ""));
            Assert.Equal("Jallavik.Cms.Localization.SelectedLocaleParser 1036", site.SelectedLanguage("ecm=SiteLanguage=1036&dm=www.example.com", ""));
            Assert.Equal("Jallavik.Cms.Localization.SelectedLocaleParser 1031", site.SelectedLanguage("ecm=SiteLanguage=1036&dm=www.example.com", "langtype=1031"));
        }
    }

    public class LocaleProbe : MarshalByRefObject
    {
        /// <summary>
        /// Finds the parts that Web.config names where the build put them (as the start lays out
        /// the site's bin), and has ObjectFactory read its sections before HttpRuntime is first
        /// used: under Mono that use hands ConfigurationManager over to the web configuration.
        /// </summary>
        public void Start(string root, string configuration)
        {
            BuiltParts.Find(root, configuration);
            var container = ObjectFactory.Container;
            AppDomain.CurrentDomain.SetData(".appPath", Path.GetTempPath());
            AppDomain.CurrentDomain.SetData(".appVPath", "/");
        }

        public string SelectedLanguage(string cookie, string query)
        {
            HttpContext.Current = new HttpContext(new Request(cookie, query));
            try
            {
                var parser = ObjectFactory.GetLocaleParser();
                return parser.GetType().FullName + " " + parser.getSelectedLanguageId();
            }
            finally
            {
                HttpContext.Current = null;
            }
        }

        /// <summary>A request of the site's home page at www.example.com, with the cookie header given.</summary>
        private class Request : SimpleWorkerRequest
        {
            private readonly string cookie;

            public Request(string cookie, string query) : base("/", Path.GetTempPath(), "default.aspx", query, TextWriter.Null)
            {
                this.cookie = cookie;
            }

            public override string GetServerName()
            {
                return "www.example.com";
            }

            public override string MapPath(string virtualPath)
            {
                return Path.Combine(Path.GetTempPath(), virtualPath.TrimStart('/'));
            }

            public override string GetKnownRequestHeader(int index)
            {
                return index == HeaderCookie ? cookie : index == HeaderHost ? "www.example.com" : base.GetKnownRequestHeader(index);
            }
        }
    }
}
