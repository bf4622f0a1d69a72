namespace Jallavik.Sync.Communication
{
    #region USING DIRECTIVES

    using System;
    using System.Collections.Generic;
    using System.Linq;

    using Jallavik.Cms.Extensibility;
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Framework;

    #endregion

    /// <summary>
    /// Routes extensibility points an ESync strategy may use when dealing with content
    /// </summary>
    internal static class ContentESyncStrategyRouter
    {
        #region Methods

        /// <summary>
        /// Invokes any extensions of provided that can perform work after an esync -- from the outset, we know these things:
        ///     - We are called from the local process (allowing us to invoke remote work API call(s)
        ///     - Anyone who is passed the results must already be on point
        /// </summary>
        internal static void OnAfterESyncRunStartFromLocal(
                    ContentSyncEnvelope envelope,
                    List<SyncCommandEventArgs> commandArgs = null)
        {
            // The finally block saves LEAVING_COLLAB_RESYNC even if a strategy throws, so every
            // STARTING entry gets a matching LEAVING entry.
            try
            {
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.STARTING_COLLAB_RESYNC, envelope.SyncProfile.RequestState.StatusInfo, StatusType.InProgress, "", "");

                // Strategies work on this converted profile instance, not on envelope.SyncProfile
                // directly. Their changes count only when copied back below.
                var profileInstance = envelope.SyncProfile.ToSyncProfileInstance();
                var args = new Jallavik.Cms.CoreService.SyncSpecificDetails 
                { 
                     SyncType = Jallavik.Cms.CoreService.ESyncType.SyncAll 
                };

                // The arguments carry identifiers for every content item in the envelope, so
                // strategies see exactly what is being synced.
                args.SyncedContents.AddRange(envelope.CreateContentIdentifiers());

                // Collaboration (internal) strategies 
                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // commandArgs defaults to null; strategies that can request cancellation add
                    // their entries to this list.
                    ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromLocal(args, profileInstance, commandArgs, envelope.SyncProfile);

                    // Because strategies may modify the available entity state, be sure to gracefully handle the results before continuing
                    envelope.UpdateState(args);
                    // State is copied back only after the internal strategies run. Changes made by
                    // the external strategies below are not applied to the envelope.
                    envelope.SyncProfile.UpdateState(profileInstance);
                } // end 'if (ESyncNotificationStrategyLocalHandler.StrategyList != null)

                // Collaboration (external) strategies
                ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromPeer(args, profileInstance, commandArgs, envelope.SyncProfile);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.LEAVING_COLLAB_RESYNC, envelope.SyncProfile.RequestState.StatusInfo, StatusType.InProgress, "", "");
            }
        } // end OnAfterESyncRunStartFromLocal()



        /// <summary>
        /// Invokes any extensions of provided that can perform work after an esync -- from the outset, we know these things:
        ///     - We are called from the local process (allowing us to invoke remote work API call(s)
        ///     - Anyone who is passed the results must already be on point
        /// </summary>
        internal static void OnAfterESyncRunCompleteFromLocal(ContentSyncEnvelope envelope)
        {
            try
            {
                // This follows the same STARTING and LEAVING pairing as the start hook, so
                // completion notifications are tracked under the same status codes.
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.STARTING_COLLAB_RESYNC, envelope.SyncProfile.RequestState.StatusInfo, StatusType.InProgress, "", "");

                // A fresh profile instance and argument set are built on each call; nothing
                // carries over from the start hook.
                var profileInstance = envelope.SyncProfile.ToSyncProfileInstance();
                var args = new Jallavik.Cms.CoreService.SyncSpecificDetails
                {
                    SyncType = Jallavik.Cms.CoreService.ESyncType.SyncAll
                };

                args.SyncedContents.AddRange(envelope.CreateContentIdentifiers());

                // Collaboration (internal) strategies 
                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // The internal strategies are skipped when Safe.List rejects the strategy
                    // list; the external call below always runs.
                    ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromLocal(args, profileInstance, envelope.SyncProfile);
                }

                // Collaboration (external) strategies
                ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromPeer(args, profileInstance, envelope.SyncProfile);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.LEAVING_COLLAB_RESYNC, envelope.SyncProfile.RequestState.StatusInfo, StatusType.InProgress, "", "");
            }
        } // end OnAfterESyncRunCompleteFromLocal()



        /// <summary>
        /// Invokes any extensions of provided that can perform work after an esync -- from the outset, we know these things:
        ///     - We are called from the local process (allowing us to invoke remote work API call(s)
        ///     - Anyone who is passed the results must already be on point
        /// </summary>
        /// <param name="thrownException">An object that describes the exception that occurred during an esync</param>
        /// <param name="envelope">An object that provides all information known during an esync</param>
        internal static void OnAfterESyncRunErrorFromLocal(Exception thrownException, ContentSyncEnvelope envelope)
        {
            try
            {
                // The error hook logs InProgress statuses, not Error, because the error itself is
                // recorded by the caller.
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.STARTING_COLLAB_RESYNC, envelope.SyncProfile.RequestState.StatusInfo, StatusType.InProgress, "", "");

                var profileInstance = envelope.SyncProfile.ToSyncProfileInstance();
                var args = new Jallavik.Cms.CoreService.SyncSpecificDetails
                {
                    SyncType = Jallavik.Cms.CoreService.ESyncType.SyncAll
                };

                args.SyncedContents.AddRange(envelope.CreateContentIdentifiers());

                // Collaboration (internal) strategies
                if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                {
                    // The thrown exception is passed unchanged to both the internal and the
                    // external strategies.
                    ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromLocal(thrownException, args, profileInstance, envelope.SyncProfile);
                }

                // Collaboration (external) strategies
                ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromPeer(thrownException, args, profileInstance, envelope.SyncProfile);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.LEAVING_COLLAB_RESYNC, envelope.SyncProfile.RequestState.StatusInfo, StatusType.InProgress, "", "");
            }
        } // end OnAfterESyncRunErrorFromLocal()

        #endregion
    } // end ContentESyncStrategyRouter
}
