/*
 * Routes the start, complete and error notifications of a template-file eSync to
 * ESyncNotificationStrategyLocalHandler. Each method brackets its work with processing-started and
 * processing-finished statuses on the envelope's profile, the second in a finally block so it is
 * saved even when a handler throws. It builds a SyncProfile from the envelope's profile and a
 * SyncSpecificDetails of type SyncTemplateFile that carries the envelope's template-file
 * identifiers. It calls the FromLocal handler only when Safe.List accepts the strategy list, and
 * it always calls the FromPeer handler. Only the start path copies the handler-modified details
 * and profile back into the envelope.
 */
using Jallavik.Cms.Extensibility;
using Jallavik.FileSync.Common;
using System.Collections.Generic;
using Jallavik.Cms.CoreService;
using ESyncType = Jallavik.Cms.CoreService.ESyncType;
using Jallavik.Sync.Framework;

namespace Jallavik.Sync.Communication
{
      ///<summary>
      /// Class for ESync on TemplateFile Strategy Routing.
      /// </summary>
      /// <exclude />
      internal static class TemplateFileESyncStrategyRouter
      {
            ///<summary>
            /// Method for ESync on TemplateFile Strategy routing after starting ESync run from local.
            /// </summary>
            ///<param name="envelope">TemplateFileSyncEnvelope</param>
            ///<param name="commandArgs">List of SyncCommandEventArgs</param>
            /// <exclude />
            internal static void OnAfterESyncRunStartFromLocal(TemplateFileSyncEnvelope envelope, List<SyncCommandEventArgs> commandArgs)
            {
                  // The try/finally guarantees the finished status without catching anything;
                  // handler exceptions reach the caller.
                  try
                  {
                        // Saved first, so the finished entry in the finally block always follows a
                        // started entry.
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingStarted,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);

                        //Generate CommunicationSyncDetails
                        SyncProfile syncProfile = envelope.SyncProfile.ToSyncProfileInstance();
                        // Unlike the package router, the items are set after construction, from
                        // identifiers the envelope creates on each call.
                        SyncSpecificDetails syncDetails = new SyncSpecificDetails
                        {
                              SyncType = ESyncType.SyncTemplateFile
                        };
                        // Built fresh for each notification; the start, complete and error paths
                        // each create their own list.
                        syncDetails.SyncedTemplateFiles = envelope.CreateTemplateFileIdentifiers();
                        // When Safe.List rejects StrategyList, the local handler and both
                        // write-backs are skipped, but the peer call still runs.
                        if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                        {
                              // commandArgs belongs to the caller and is passed through unchanged
                              // by this router.
                              ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromLocal(syncDetails, syncProfile, commandArgs, envelope.SyncProfile);
                              // Details go back into the envelope before the profile goes back
                              // into its SyncProfile; both happen only after the local handler
                              // returns.
                              envelope.UpdateState(syncDetails);
                              envelope.SyncProfile.UpdateState(syncProfile);
                        }
                        // Sees the details after any local changes; whatever it changes is not
                        // written back to the envelope here.
                        ESyncNotificationStrategyLocalHandler.OnAfterESyncRunStartFromPeer(syncDetails, syncProfile, commandArgs, envelope.SyncProfile);
                  }
                  finally
                  {
                        // Runs on success and failure alike, with the status type left at Running.
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingFinished,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);
                  }
            }

            ///<summary>
            /// Method for ESync on TemplateFile Strategy routing after completing ESync run from local.
            /// </summary>
            ///<param name="envelope">TemplateFileSyncEnvelope</param>
            /// <exclude />
            internal static void OnAfterESyncRunCompleteFromLocal(TemplateFileSyncEnvelope envelope)
            {
                  // Same bracket as the start path, with no catch.
                  try
                  {
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingStarted,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);

                        //Generate CommunicationSyncDetails
                        SyncProfile syncProfile = envelope.SyncProfile.ToSyncProfileInstance();
                        // Rebuilt for this call instead of reusing the details from the start
                        // notification.
                        SyncSpecificDetails syncDetails = new SyncSpecificDetails
                        {
                              SyncType = ESyncType.SyncTemplateFile
                        };
                        // Identifiers are recreated from the envelope, so they reflect its state
                        // at completion time.
                        syncDetails.SyncedTemplateFiles = envelope.CreateTemplateFileIdentifiers();
                        // Gates only the local completion handler.
                        if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                        {
                              // No commandArgs and no write-back on this path.
                              ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromLocal(syncDetails, syncProfile, envelope.SyncProfile);
                        }
                        // Called on every completion regardless of the strategy check.
                        ESyncNotificationStrategyLocalHandler.OnAfterESyncRunCompleteFromPeer(syncDetails, syncProfile, envelope.SyncProfile);
                  }
                  finally
                  {
                        // Written even if a completion handler throws.
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingFinished,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);
                  }
            }

            ///<summary>
            /// Method for ESync on TemplateFile Strategy routing after completing ESync run with local error.
            /// </summary>
            ///<param name="thrownException">Exception while ESync</param>
            ///<param name="envelope">TemplateFileSyncEnvelope</param>
            /// <exclude />
            internal static void OnAfterESyncRunErrorFromLocal(System.Exception thrownException, TemplateFileSyncEnvelope envelope)
            {
                  // The incoming exception is only handed to the handlers; an exception raised by
                  // a handler escapes after the finally block.
                  try
                  {
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingStarted,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);

                        //Generate CommunicationSyncDetails
                        SyncProfile syncProfile = envelope.SyncProfile.ToSyncProfileInstance();
                        // Same template-file details as the success paths, so error handlers see
                        // which files were involved.
                        SyncSpecificDetails syncDetails = new SyncSpecificDetails
                        {
                              SyncType = ESyncType.SyncTemplateFile
                        };
                        // Built from the envelope at error time.
                        syncDetails.SyncedTemplateFiles = envelope.CreateTemplateFileIdentifiers();
                        // Only the local error handler depends on this check.
                        if (Safe.List(ESyncNotificationStrategyLocalHandler.StrategyList))
                        {
                              // Both error handlers receive the same thrownException instance, the
                              // local one first.
                              ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromLocal(thrownException, syncDetails, syncProfile, envelope.SyncProfile);
                        }
                        // Runs for every local error, even when the strategy list check fails.
                        ESyncNotificationStrategyLocalHandler.OnAfterESyncRunErrorFromPeer(thrownException, syncDetails, syncProfile, envelope.SyncProfile);
                  }
                  finally
                  {
                        // Saved after the error handlers with StatusType.Running.
                        SyncStatusInfoList.SaveSyncInformation(
                              envelope.SyncProfile,
                              SyncStatusCode.OnAfterESyncRunStartFromLocalEventProcessingFinished,
                              envelope.SyncProfile.RequestState.StatusInfo,
                              StatusType.Running);
                  }
            }
      }
}
