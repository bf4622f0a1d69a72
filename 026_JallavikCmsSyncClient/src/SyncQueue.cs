using System;
using System.Configuration;
using Jallavik.Cms.Sync.Client;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;

namespace Jallavik.Cms.Sync.Client
{
    /// <summary>
    /// Answers whether queued sync is switched on, either at the service level or for this site.
    /// </summary>
    public class SyncQueue
    {
        public SyncQueue()
        {
        }       

        /// <summary>
        /// Checks if queue is enabled at EWS level.
        /// </summary>
        /// <returns>True, if queue is enabled at EWS level.</returns>
        public static bool IsQueueEnabledAtEWSLevel()
        {
            // This makes a remote call through the service proxy, so it can fail or block if the
            // service cannot be reached.
            IJallavikServiceProxy compatibleProxy = ServiceProxyFactory.Create();
            return  compatibleProxy.IsQueueEnabledAtEWSLevel();
        }

        /// <summary>
        /// Checks if queue is enabled at Site level.
        /// </summary>
        /// <returns>True, if queue is enabled at Site level.</returns>
        public static bool IsQueueEnabledAtSiteLevel()
        {
            bool SiteQueue = false;
            // A missing key means the queue is off. Only the text "true", compared without regard
            // to case, turns it on; "1" or "yes" count as off.
            if (ConfigurationManager.AppSettings["EnableSyncQueue"] != null)
            {
                SiteQueue = ConfigurationManager.AppSettings["EnableSyncQueue"].ToString().ToLower() == "true";
            }
            return SiteQueue;
        }
    }    
}
