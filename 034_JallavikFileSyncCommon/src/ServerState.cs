/*
 * Plain holder for one content source's crawl status, times and schedule. Each property is set on
 * its own, and CrawlDuration is not computed from the start and end times.
 */
using System;


namespace Jallavik.FileSync.Common
{
    public class ServerState
    {
        public ServerState()
        {
        }


        #region All Properties

        public string ContentSourceName { get; set; }
            

        public ServerStatus CrawlStatus { get; set; }

            

         public DateTime CrawlStartTime { get; set; }

            

        public DateTime CrawlEndTime { get; set; }

            

        public TimeSpan CrawlDuration { get; set; }

            

        public string Username { get; set; }

            

         public TimeSpan CrawlInterval { get; set; }

            

        public bool IsCrawlScheduled { get; set; }


        #endregion
    }
}
