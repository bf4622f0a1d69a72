/*
 * Drives load-balanced sync on this machine through WCF services reached over HTTP on port 8732,
 * addressed by host name. The string-based MakeLoadBalanceCall fetches and decrypts the site
 * configuration from the local site communication service. It then builds LoadBalancerParameters
 * in which the local and remote sides both describe the same site on this host, and hands them to
 * the parameter overload, which calls ForceLoadBalancerFileSync. The remaining methods read remote
 * sync status, reset the locally stored status list, and list load-balanced machines. Every remote
 * call increments the remote WCF call counter and closes its channel manager in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;
using Jallavik.Cms.Sync.Client.SyncLoadBalanceService;
using Jallavik.Cms.Sync.Client.SiteCommunicationService;

namespace Jallavik.Cms.Sync.Client
{
    using ServiceConfiguration = Jallavik.WindowsServices.Common.ServiceConfiguration;
    using SyncDirection = Jallavik.FileSync.Common.SyncDirection;
    public class LoadBalanceSynchronizationManager
    {

        /// <summary>
        /// Trigger a load balance sync. Used by the service host to check "are we in sync?"
        /// </summary>
        /// <param name="connectionInfo">Managed connection string from DB (Multi config db reads this)</param>
        /// <param name="sitePhysicalPath">Site Path (Multi config db reads this)</param>
        /// <returns>Boolean</returns>
        public bool MakeLoadBalanceCall(string connectionInfo, string sitePhysicalPath)
        {
            // Closed in the finally block below, whether the service call succeeds or throws;
            // exceptions are not caught here and reach the caller.
            ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();

            SiteConfigurationData siteConfig = null;

            try
            {
                // The site communication service is addressed on this machine's own host name.
                ISiteCommunicationChannel siteCommunicationChannel = channelManager.GetChannel(string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", ServiceConfiguration.GetHostName()));
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();                
                siteConfig = siteCommunicationChannel.GetCMSSiteInformationSecured(ServiceConfiguration.GetHostName(), connectionInfo, sitePhysicalPath);

                // siteConfig is only decrypted when it is not null. A null result is reported as
                // a failed call after the finally block.
                if (siteConfig != null)
                {
                    // The host name is passed as the decryption input, the same host name that was
                    // sent with the request.
                    siteConfig.Decrypt(ServiceConfiguration.GetHostName());
                }
            }
            finally
            {
                channelManager.Close();
            }

            // A null configuration stops here with false, before any sync parameters are built or
            // the load balance service is contacted.
            if (siteConfig == null)
            {
                return false;
            }

            // Local and Remote profile fields are filled from the same siteConfig and host name,
            // so the sync runs this site against itself: upload only, complete sync, all folders,
            // conflicts ignored in both directions, no reindexing.
            LoadBalancerParameters param = new LoadBalancerParameters();
            param.AllDocsReIndex = false;
            param.IsLoadBalancedCall = true;
            param.IsLocalCall = true;
            param.ReIndexAll = false;
            param.RemoteAddress = ServiceConfiguration.GetHostName();
            param.SyncDirection = SyncDirection.UploadOnly;
            param.SyncType = SyncType.Complete;
            param.Profile = new SyncProfileActions();
            param.Profile.SetSyncAllFolders(true);

            // SyncID is the host name; GetLoadBalanceSyncStatus uses its syncId argument as the
            // host in the service address.
            param.Profile.SyncID = ServiceConfiguration.GetHostName();
            param.Profile.AssetLibraryPath = siteConfig.AssetLibraryPath;
            param.Profile.AssetsPath = siteConfig.AssetsPath;
            param.Profile.ConflictResolutionPolicy = ConflictResolution.Ignore;
            param.Profile.ConflictResolutionPolicyUp = ConflictResolution.Ignore;
            param.Profile.ForcePreInit = false;
            param.Profile.IsDownloadUpload = false;
            param.Profile.IsLoadBalancedCall = true;
            param.Profile.IsRemoteInitialSync = false;
            param.Profile.IsRemoteSite = false;
            param.Profile.IsScheduledSync = false;
            param.Profile.IsSiteLoadBalanced = true;
            param.Profile.LocalSiteConnString = siteConfig.ConnectionInfo;
            param.Profile.PrivateAssetsPath = siteConfig.PrivateAssetsPath;
            param.Profile.PrivateCatalog = siteConfig.PrivateCatalog;
            param.Profile.PublishCatalog = siteConfig.PublishCatalog;
            param.Profile.SitePath = siteConfig.SitePath;
            // SiteUrl and RemoteUrl both point to the load balance service on this host.
            param.Profile.SiteUrl = string.Format("http://{0}:8732/Jallavik.Sync.Communication/SyncLoadBalanceService2.svc", ServiceConfiguration.GetHostName());
            param.Profile.SourceServerName = ServiceConfiguration.GetHostName();
            param.Profile.SyncBin = false;
            param.Profile.SyncDirection = SyncDirection.UploadOnly;
            // The start time is UTC and UserTimeZone names UTC to match.
            param.Profile.SyncStartTime = DateTime.UtcNow;
            param.Profile.UploadedFilesPath = siteConfig.UploadedFilesPath;
            param.Profile.UploadedImagesPath = siteConfig.UploadedImagesPath;
            param.Profile.UserId = 0;
            param.Profile.UserTimeZone = "Coordinated Universal Time";
            param.Profile.RemoteServerName = ServiceConfiguration.GetHostName();
            param.Profile.RemoteAssetLibraryPath = siteConfig.AssetLibraryPath;
            param.Profile.RemoteAssetsPath = siteConfig.AssetsPath;
            param.Profile.RemotePrivateAssetsPath = siteConfig.PrivateAssetsPath;
            param.Profile.RemotePrivateCatalog = siteConfig.PrivateCatalog;
            param.Profile.RemotePublishCatalog = siteConfig.PublishCatalog;
            param.Profile.RemoteSiteConnString = siteConfig.ConnectionInfo;
            param.Profile.RemoteSitePath = siteConfig.SitePath;
            param.Profile.RemoteUploadedFilesPath = siteConfig.UploadedFilesPath;
            param.Profile.RemoteUploadedImagesPath = siteConfig.UploadedImagesPath;
            param.Profile.RemoteUrl = string.Format("http://{0}:8732/Jallavik.Sync.Communication/SyncLoadBalanceService2.svc", ServiceConfiguration.GetHostName());
            param.Profile.RemoteWebSitePath = siteConfig.WebSitePath;
            param.Profile.RemoteWorkareaPath = siteConfig.WorkareaPath;

            // The result is whatever the parameter overload returns.
            return MakeLoadBalanceCall(param);
        }

        /// <summary>
        /// Trigger a load balance sync. Used by the service host if it detects a request from this method.
        /// </summary>
        public bool MakeLoadBalanceCall(LoadBalancerParameters loadBalanceParams)
        {
            // Set only inside finally, so a normal return is always true; when the counter or
            // ForceLoadBalancerFileSync throws, the exception propagates after the channel is
            // closed and no value is returned.
            bool isInitiated = false;
            ChannelManager<SyncLoadBalanceChannel> channelManager = new ChannelManager<SyncLoadBalanceChannel>();
            SyncLoadBalanceChannel lbChannel = channelManager.GetChannel(string.Format("http://{0}:8732/Jallavik.Sync.Communication/SyncLoadBalanceService2.svc", ServiceConfiguration.GetHostName()));

            try
            {
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();                
                lbChannel.ForceLoadBalancerFileSync(loadBalanceParams);
            }
            finally
            {
                if (channelManager != null) channelManager.Close();
                isInitiated = true;
            }

            return isInitiated;
        }


        /// <summary>
        /// Returns a fresh list that is empty when the remote service returns null; exceptions from
        /// the call propagate after the channel is closed.
        /// </summary>
        public List<SyncStatusInfo> GetLoadBalanceSyncStatus(string sitePath, string syncId)
        {
            List<SyncStatusInfo> remoteStatusInfoList = new List<SyncStatusInfo>();

            ChannelManager<ISiteCommunicationChannel> siteChannel = new ChannelManager<ISiteCommunicationChannel>();
            // syncId is used as the host name of the target service, not as a numeric id.
            ISiteCommunicationChannel channel = siteChannel.GetChannel(string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", syncId));

            try
            {

                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                //Call the returned hostname and get the sync status from the site comm service.
                List<SyncStatusInfo> ThisRemoteStatusInfoList = channel.GetRemoteSyncStatus(sitePath, syncId);

                if (ThisRemoteStatusInfoList != null)
                {
                    remoteStatusInfoList.AddRange(ThisRemoteStatusInfoList);
                }

            }
            finally
            {
                siteChannel.Close();
            }
            return remoteStatusInfoList;
        }


        /// <summary>
        /// Formats the numeric id with ToString and defers to the string overload.
        /// </summary>
        public void ResetSyncStatus(string sitePath, int syncId)
        {
            ResetSyncStatus(sitePath, syncId.ToString());
        }


        /// <summary>
        /// Runs entirely on the locally stored list with no service call: it loads the list for
        /// sitePath and syncId, clears it, and saves the empty list back under the same keys.
        /// </summary>
        public void ResetSyncStatus(string sitePath, string syncId)
        {
            //Call the currently executing instance and reset status.
            //This is a shared function by the local worker as well so we'll just
            //load up the list and clear it vs calling the self.
            SyncStatusInfoList CurrentSyncStatusInfoList = new SyncStatusInfoList();
            CurrentSyncStatusInfoList = GetCurrentSyncStatus(sitePath, syncId);
            CurrentSyncStatusInfoList.Clear();
            CurrentSyncStatusInfoList.Save(sitePath, syncId);
        }

        /// <summary>
        /// Returns a new SyncStatusInfoList filled by Load; siteName receives the same value that
        /// ResetSyncStatus passes as sitePath.
        /// </summary>
        public SyncStatusInfoList GetCurrentSyncStatus(string siteName, string syncId)
        {
            SyncStatusInfoList CurrentSyncStatusInfoList = new SyncStatusInfoList();
            CurrentSyncStatusInfoList.Load(siteName, syncId);
            return CurrentSyncStatusInfoList;
        }

        /// <summary>
        /// Get the list of load balanced machines that we are intended to be balanced with.
        /// </summary>
        /// <returns>List of hostnames</returns>
        public List<string> GetLoadBalanceMachineList()
        {
            // Delegates to FileSyncUtils.GetLoadBalMachineList with an empty string argument.
            return FileSyncUtils.GetLoadBalMachineList(string.Empty);            
        }

    }
}
