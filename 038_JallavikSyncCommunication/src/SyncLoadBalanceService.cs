namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// The load-balancing service (SyncLoadBalanceService2.svc): it starts and stops the library
    /// load balancing of this server and runs the load-balanced syncs, and tells its listeners
    /// about each step.
    /// </summary>
    public partial class SyncLoadBalanceService : SyncCommunicationServiceCommon
    {
        /// <summary>Raised at each step of a request to enable or disable library load balancing.</summary>
        public static event Action<string, DateTime, EnableOrDisableLoadBalancingStatus> SetLibraryLoadBalancingCalledEvent;

        /// <summary>Raised when a client has stopped this server's library load balancing.</summary>
        public static event Action<string> LibraryLoadBalancingStoppedEvent;

        internal static void RaiseSetLibraryLoadBalancingCalledEvent(string clientName, DateTime time, EnableOrDisableLoadBalancingStatus status)
        {
            Action<string, DateTime, EnableOrDisableLoadBalancingStatus> handler = SetLibraryLoadBalancingCalledEvent;
            if (handler != null)
            {
                try
                {
                    handler(clientName, time, status);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }

        internal static void RaiseLibraryLoadBalancingStoppedEvent(string clientName)
        {
            Action<string> handler = LibraryLoadBalancingStoppedEvent;
            if (handler != null)
            {
                try
                {
                    handler(clientName);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }

        /// <summary>Answers a peer's connection check.</summary>
        public bool CanConnect()
        {
            return true;
        }

        /// <summary>Starts or stops this server's library load balancing for the client.</summary>
        public SetLibraryLoadBalancingStatus EnableOrDisableLoadBalancing(bool enable, string clientName, LoadBalancingProfile profile)
        {
            return LoadBalanceOperationController.EnableOrDisableLoadBalancing(enable, clientName, profile);
        }

        /// <summary>Runs a load-balanced sync of this server's folders to its peers.</summary>
        public void MakeLoadbalancedSyncCall(LoadBalancerParameters loadBalParams)
        {
            using (LoadBalancerSyncController controller = new LoadBalancerSyncController(this))
            {
                controller.ExecuteLoadBalancerSync(loadBalParams);
            }
        }

        /// <summary>
        /// Starts or stops the library load balancing of the servers the profile's site is
        /// load-balanced on, for the folders synced.
        /// </summary>
        public void InternalSetLoadBalancingControlOnServersInProfile(ISyncProfileActions syncParams, bool enable, bool isRemote, string clientName, List<FolderToSync> foldersSynced)
        {
            LoadBalancingProfile profile = syncParams.GetLoadBalancingProfile(foldersSynced);
            ISiteDBCommonData siteDbCommonData = SiteDBCommonData.GetInstance();
            Jallavik.FileSync.Common.DataConfiguration.ServiceSpecificConfigData configData = siteDbCommonData.SiteDbConfigList.GetSiteDBSettingsForConnection(
                siteDbCommonData.SiteDbConfigList, isRemote ? syncParams.RemoteSiteConnString : syncParams.LocalSiteConnString, isRemote ? syncParams.RemoteSitePath : syncParams.SitePath);
            if (configData == null)
            {
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.LoadBalancer, WriterCategories.Warning), "No site settings for the profile's site; load balancing is left as it is.");
                return;
            }

            SetLoadBalancingControlOnValidatedLBServersWorker worker = new SetLoadBalancingControlOnValidatedLBServersWorker();
            foreach (string server in LoadBalanceSync.GetLiveRespondingLBServers(configData.Database, FileSyncUtils.GetLoadBalMachineList(configData.Database)))
            {
                worker.DoWork(enable, profile, server);
            }
        }
    }
}
