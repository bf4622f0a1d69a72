using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication;
using Jallavik.WindowsServices.Common;

namespace Jallavik.WindowsServices.Core
{
    /// <summary>
    /// Tells a diagnostics client where the service stands: the sync and load-balancing flags of
    /// ServiceSyncStatus, and the load-balance queue as it is now.
    /// </summary>
    public class DiagnosticsStateInitializer
    {
        /// <summary>Sends a newly registered client the current state, in one push.</summary>
        public void SendInitializationMessageToClient(DiagnosticsClientMessageSender msgSender)
        {
            var detail = new DiagnosticsDetail();
            detail.ServerName = ServiceConfiguration.GetHostName();
            detail.TimeStamp = DateTime.UtcNow;
            detail.TextValue = "Initialization";
            detail.TextValues.Add(ServiceSyncStatus.StatusModified.CurrentlySyncingForClient.ToString(), ServiceSyncStatus.CurrentlySyncingForClient.ToString());
            detail.TextValues.Add(ServiceSyncStatus.StatusModified.CurrentlySyncingWithServer.ToString(), ServiceSyncStatus.CurrentlySyncingWithServer.ToString());
            detail.TextValues.Add(ServiceSyncStatus.StatusModified.CurrentlyDoingWork.ToString(), ServiceSyncStatus.LoadBalanceQueue.CurrentlyDoingLBWork.ToString());
            detail.TextValues.Add(ServiceSyncStatus.StatusModified.WaitingToCleanQueue.ToString(), ServiceSyncStatus.LoadBalanceQueue.WaitingToCleanQueue.ToString());
            detail.TextValues.Add(ServiceSyncStatus.StatusModified.CurrentlySettingLibraryLoadBalancing.ToString(), ServiceSyncStatus.CurrentlySettingLibraryLoadBalancing.ToString());
            detail.TextValues.Add(ServiceSyncStatus.StatusModified.SyncOrchestratorSyncInProgress.ToString(), ServiceSyncStatus.SyncOrchestratorSyncInProgress.ToString());

            var details = new List<DiagnosticsDetail> { detail };
            details.AddRange(GetCurrentLoadBalanceQueueData());
            msgSender.PushEventDetailsToClient(details);
        }

        /// <summary>The load-balance queue now: the count of the files being load balanced.</summary>
        public List<DiagnosticsDetail> GetCurrentLoadBalanceQueueData()
        {
            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.LoadBalanceQueue;
            detail.TimeStamp = DateTime.UtcNow;
            detail.NumericValue = LoadBalanceQueue.GetCurrentlyLoadBalancingItemsCount();
            return new List<DiagnosticsDetail> { detail };
        }
    }
}
