using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Search.Contracts;

namespace Jallavik.Cms.Search.Strategies.Tests
{
    /// <summary>The request App.config maps: English content on the site database.</summary>
    public class TestRequestInfoProvider : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation { ConnectionString = "Data Source=127.0.0.1;Initial Catalog=JallavikCms", ContentLanguage = 1033 };
        }
    }

    /// <summary>
    /// The site's search registration: the Solr core "cms", its admin service the test's loopback
    /// server, HTML content in the crawl.
    /// </summary>
    public class TestSearchSettings : ISearchSettings
    {
        public static string AdminService = "http://127.0.0.1:1/";

        public static CrawlFilter Filter = new CrawlFilter { IncludeHtmlContent = true };

        public EkRequestInformation RequestInformation { get; set; }

        public SearchSettingsData GetItem()
        {
            var settings = new SearchSettingsData { ContentSource = "cms", AdminService = AdminService, Filter = Filter };
            settings.Provider = new SearchProvider { ExtendedConfiguration = "<SolrExtendedConfiguration><IdField>id</IdField></SolrExtendedConfiguration>" };
            return settings;
        }
    }

    /// <summary>
    /// The site's crawler (SolrCrawler). A delayed crawl marks its type pending in the site
    /// database, which no server here holds: that mark is kept in Pending instead.
    /// </summary>
    public class TestCrawler : SolrCrawler
    {
        public static readonly List<CrawlType> Pending = new List<CrawlType>();

        public override void StartIncrementalCrawl(bool isDelayed, CrawlType crawlType, bool ignoreFlags)
        {
            if (isDelayed)
            {
                Pending.Add(crawlType);
            }
            else
            {
                base.StartIncrementalCrawl(isDelayed, crawlType, ignoreFlags);
            }
        }
    }

    /// <summary>The site's adaptive image settings (the site keeps them in SQL Server): the defaults, no folders.</summary>
    public class TestAdaptiveImageSettings : Jallavik.Cms.Settings.Mobile.IAdaptiveImageSetting
    {
        public EkRequestInformation RequestInformation { get; set; }

        public Jallavik.Cms.Settings.Mobile.AdaptiveImageSettingData GetSettings()
        {
            return new Jallavik.Cms.Settings.Mobile.AdaptiveImageSettingData { Id = 1, Level1CacheSize = 100, IncludePathList = new List<string>() };
        }

        public void SaveSettings(Jallavik.Cms.Settings.Mobile.AdaptiveImageSettingData setting) { throw new NotSupportedException(); }
    }

    /// <summary>
    /// A domain configured by 029's Web.config, as the site is. The site fills a request's
    /// information from the HTTP request and SQL Server, and reads its adaptive image settings
    /// from SQL Server; neither is here, so the copy of Web.config the domain reads maps the
    /// request information provider and the adaptive image settings to the tests' ones.
    /// </summary>
    public sealed class SiteDomain : IDisposable
    {
        private const string SiteProvider = "Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory";
        private const string SiteImageSettings = "Jallavik.Cms.BusinessObjects.Settings.Mobile.AdaptiveImageSetting, Jallavik.Cms.BusinessObjects";

        private readonly string configFile = Path.Combine(Path.GetTempPath(), "023-site-" + Guid.NewGuid().ToString("N") + ".config");

        public readonly SiteStrategyLists Lists;

        public SiteDomain()
        {
            string baseDirectory = AppDomain.CurrentDomain.BaseDirectory;
            string webConfig = File.ReadAllText(Path.Combine(baseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"));
            string tests = ", " + typeof(TestRequestInfoProvider).Assembly.GetName().Name;
            File.WriteAllText(this.configFile, webConfig.Replace(SiteProvider, typeof(TestRequestInfoProvider).FullName + tests).Replace(SiteImageSettings, typeof(TestAdaptiveImageSettings).FullName + tests));
            // The domain stays until the process ends: Mono 6.8 may crash unloading a domain whose timers still run.
            AppDomain site = AppDomain.CreateDomain("site", null, new AppDomainSetup { ApplicationBase = baseDirectory, ConfigurationFile = this.configFile });
            this.Lists = (SiteStrategyLists)site.CreateInstanceAndUnwrap(typeof(SiteStrategyLists).Assembly.FullName, typeof(SiteStrategyLists).FullName);
        }

        public void Dispose()
        {
            File.Delete(this.configFile);
        }
    }

    /// <summary>
    /// Builds 019's strategy lists in the domain it runs in. The parts that the site's container
    /// names load from their own build output, as the site's bin folder holds them all.
    /// </summary>
    public class SiteStrategyLists : MarshalByRefObject
    {
        public SiteStrategyLists()
        {
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
            Jallavik.Cms.Tests.BuiltParts.Find(root, "Debug");
        }

        /// <summary>A failure comes back as its text: Unity's exceptions do not cross domains.</summary>
        public string[] TypeNames(string objectName)
        {
            try
            {
                return ObjectFactory.GetStrategyList<object>(objectName).Select(s => s == null ? null : s.GetType().FullName).ToArray();
            }
            catch (Exception e)
            {
                throw new InvalidOperationException(objectName + ": " + e);
            }
        }
    }
}
