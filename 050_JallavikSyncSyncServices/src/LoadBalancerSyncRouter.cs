/*
 * Forwards a load-balanced sync request to the remote server's load balance service and records,
 * per request id, whether that forwarding is in progress or completed. MakeLoadbalancedSyncCall
 * writes InProgress into a static lookup before the remote call and Completed in its finally
 * block. GetLoadBalanceSyncStatus reads the same table under the same lock, so every instance and
 * caller shares one view. IsAnybodySyncingSameSetOfFoldersOnRemoteServer hands straight off to
 * LoadBalancerVariables.
 */
using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;
using Jallavik.Sync.SyncServices.SyncLoadBalanceServiceReference;

namespace Jallavik.Sync.SyncServices
{
    public class LoadBalancerSyncRouter
    {
        /// <summary>
        /// Entries are added or overwritten here but never removed, so the table holds one entry
        /// per distinct request id seen.
        /// </summary>
        private static Dictionary<Guid?, LoadBalanceSyncStatus> _loadBalanceSyncStatusLookUp = new Dictionary<Guid?, LoadBalanceSyncStatus>();
        /// <summary>
        /// Guards every read and write of the status lookup, because the dictionary itself is not
        /// synchronized.
        /// </summary>
        private static object _loadBalanceSyncCompletedLookUpSyncLock = new object();

        internal void MakeLoadbalancedSyncCall(LoadBalancerParameters loadBalParams)
        {
            EwsServiceValidator.PreventExecutionIfEWSDidNotStartUpProperly();

            ChannelManager<SyncLoadBalanceChannel> channel = new ChannelManager<SyncLoadBalanceChannel>();
            string url = string.Empty;
            try
            {
                if (loadBalParams.Profile.RequestState == null)
                {
                    loadBalParams.Profile.InitializeRequestState();
                }

                // Adds or overwrites the entry, so a repeat call for an id already marked
                // Completed resets it to InProgress.
                lock (_loadBalanceSyncCompletedLookUpSyncLock)
                {
                    if (_loadBalanceSyncStatusLookUp.ContainsKey(loadBalParams.Profile.RequestId))
                    {
                        _loadBalanceSyncStatusLookUp[loadBalParams.Profile.RequestId] = LoadBalanceSyncStatus.InProgress;
                    }
                    else
                    {
                        _loadBalanceSyncStatusLookUp.Add(loadBalParams.Profile.RequestId, LoadBalanceSyncStatus.InProgress);
                    }
                }

                // Both replacements always run, so a URL ending in either service path is pointed
                // at SyncLoadBalanceService2.svc, and a URL matching neither passes through
                // unchanged.
                url = loadBalParams.Profile.RemoteUrl.Replace(
                                           "Jallavik.Sync.SyncServices/FileSyncService2.svc",
                                           "Jallavik.Sync.Communication/SyncLoadBalanceService2.svc");
                url = url.Replace(
                                           "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc",
                                           "Jallavik.Sync.Communication/SyncLoadBalanceService2.svc");
                // Flags are set on the parameters before sending, so the receiver sees this as a
                // remote, load-balanced call.
                loadBalParams.IsLocalCall = false;
                loadBalParams.IsLoadBalancedCall = true;
                SyncLoadBalanceChannel proxy = channel.GetNonStreamedChannel(url, loadBalParams.Profile.RemoteServerName);
                // The counter is bumped before the call, so it counts attempts, including calls
                // that then throw.
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                proxy.MakeLoadbalancedSyncCall(loadBalParams);
            }
            catch
            {
                JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                throw;
            }
            finally
            {
                if (channel != null)
                { channel.Close(); }
                // Runs even when the remote call threw, so Completed means the attempt ended, not
                // that it succeeded.
                lock (_loadBalanceSyncCompletedLookUpSyncLock)
                {
                    if (_loadBalanceSyncStatusLookUp.ContainsKey(loadBalParams.Profile.RequestId))
                    {
                        _loadBalanceSyncStatusLookUp[loadBalParams.Profile.RequestId] = LoadBalanceSyncStatus.Completed;
                    }
                    else
                    {
                        _loadBalanceSyncStatusLookUp.Add(loadBalParams.Profile.RequestId, LoadBalanceSyncStatus.Completed);
                    }
                }
            }
        }

        /// <summary>
        /// Returns NoInformation for a null id or for an id never recorded by
        /// MakeLoadbalancedSyncCall.
        /// </summary>
        internal static LoadBalanceSyncStatus GetLoadBalanceSyncStatus(Guid? requestId)
        {
            lock (_loadBalanceSyncCompletedLookUpSyncLock)
            {
                if (requestId.HasValue && _loadBalanceSyncStatusLookUp.ContainsKey(requestId))
                {
                    return _loadBalanceSyncStatusLookUp[requestId];
                }
            }
            //returns no-information status when request id does not exist in the _loadBalanceSyncStatusLookUp
            return LoadBalanceSyncStatus.NoInformation;
        }
        public static bool IsAnybodySyncingSameSetOfFoldersOnRemoteServer(bool enable, string clientName, LoadBalancingProfile profile)
        {
            return LoadBalancerVariables.IsAnybodySyncingSameSetOfFolders(enable, clientName, profile);
        }

    }
}
