/*
 * Checks the search strategies in three ways. First, through SiteDomain, the strategy lists built
 * from the site's Web.config must contain each expected search strategy type. Second,
 * SearchContentStrategy, created by reflection, must mark a content crawl pending in TestCrawler
 * when content is published, but not for the metadata folder or for checked-out content. Third,
 * the ESync notification strategy must post an incremental crawl request to the admin service,
 * here a loopback server. It may do so only for a completed sync whose direction brought data to
 * this side.
 */
using System;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.CoreService;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Search.Contracts;
using Jallavik.Sync.Search.Strategies;
using Jallavik.Tests;
using Xunit;

namespace Jallavik.Cms.Search.Strategies.Tests
{
    using SyncDirection = Jallavik.Cms.CoreService.SyncDirection;

    public class StrategyTests
    {
        [Fact]
        public void TheSiteStrategyListsHoldTheSearchStrategies()
        {
            // Each pair is a list name passed to ObjectFactory and the full type name expected
            // among that list's strategies.
            var lists = new[]
            {
                Tuple.Create("Content", "Jallavik.Cms.Search.Strategies.SearchContentStrategy"),
                Tuple.Create("Folder", "Jallavik.Cms.Search.Strategies.SearchFolderStrategy"),
                Tuple.Create("Blog", "Jallavik.Cms.Search.Strategies.SearchBlogStrategy"),
                Tuple.Create("Forum", "Jallavik.Cms.Search.Strategies.SearchForumStrategy"),
                Tuple.Create("Template", "Jallavik.Cms.Search.Strategies.SearchTemplateStrategy"),
                Tuple.Create("User", "Jallavik.Cms.Search.Strategies.SearchUserStrategy"),
                Tuple.Create("CatalogEntry", "Jallavik.Cms.Search.Strategies.SearchCatalogEntryStrategy"),
                Tuple.Create("UrlAliasing", "Jallavik.Cms.Search.Strategies.SearchUrlAliasingStrategy"),
                Tuple.Create("CommunityGroup", "Jallavik.Cms.Search.Strategies.SearchGroupStrategy"),
                Tuple.Create("Tag", "Jallavik.Cms.Search.Strategies.SearchTagStrategy"),
                Tuple.Create("WebEvent", "Jallavik.Cms.Search.Strategies.SearchWebEventStrategy"),
                Tuple.Create("MetaData", "Jallavik.Cms.Search.Strategies.SearchMetaDataStrategy"),
                Tuple.Create("Library", "Jallavik.Cms.Search.Strategies.SearchLibraryStrategy"),
                Tuple.Create("XmlConfiguration", "Jallavik.Cms.Search.Strategies.SearchXmlConfigurationStrategy"),
                Tuple.Create("CustomProperty", "Jallavik.Cms.Search.Strategies.SearchCustomPropertyStrategy"),
                Tuple.Create("Permission", "Jallavik.Cms.Search.Strategies.SearchPermissionStrategy"),
                Tuple.Create("UserCustomProperty", "Jallavik.Cms.Search.Strategies.SearchUserPropertyStrategy"),
                Tuple.Create("ESyncNotification", "Jallavik.Sync.Search.Strategies.ESyncSearchStrategy"),
                Tuple.Create("Taxonomy", "Jallavik.Cms.Search.Strategies.SearchTaxonomyStrategy"),
                Tuple.Create("QueryStrategy", "Jallavik.Cms.Search.Strategies.SearchAnalyticsQueryStrategy"),
            };
            // Disposing the SiteDomain deletes only its temporary config file. The app domain
            // itself stays.
            using (var site = new SiteDomain())
            {
                foreach (var list in lists)
                {
                    // Contains, not Equal: a list may hold other strategies too.
                    Assert.Contains(list.Item2, site.Lists.TypeNames(list.Item1));
                }
            }
        }

        [Fact]
        public void PublishedContentMarksAContentCrawlPending()
        {
            // Passing throwOnError true makes a missing type fail here, instead of producing a
            // null that would fail later.
            var strategy = (ContentStrategy)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Search.Strategies.SearchContentStrategy, Jallavik.Cms.Search.Strategies", true));
            // Pending is static and shared, so it is cleared to count only this test's marks.
            TestCrawler.Pending.Clear();

            strategy.OnAfterPublishContent(new ContentData { Id = 30, ContType = 1, Status = "A", FolderName = "Products" }, new CmsEventArgs());
            // Assert.Single returns the one element, which must be the Content crawl type.
            Assert.Equal(CrawlType.Content, Assert.Single(TestCrawler.Pending));

            // Content of the metadata system folder, and checked-out content without a go-live date, is not indexed.
            strategy.OnAfterPublishContent(new ContentData { Id = 31, ContType = 1, Status = "A", FolderName = "_meta_" }, new CmsEventArgs());
            // Status "O" with no go-live date is the checked-out case from the comment above.
            // Still one pending mark after both calls.
            strategy.OnAfterUpdateContent(new ContentData { Id = 30, ContType = 1, Status = "O", FolderName = "Products" }, new CmsEventArgs());
            Assert.Single(TestCrawler.Pending);
        }

        [Fact]
        public void ACompletedSyncThatBroughtDataAsksTheSearchServerForAnIncrementalCrawl()
        {
            // Single asserts that the list holds exactly one strategy.
            var strategy = ObjectFactory.GetStrategyList<ESyncNotificationStrategy>("ESyncNotification").Single();
            using (var admin = new LoopbackServer())
            {
                // TestSearchSettings.GetItem reads this static field, so the strategy posts to
                // this server.
                TestSearchSettings.AdminService = admin.Url;
                var profile = new SyncProfile();

                profile.SyncConfig.Direction = SyncDirection.Download;
                strategy.OnAfterESyncRunCompleteFromLocal(new SyncSpecificDetails(), profile);

                Assert.Equal("POST", admin.Last.Method);
                Assert.Equal("/solr/admin/StartIncrementalCrawl", admin.Last.PathAndQuery);
                // CoreName "cms" comes from ContentSource in TestSearchSettings.GetItem.
                Assert.Equal("{\"CoreName\":\"cms\",\"CrawlType\":1}", admin.Last.Body);

                // An upload brings data only to the peer; the peer's side of it brings data here.
                profile.SyncConfig.Direction = SyncDirection.Upload;
                strategy.OnAfterESyncRunCompleteFromLocal(new SyncSpecificDetails(), profile);
                // Trace of request counts: local Download gives 1, local Upload stays at 1, peer
                // Upload gives 2, and peer Download stays at 2.
                Assert.Single(admin.Requests);
                strategy.OnAfterESyncRunCompleteFromPeer(new PeerServerDetails(), new SyncSpecificDetails(), profile);
                Assert.Equal(2, admin.Requests.Count);
                profile.SyncConfig.Direction = SyncDirection.Download;
                strategy.OnAfterESyncRunCompleteFromPeer(new PeerServerDetails(), new SyncSpecificDetails(), profile);
                Assert.Equal(2, admin.Requests.Count);
            }
        }
    }
}
