/*
 * Relays the start, completion and error of a database sync run to the notification strategy
 * handler, first to local strategies and then to peer strategies. Each of the three methods
 * follows the same order. It records a SiteSyncStart status and builds an API profile from the
 * sync profile with database sync switched on. It calls the local handler only when Safe.List
 * accepts the handler's StrategyList, then calls the peer handler unconditionally, and records
 * SiteSyncEnd in finally.
 */
namespace Jallavik.Sync.Communication
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Framework;

    #endregion Using Directives

    internal static class DatabaseSyncNotificationStrategyRouter
    {
        #region Methods

        #region OnAfterDatabaseSyncRunStart

        /// <summary>
        /// Only this start event writes the API profile back into the sync profile, so any change
        /// local handlers make to it at run start becomes part of the running profile.
        /// </summary>
        internal static void OnAfterDatabaseSyncRunStartFromLocal(ISyncProfile profile, List<Jallavik.Cms.Extensibility.SyncCommandEventArgs> commandArgs)
        {
            try
            {
                // This sits inside the try, so the matching SiteSyncEnd record in finally is still
                // attempted if this call or any later step throws.
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SiteSyncStart, profile.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = profile.ToSyncProfileInstance();
                // Forced on so that every handler receives a profile marked as a database sync,
                // whatever ToSyncProfileInstance produced.
                apiProfile.DatabaseSyncConfig.SyncDatabase = true;
                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    ESyncNotificationStrategyLocalHandler.OnAfterDatabaseSyncRunStartFromLocal(apiProfile, commandArgs, profile);
                    // Runs only after the local handlers, copying back whatever state they left on
                    // apiProfile; it is skipped when the local branch is skipped.
                    profile.UpdateState(apiProfile);
                }

                // Called whether or not the local branch ran, with the same apiProfile instance,
                // so peer handlers see any change the local call made to it.
                ESyncNotificationStrategyLocalHandler.OnAfterDatabaseSyncRunStartFromPeer(apiProfile, commandArgs, profile);
            }
            finally
            {
                // Runs on success and on failure; nothing is caught, so a handler exception still
                // reaches the caller after this end record is saved.
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SiteSyncEnd, profile.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterDatabaseSyncRunStart

        #region OnAfterDatabaseSyncRunComplete

        internal static void OnAfterDatabaseSyncRunCompleteFromLocal(ISyncProfile profile)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SiteSyncStart, profile.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = profile.ToSyncProfileInstance();
                apiProfile.DatabaseSyncConfig.SyncDatabase = true;
                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // Unlike the start event, nothing is written back to the profile after the
                    // local completion call.
                    ESyncNotificationStrategyLocalHandler.OnAfterDatabaseSyncRunCompleteFromLocal(apiProfile, profile);
                }

                ESyncNotificationStrategyLocalHandler.OnAfterDatabaseSyncRunCompleteFromPeer(apiProfile, profile);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SiteSyncEnd, profile.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterDatabaseSyncRunComplete

        #region OnAfterDatabaseSyncRunError

        internal static void OnAfterDatabaseSyncRunErrorFromLocal(Exception thrownException, ISyncProfile profile)
        {
            try
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SiteSyncStart, profile.RequestState.StatusInfo, StatusType.Insert);
                var apiProfile = profile.ToSyncProfileInstance();
                apiProfile.DatabaseSyncConfig.SyncDatabase = true;
                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // The exception from the failed run is passed unchanged to both the local and
                    // the peer handler.
                    ESyncNotificationStrategyLocalHandler.OnAfterDatabaseSyncRunErrorFromLocal(thrownException, apiProfile, profile);
                }

                ESyncNotificationStrategyLocalHandler.OnAfterDatabaseSyncRunErrorFromPeer(thrownException, apiProfile, profile);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SiteSyncEnd, profile.RequestState.StatusInfo, StatusType.Insert);
            }
        }

        #endregion OnAfterDatabaseSyncRunError

        #endregion Methods
    }
}
