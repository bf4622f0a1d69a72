using Jallavik.Cms.CoreService;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Search;
using Jallavik.FileSync.Common;
using SyncDirection = Jallavik.Cms.CoreService.SyncDirection;

namespace Jallavik.Sync.Search.Strategies
{
    /// <summary>
    /// Keeps the search index in step with eSync: once a sync run has brought data to this server,
    /// the crawler is asked for an incremental crawl, as the search strategies of the CMS do when
    /// content changes. A run that only sent data away starts no crawl.
    /// </summary>
    public class ESyncSearchStrategy : ESyncNotificationStrategy
    {
        /// <summary>
        /// Taken from the object factory on the first crawl, so that the strategy list of a process
        /// without a crawler (the sync service) still builds.
        /// </summary>
        private ICrawler _crawler;

        private ICrawler Crawler
        {
            get
            {
                if (_crawler == null)
                {
                    _crawler = Cms.ObjectFactory.GetCrawler();
                }

                return _crawler;
            }
        }

        /// <summary>
        /// The local server started the run: data came here unless it was an upload to the peer.
        /// </summary>
        public override void OnAfterESyncRunCompleteFromLocal(SyncSpecificDetails details, SyncProfile syncProfileData)
        {
            if (syncProfileData.SyncConfig.Direction != SyncDirection.Upload)
            {
                this.StartCrawl("OnAfterESyncRunCompleteFromLocal");
            }
        }

        /// <summary>
        /// The peer started the run against this server: data came here unless the peer only
        /// downloaded.
        /// </summary>
        public override void OnAfterESyncRunCompleteFromPeer(PeerServerDetails peerDetails, SyncSpecificDetails details, SyncProfile syncProfileData)
        {
            if (syncProfileData.SyncConfig.Direction != SyncDirection.Download)
            {
                this.StartCrawl("OnAfterESyncRunCompleteFromPeer");
            }
        }

        /// <summary>
        /// A sync touches items of every kind, so the crawl is not narrowed to one type, and it
        /// starts at once: the synced data is in place.
        /// </summary>
        private void StartCrawl(string syncEvent)
        {
            ConsoleWriter.WriteLine(WriterCategories.ESyncSearchStrategy, syncEvent + ": requesting an incremental crawl.");
            this.Crawler.StartIncrementalCrawl(false);
        }
    }
}
