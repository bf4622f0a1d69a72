/*
 * Routes the three post-run notifications of a package eSync (start, complete, error) to
 * ESyncNotificationStrategyLocalHandler. Each method follows the same shape. It records a
 * processing-started status on the envelope's profile and builds a SyncProfile plus a
 * SyncSpecificDetails of type SyncPackage from the envelope. It calls the FromLocal handler only
 * when Safe.List accepts the strategy list, then calls the FromPeer handler regardless. A finally
 * block records the processing-finished status even if a handler throws, while the exception still
 * reaches the caller. Only the start path copies handler changes back into the envelope and its
 * profile.
 */
using System.Collections.Generic;
using Jallavik.Cms.CoreService;
using ESyncType = Jallavik.Cms.CoreService.ESyncType;
using Jallavik.Cms.Extensibility;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;

namespace Jallavik.Sync.Communication
{
      ///<summary>
      /// Class for ESync on Package Strategy Routing.
      /// </summary>
      /// <exclude />
      internal static class PackageESyncStrategyRouter
      {
            ///<summary>
            /// Method for ESync on Package Strategy routing after starting ESync run from local.
            /// </summary>
            ///<param name="envelope">PackageSyncEnvelope</param>
            ///<param name="commandArgs">List of SyncCommandEventArgs</param>
            /// <exclude />
            internal static void OnAfterESyncRunStartFromLocal(PackageSyncEnvelope envelope, List<SyncCommandEventArgs> commandArgs)
            {
                  // The try/finally pairs the started and finished status records; nothing is
                  // caught, so a handler exception reaches the caller after the finished status is
                  // saved.
                  try
                  {
                        // Saved before any conversion, so the finished status in the finally block
                        // always has a matching started entry, even if building the instances
                        // below throws.
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingStarted,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);
                        //Generate CommunicationSyncDetails
                        SyncProfile syncProfile = envelope.SyncProfile.ToSyncProfileInstance();
                        // The handlers receive this object and syncProfile rather than the
                        // envelope, so their edits land in these instances first and reach the
                        // envelope only through the write-back below.
                        SyncSpecificDetails syncDetails = new SyncSpecificDetails
                        {
                              SyncType = ESyncType.SyncPackage,
                              SyncedPackage = envelope.ToSyncPackageInstance()
                        };

                        // When Safe.List does not accept StrategyList, both the local handler and
                        // the write-back are skipped, but the peer call after this block still
                        // runs.
                        if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                        {
                              // commandArgs is passed through unchanged by this router; the list
                              // is the caller's, so anything the handler adds or removes is
                              // visible to the caller.
                              ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromLocal(syncDetails, syncProfile, commandArgs, envelope.SyncProfile);
                              // Write-back order is the details into the envelope, then the
                              // profile instance into the envelope's profile; both run only after
                              // the local handler has finished with these objects.
                              envelope.UpdateState(syncDetails);
                              envelope.SyncProfile.UpdateState(syncProfile);
                        }
                        // Runs outside the strategy check and sees the details and profile after
                        // any local changes; nothing it changes in them is written back to the
                        // envelope by this method.
                        ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromPeer(syncDetails, syncProfile, commandArgs, envelope.SyncProfile);
                  }
                  finally
                  {
                        // Runs on success and on failure alike, and the status type stays Running
                        // in both cases.
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingFinished,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);
                  }
            }

            ///<summary>
            /// Method for ESync on Package Strategy routing after completing ESync run from local.
            /// </summary>
            ///<param name="envelope">PackageSyncEnvelope</param>
            /// <exclude />
            internal static void OnAfterESyncRunCompleteFromLocal(PackageSyncEnvelope envelope)
            {
                  // Same started/finished bracket as the start path; an exception from either
                  // handler escapes after the finished status is saved.
                  try
                  {
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingStarted,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);

                        //Generate CommunicationSyncDetails
                        SyncProfile syncProfile = envelope.SyncProfile.ToSyncProfileInstance();
                        // Rebuilt from the envelope for this call rather than reused from the
                        // start notification; the router's static methods share no state of their
                        // own.
                        SyncSpecificDetails syncDetails = new SyncSpecificDetails
                        {
                              SyncType = ESyncType.SyncPackage,
                              SyncedPackage = envelope.ToSyncPackageInstance()
                        };

                        // Gates only the local completion handler; the peer call below runs either
                        // way.
                        if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                        {
                              // Takes no commandArgs, and nothing is copied back to the envelope
                              // afterwards, unlike the start path.
                              ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromLocal(syncDetails, syncProfile, envelope.SyncProfile);
                        }
                        // Called on every completion, whether or not the strategy list passed the
                        // check.
                        ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromPeer(syncDetails, syncProfile, envelope.SyncProfile);
                  }
                  finally
                  {
                        // Saved even when a completion handler throws.
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingFinished,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);
                  }
            }

            ///<summary>
            /// Method for ESync on Package Strategy routing after completing ESync run with local error.
            /// </summary>
            ///<param name="thrownException">Exception while ESync</param>
            ///<param name="envelope">PackageSyncEnvelope</param>
            /// <exclude />
            internal static void OnAfterESyncRunErrorFromLocal(System.Exception thrownException, PackageSyncEnvelope envelope)
            {
                  // thrownException is only handed to the handlers, not rethrown or logged here; a
                  // new exception raised by a handler escapes after the finally block.
                  try
                  {
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingStarted,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);


                        //Generate CommunicationSyncDetails
                        SyncProfile syncProfile = envelope.SyncProfile.ToSyncProfileInstance();
                        // Built the same way as on the success paths, so error handlers see the
                        // same package description that the start handlers saw.
                        SyncSpecificDetails syncDetails = new SyncSpecificDetails
                        {
                              SyncType = ESyncType.SyncPackage,
                              SyncedPackage = envelope.ToSyncPackageInstance()
                        };

                        if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                        {
                              // Both error handlers receive the same thrownException instance, the
                              // local one first.
                              ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromLocal(thrownException, syncDetails, syncProfile, envelope.SyncProfile);
                        }
                        // Runs even when the strategy list check fails, so the peer side is told
                        // of every local error.
                        ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromPeer(thrownException, syncDetails, syncProfile, envelope.SyncProfile);
                  }
                  finally
                  {
                        // Recorded with StatusType.Running, the same as the success paths.
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingFinished,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);
                  }
            }
      }
}
