namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Sends the library files a load balancer queued to a peer server of the same site: the
    /// files of each watched folder go in one file sync of that folder to the same folder on the
    /// peer (load-balanced servers keep the site at the same path), limited to the queued file
    /// names.
    /// </summary>
    internal class LibraryFileLBSync
    {
        internal LBFileSyncOverallStatus ConfigureSyncParamsAndSyncLBFiles(
            string remoteServerName,
            List<LoadBalanceQueuedFile> itemsSelectedForLBSync,
            Dictionary<string, SiteConfigurationData> siteConfigDataLookUpByFolderPath,
            LoadBalancingProfile profile)
        {
            if (itemsSelectedForLBSync == null || siteConfigDataLookUpByFolderPath == null)
            {
                return LBFileSyncOverallStatus.Success;
            }

            foreach (IGrouping<string, LoadBalanceQueuedFile> folder in itemsSelectedForLBSync
                .Where(p => p != null && !string.IsNullOrEmpty(p.WatchedFolderFullName) && !string.IsNullOrEmpty(p.FullFileName))
                .GroupBy(p => p.WatchedFolderFullName))
            {
                SiteConfigurationData siteConfigData;
                if (!siteConfigDataLookUpByFolderPath.TryGetValue(folder.Key, out siteConfigData) || siteConfigData == null)
                {
                    DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.LoadBalancer, WriterCategories.Warning),
                        string.Format("No site for the watched folder {0}; its queued files are not sent to {1}.", folder.Key, remoteServerName));
                    continue;
                }

                SyncProfileActions profileActions = new SyncProfileActions();
                profileActions.InitializeRequestState();
                profileActions.SitePath = siteConfigData.SitePath;
                profileActions.RemoteSitePath = siteConfigData.SitePath;
                profileActions.LocalSiteConnString = siteConfigData.ConnectionInfo;
                profileActions.RemoteSiteConnString = siteConfigData.ConnectionInfo;
                profileActions.SourceServerName = Environment.MachineName;
                profileActions.RemoteServerName = remoteServerName;
                profileActions.RemoteUrl = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/FileSyncService2.svc", remoteServerName);
                profileActions.SyncDirection = SyncDirection.upload;
                profileActions.IsLoadBalancedCall = true;
                profileActions.ScopeFilter = new EkFileSyncScopeFilter();
                profileActions.ScopeFilter.FileNameIncludes = folder.Select(p => Path.GetFileName(p.FullFileName)).Distinct(StringComparer.OrdinalIgnoreCase).ToList();

                FileSyncOrchestrationManager.CreateOrchestrator().Synchronize(folder.Key, folder.Key, profileActions, FolderToSync.AssetLibrary);
            }

            return LBFileSyncOverallStatus.Success;
        }
    }
}
