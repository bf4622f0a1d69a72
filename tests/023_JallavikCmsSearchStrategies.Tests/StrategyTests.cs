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
            var lists = new[]
            {
                Tuple.Create("Tag", "SearchTagStrategy"),
                Tuple.Create("Forum", "SearchForumStrategy"),
                Tuple.Create("WebEvent", "SearchWebEventStrategy"),
                Tuple.Create("MetaData", "SearchMetaDataStrategy"),
                Tuple.Create("XmlConfiguration", "SearchXmlConfigurationStrategy"),
                Tuple.Create("CustomProperty", "SearchCustomPropertyStrategy"),
                Tuple.Create("Permission", "SearchPermissionStrategy"),
                Tuple.Create("UserCustomProperty", "SearchUserPropertyStrategy"),
            };
            foreach (var list in lists)
            {
                var names = ObjectFactory.GetStrategyList<object>(list.Item1).Select(s => s.GetType().FullName);
                Assert.Contains("Jallavik.Cms.Search.Strategies." + list.Item2, names);
            }

            Assert.IsType<ESyncSearchStrategy>(ObjectFactory.GetStrategyList<ESyncNotificationStrategy>("ESyncNotification").Single());
        }

        [Fact]
        public void PublishedContentMarksAContentCrawlPending()
        {
            var strategy = (ContentStrategy)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Search.Strategies.SearchContentStrategy, Jallavik.Cms.Search.Strategies", true));
            TestCrawler.Pending.Clear();

            strategy.OnAfterPublishContent(new ContentData { Id = 30, ContType = 1, Status = "A", FolderName = "Products" }, new CmsEventArgs());
            Assert.Equal(CrawlType.Content, Assert.Single(TestCrawler.Pending));

            // Content of the metadata system folder, and checked-out content without a go-live date, is not indexed.
            strategy.OnAfterPublishContent(new ContentData { Id = 31, ContType = 1, Status = "A", FolderName = "_meta_" }, new CmsEventArgs());
            strategy.OnAfterUpdateContent(new ContentData { Id = 30, ContType = 1, Status = "O", FolderName = "Products" }, new CmsEventArgs());
            Assert.Single(TestCrawler.Pending);
        }

        [Fact]
        public void ACompletedSyncThatBroughtDataAsksTheSearchServerForAnIncrementalCrawl()
        {
            var strategy = ObjectFactory.GetStrategyList<ESyncNotificationStrategy>("ESyncNotification").Single();
            using (var admin = new LoopbackServer())
            {
                TestSearchSettings.AdminService = admin.Url;
                var profile = new SyncProfile();

                profile.SyncConfig.Direction = SyncDirection.Download;
                strategy.OnAfterESyncRunCompleteFromLocal(new SyncSpecificDetails(), profile);

                Assert.Equal("POST", admin.Last.Method);
                Assert.Equal("/solr/admin/StartIncrementalCrawl", admin.Last.PathAndQuery);
                Assert.Equal("{\"CoreName\":\"cms\",\"CrawlType\":1}", admin.Last.Body);

                // An upload brings data only to the peer; the peer's side of it brings data here.
                profile.SyncConfig.Direction = SyncDirection.Upload;
                strategy.OnAfterESyncRunCompleteFromLocal(new SyncSpecificDetails(), profile);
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
