/*
 * Relays the start, completion and error of a multi-site sync run to the notification strategy
 * handler, first to local strategies and then to peer strategies. The MultiSiteSyncParameters
 * object serves as the sync profile throughout: status records are saved against it, the API
 * profile is derived from it, and the handler receives it as its profile argument. Each method
 * records SiteSyncStart and builds SyncSpecificDetails typed MultiSite with one multi-site
 * identifier. It then calls the local handler when Safe.List accepts StrategyList, always calls
 * the peer handler, and records SiteSyncEnd in finally.
 */
namespace Jallavik.Sync.Communication
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.CoreService;
    using ESyncType = Jallavik.Cms.CoreService.ESyncType;
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Framework;

    #endregion Using Directives

    internal static class MultiSiteESyncStrategyRouter
    {
        #region Methods

        #region OnAfterESyncRunStart

        internal static void OnAfterESyncRunStartFromLocal(MultiSiteSyncParameters legacyParameter, List<Jallavik.Cms.Extensibility.SyncCommandEventArgs> commandArgs)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(legacyParameter, SyncStatusCode.SiteSyncStart, legacyParameter.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = legacyParameter.ToSyncProfileInstance();
                var syncDetails = new SyncSpecificDetails()
                {
                    SyncType = ESyncType.MultiSite
                };
                // Holds the one identifier that CreateMultiSiteIdentifier returns; it is assigned,
                // not appended to a list.
                syncDetails.SyncedMultiSite = legacyParameter.CreateMultiSiteIdentifier();

                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromLocal(syncDetails, apiProfile, commandArgs, legacyParameter);
                    // The details are copied back first and then apiProfile; both land on the same
                    // legacyParameter, and both are skipped when the local branch does not run.
                    legacyParameter.UpdateState(syncDetails);
                    legacyParameter.UpdateState(apiProfile);
                }

                // Called regardless of the local branch, with the same syncDetails and apiProfile
                // instances that the local call saw.
                ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromPeer(syncDetails, apiProfile, commandArgs, legacyParameter);
            }
            finally
            {
                // Saved on success and on failure; exceptions are not caught and reach the caller
                // after this record is written.
                SyncStatusInfoList.SaveSyncInformation(legacyParameter, SyncStatusCode.SiteSyncEnd, legacyParameter.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterESyncRunStart

        #region OnAfterESyncRunComplete

        internal static void OnAfterESyncRunCompleteFromLocal(MultiSiteSyncParameters legacyParameter)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(legacyParameter, SyncStatusCode.SiteSyncStart, legacyParameter.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = legacyParameter.ToSyncProfileInstance();
                var syncDetails = new SyncSpecificDetails()
                {
                    SyncType = ESyncType.MultiSite
                };
                syncDetails.SyncedMultiSite = legacyParameter.CreateMultiSiteIdentifier();

                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // Completion takes no command arguments and updates nothing on
                    // legacyParameter.
                    ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromLocal(syncDetails, apiProfile, legacyParameter);
                }

                ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromPeer(syncDetails, apiProfile, legacyParameter);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(legacyParameter, SyncStatusCode.SiteSyncEnd, legacyParameter.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterESyncRunComplete

        #region OnAfterESyncRunError

        internal static void OnAfterESyncRunErrorFromLocal(Exception thrownException, MultiSiteSyncParameters legacyParameter)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(legacyParameter, SyncStatusCode.SiteSyncStart, legacyParameter.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = legacyParameter.ToSyncProfileInstance();
                var syncDetails = new SyncSpecificDetails()
                {
                    SyncType = ESyncType.MultiSite
                };
                syncDetails.SyncedMultiSite = legacyParameter.CreateMultiSiteIdentifier();

                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // The exception is forwarded unchanged to both the local and the peer error
                    // handler.
                    ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromLocal(thrownException, syncDetails, apiProfile, legacyParameter);
                }

                ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromPeer(thrownException, syncDetails, apiProfile, legacyParameter);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(legacyParameter, SyncStatusCode.SiteSyncEnd, legacyParameter.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterESyncRunError

        #endregion Methods
    }
}
