/*
 * Relays the start, completion and error of a folder-based sync run to the notification strategy
 * handler, first to local strategies and then to peer strategies. Each method records
 * SiteSyncStart and derives an API profile from the envelope's sync profile. It builds
 * SyncSpecificDetails typed FolderBased that list the envelope's folder identifiers, calls the
 * local handler when Safe.List accepts StrategyList, always calls the peer handler, and records
 * SiteSyncEnd in finally. Only the start event writes results back, into both the envelope and its
 * sync profile.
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

    internal static class FolderESyncStrategyRouter
    {
        #region Methods

        #region OnAfterESyncRunStart

        internal static void OnAfterESyncRunStartFromLocal(FolderSyncEnvelope envelope, List<Jallavik.Cms.Extensibility.SyncCommandEventArgs> commandArgs)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SiteSyncStart, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = envelope.SyncProfile.ToSyncProfileInstance();
                // A fresh details object is built on every call, so folder lists from an earlier
                // event never carry over into this one.
                var syncDetails = new SyncSpecificDetails()
                {
                    SyncType = ESyncType.FolderBased
                };
                // The envelope's folder identifiers go into the details, and this same list then
                // reaches both the local and the peer calls.
                syncDetails.SyncedFolders.AddRange(envelope.CreateFolderIdentifiers());

                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromLocal(syncDetails, apiProfile, commandArgs, envelope.SyncProfile);
                    // The envelope is updated from the details before the profile is updated from
                    // apiProfile; both copy back whatever the local handlers left, and neither
                    // runs when the local branch is skipped.
                    envelope.UpdateState(syncDetails);
                    envelope.SyncProfile.UpdateState(apiProfile);
                }

                // Runs regardless of the local branch and receives the same syncDetails and
                // apiProfile instances that the local call saw.
                ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromPeer(syncDetails, apiProfile, commandArgs, envelope.SyncProfile);
            }
            finally
            {
                // Saved whether the steps above succeed or throw; exceptions are not caught here
                // and reach the caller afterward.
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SiteSyncEnd, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterESyncRunStart

        #region OnAfterESyncRunComplete

        internal static void OnAfterESyncRunCompleteFromLocal(FolderSyncEnvelope envelope)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SiteSyncStart, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = envelope.SyncProfile.ToSyncProfileInstance();
                var syncDetails = new SyncSpecificDetails()
                {
                    SyncType = ESyncType.FolderBased
                };
                syncDetails.SyncedFolders.AddRange(envelope.CreateFolderIdentifiers());

                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // Completion passes no command arguments and writes nothing back to the
                    // envelope or its profile.
                    ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromLocal(syncDetails, apiProfile, envelope.SyncProfile);
                }

                ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromPeer(syncDetails, apiProfile, envelope.SyncProfile);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SiteSyncEnd, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterESyncRunComplete

        #region OnAfterESyncRunError

        internal static void OnAfterESyncRunErrorFromLocal(Exception thrownException, FolderSyncEnvelope envelope)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SiteSyncStart, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = envelope.SyncProfile.ToSyncProfileInstance();
                var syncDetails = new SyncSpecificDetails()
                {
                    SyncType = ESyncType.FolderBased
                };
                syncDetails.SyncedFolders.AddRange(envelope.CreateFolderIdentifiers());

                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // The thrown exception is handed unchanged to both the local and the peer
                    // error handler.
                    ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromLocal(thrownException, syncDetails, apiProfile, envelope.SyncProfile);
                }

                ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromPeer(thrownException, syncDetails, apiProfile, envelope.SyncProfile);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SiteSyncEnd, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterESyncRunError

        #endregion Methods
    }
}
