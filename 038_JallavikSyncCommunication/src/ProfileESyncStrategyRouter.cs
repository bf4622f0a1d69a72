/*
 * Routes the start, complete and error notifications of a profile-level eSync to
 * ESyncNotificationStrategyLocalHandler, using SyncProfileActions directly as both the status
 * target and the source of the SyncProfile instance. Each method saves a processing-started status
 * and builds a SyncSpecificDetails of type SyncProfile with no package or file list. It calls the
 * FromLocal handler only when Safe.List accepts the strategy list, then calls the FromPeer handler
 * unconditionally. The finally block saves the processing-finished status on success and failure
 * without catching the exception. Only the start path writes the handler-modified SyncProfile back
 * into profileActions.
 */
using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Sync.Framework;
using Jallavik.Cms.CoreService;
using ESyncType = Jallavik.Cms.CoreService.ESyncType;

namespace Jallavik.Sync.Communication
{
      ///<summary>
      /// Class for ESync on Profile Strategy Routing.
      /// </summary>
      /// <exclude />
      internal static class ProfileESyncStrategyRouter
      {


            ///<summary>
            /// Method for ESync on Profile Strategy routing after starting ESync run from local.
            /// </summary>
            ///<param name="profileActions">SyncProfileActions</param>
            ///<param name="commandArgs">List of SyncCommandEventArgs</param>
            /// <exclude />
            internal static void OnAfterESyncRunStartFromLocal(SyncProfileActions profileActions, List<SyncCommandEventArgs> commandArgs)
            {
                  // Brackets the handlers with started and finished statuses; exceptions are not
                  // caught, only delayed until the finished status is saved.
                  try
                  {
                        // profileActions is passed straight to SaveSyncInformation here, where the
                        // envelope-based routers pass envelope.SyncProfile.
                        SyncStatusInfoList.SaveSyncInformation(
                              profileActions,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingStarted,
                              profileActions.RequestState.StatusInfo,
                              StatusType.Running);

                        //Generate CommunicationSyncDetails
                        SyncProfile syncProfile = profileActions.ToSyncProfileInstance();
                        // Only SyncType is set; unlike the package and template-file routers, no
                        // synced items are attached to the details.
                        SyncSpecificDetails syncDetails = new SyncSpecificDetails
                        {
                              SyncType = ESyncType.SyncProfile
                        };

                        // When Safe.List rejects StrategyList, the local handler and the profile
                        // write-back are skipped, but the peer call still runs.
                        if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                        {
                              // commandArgs is the caller's list and is passed through as is, so
                              // any change a handler makes to it is visible to the caller.
                              ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromLocal(syncDetails, syncProfile, commandArgs, profileActions);
                              // Only the profile is written back; there is no envelope, and the
                              // details object is dropped when the method returns.
                              profileActions.UpdateState(syncProfile);
                        }
                        // Runs after any local changes, with the same details, profile and
                        // commandArgs; its changes are not written back to profileActions here.
                        ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromPeer(syncDetails, syncProfile, commandArgs, profileActions);                 
                  }
                  finally
                  {
                        // Saved whether or not a handler threw, with the status type still
                        // Running.
                        SyncStatusInfoList.SaveSyncInformation(
                              profileActions,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingFinished,
                              profileActions.RequestState.StatusInfo,
                              StatusType.Running);
                  }
            }

            ///<summary>
            /// Method for ESync on Profile Strategy routing after completing ESync run from local.
            /// </summary>
            ///<param name="profileActions">SyncProfileActions</param>
            /// <exclude />
            internal static void OnAfterESyncRunCompleteFromLocal(SyncProfileActions profileActions)
            {
                  // Same started/finished bracket as the start path, with no catch.
                  try
                  {
                        SyncStatusInfoList.SaveSyncInformation(
                              profileActions,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingStarted,
                              profileActions.RequestState.StatusInfo,
                              StatusType.Running);


                        //Generate CommunicationSyncDetails
                        SyncProfile syncProfile = profileActions.ToSyncProfileInstance();
                        // A fresh details object per call; nothing is carried over from the start
                        // notification.
                        SyncSpecificDetails syncDetails = new SyncSpecificDetails
                        {
                              SyncType = ESyncType.SyncProfile
                        };

                        // Gates only the local completion handler.
                        if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                        {
                              // No commandArgs and no write-back to profileActions on this path.
                              ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromLocal(syncDetails, syncProfile, profileActions);
                        }
                        // Called on every completion regardless of the strategy list check.
                        ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromPeer(syncDetails, syncProfile, profileActions);
                  }
                  finally
                  {
                        // Written even if a completion handler throws.
                        SyncStatusInfoList.SaveSyncInformation(
                              profileActions,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingFinished,
                              profileActions.RequestState.StatusInfo,
                              StatusType.Running);
                  }
            }

            ///<summary>
            /// Method for ESync on Profile Strategy routing after completing ESync run with local error.
            /// </summary>
            ///<param name="thrownException">Exception while ESync</param>
            ///<param name="profileActions">SyncProfileActions</param>
            /// <exclude />
            internal static void OnAfterESyncRunErrorFromLocal(Exception thrownException, SyncProfileActions profileActions)
            {
                  // The incoming exception is passed to the handlers and is not rethrown here; an
                  // exception from a handler still escapes after the finally block.
                  try
                  {
                        SyncStatusInfoList.SaveSyncInformation(
                              profileActions,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingStarted,
                              profileActions.RequestState.StatusInfo,
                              StatusType.Running);


                        //Generate CommunicationSyncDetails
                        SyncProfile syncProfile = profileActions.ToSyncProfileInstance();
                        // Same bare SyncProfile details as the other two paths.
                        SyncSpecificDetails syncDetails = new SyncSpecificDetails
                        {
                              SyncType = ESyncType.SyncProfile
                        };

                        // Only the local error handler depends on this check.
                        if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                        {
                              // Both error handlers receive the same thrownException instance, the
                              // local one first.
                              ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromLocal(thrownException, syncDetails, syncProfile, profileActions);
                        }
                        // Runs for every local error, even when the strategy list check fails.
                        ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromPeer(thrownException, syncDetails, syncProfile, profileActions);
                  }
                  finally
                  {
                        // Saved after the error handlers with StatusType.Running.
                        SyncStatusInfoList.SaveSyncInformation(
                              profileActions,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingFinished,
                              profileActions.RequestState.StatusInfo,
                              StatusType.Running);
                  }
            }
      }
}
