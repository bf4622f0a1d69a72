using System.Collections.Generic;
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
}
