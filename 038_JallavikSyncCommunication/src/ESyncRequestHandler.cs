/*
 * Runs one synchronization request of a given kind and makes sure it is logged and counted however
 * it ends. Each public entry point takes either profile actions or an envelope that carries a
 * profile, and follows the same steps: log start, increment the thread counter, call the EWS
 * startup check, initialize request state, normalize flags, save the parameters for debugging,
 * then hand off to a kind-specific controller or handler with the shared service. Exceptions are
 * logged and not rethrown. The finally block logs completion and decrements the counter.
 */
using System.Linq;
using System.ServiceModel;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;

namespace Jallavik.Sync.Communication
{
    using Jallavik.Cloud.Common;
    using Jallavik.Sync.Common;
    using System;
    using System.Diagnostics;
    using System.ServiceModel.Description;
    using System.Xml.Serialization;
    using Microsoft.Synchronization;
    using Microsoft.Synchronization.Files;

    /// <summary>
    /// One instance wraps one service, and every sync kind is routed through it; the handler itself
    /// keeps no state besides the service reference.
    /// </summary>
    internal class ESyncRequestHandler
    {
        /// <summary>
        /// Assigned only in the constructor and passed unchanged to every downstream controller and
        /// handler, so all sync kinds run against the same service instance.
        /// </summary>
        private SyncCommunicationScheduledService _service = null;

        internal ESyncRequestHandler(SyncCommunicationScheduledService service)
        {
            _service = service;
        }


        /// <summary>
        /// Profile sync. Any exception from the steps below is caught and logged but not rethrown,
        /// so callers cannot detect a failure from this method.
        /// </summary>
        internal void Synchronize(SyncProfileActions profileActions)
        {
            try
            {
                JallavikL4EventLogger.Write(string.Format("eSync ({0}) Started", "Regular Profile"),
                    EventLogEntryType.Information, profileActions);

                // Paired with the decrement in finally, which also runs after an exception, so a
                // failed sync still brings the counter back down.
                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                //Validate if EWS can run eSync
                EwsServiceValidator.PreventExecutionIfEWSDidNotStartUpProperly();
                // If the EWS check above throws, control jumps to the catch and this
                // initialization and the sync never run. The "Completed" entry is still written.
                profileActions.InitializeRequestState();

                // Change DB Scope property to sync database if it is set to True earlier in the ESync workflow
                FixIncorrectPropertyValues(profileActions);

                // Runs after the flag normalization, so the saved state shows the corrected
                // SyncDatabase and SyncAssetLibrary values rather than the values as received.
                DebugWriter.SaveParameterState<SyncProfileActions>("Esync.Synchronize", profileActions);

                var coreSyncController = new CoreScopeESyncController();

                // Initialize must come before Run. The service, the normalized profile and the
                // sync type are all supplied here.
                coreSyncController.Initialize(this._service, profileActions, ESyncType.ProfileSync);
                coreSyncController.Run();
            }
            catch (Exception ex)
            {
                // The full exception text, stack included, goes into the event log entry tied to
                // the same profile actions.
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Errored Out", "Regular Profile") +
                    ", Error: " + ex.ToString(), EventLogEntryType.Error, profileActions);

            }
            finally
            {
                // This is written on success and on failure alike, so a failed run produces an
                // "Errored Out" entry followed by a "Completed" entry.
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Completed", "Regular Profile"),
                    EventLogEntryType.Information, profileActions);
                JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
            }
        }

        /// <summary>
        /// Package sync. Unlike the other kinds, the envelope is replaced by an inflated version
        /// before the profile flags are normalized.
        /// </summary>
        internal void SynchronizePackage(PackageSyncEnvelope envelope)
        {
            try
            {
                JallavikL4EventLogger.Write(string.Format("eSync ({0}) Started", "Package"),
                EventLogEntryType.Information, envelope);


                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                //Validate if EWS can run eSync
                EwsServiceValidator.PreventExecutionIfEWSDidNotStartUpProperly();
                envelope.SyncProfile.InitializeRequestState();
                // InitializeRequestState above ran on the profile of the envelope as received.
                // Normalization, the debug save, the controller and the catch/finally log calls
                // all use the envelope returned here once this assignment succeeds.
                envelope = PackageInflationHelper.InflatePackage(this._service, envelope);

                // Change DB Scope property to sync database if it is set to True earlier in the ESync workflow
                FixIncorrectPropertyValues(envelope.SyncProfile);

                DebugWriter.SaveParameterState<PackageSyncEnvelope>("Esync.SynchronizePackage", envelope);

                // The controller receives the whole envelope through its constructor, and also
                // receives the envelope's profile through Initialize.
                var packageSyncController = new PackageESyncController(envelope);

                packageSyncController.Initialize(this._service, envelope.SyncProfile, ESyncType.PackageSync);
                packageSyncController.Run();
            }
            catch (Exception ex)
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Errored Out", "Package") + ", Error: " +
                    ex.ToString(), EventLogEntryType.Error, envelope);

            }
            finally
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Completed", "Package"),
                    EventLogEntryType.Information, envelope);

                JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
            }
        }

        /// <summary>
        /// Content sync has the same flow as the other kinds, but hands off to a request handler
        /// instead of a controller with Initialize/Run.
        /// </summary>
        internal void SynchronizeContent(ContentSyncEnvelope envelope)
        {
            try
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Started", "Content"),
                    EventLogEntryType.Information, envelope);

                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                //Validate if EWS can run eSync
                EwsServiceValidator.PreventExecutionIfEWSDidNotStartUpProperly();

                envelope.SyncProfile.InitializeRequestState();

                // Change DB Scope property to sync database if it is set to True earlier in the ESync workflow
                FixIncorrectPropertyValues(envelope.SyncProfile);

                DebugWriter.SaveParameterState<ContentSyncEnvelope>("Esync.SynchronizeContent", envelope);

                // A new handler is created for each request. The envelope and the service are
                // passed on every call rather than stored.
                var contentSync = new ContentSyncRequestHandler();
                contentSync.SynchronizeContent(envelope, this._service);
            }
            catch (Exception ex)
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Errored Out", "Content") + ", Error: " +
                    ex.ToString(), EventLogEntryType.Error, envelope);

            }
            finally
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Completed", "Content"),
                    EventLogEntryType.Information, envelope);
                JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
            }
        }

        /// <summary>
        /// Folder sync follows the content flow: same logging, counting and normalization, then
        /// delegation to a per-request folder handler.
        /// </summary>
        internal void SynchronizeFolder(FolderSyncEnvelope envelope)
        {
            try
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Started", "Folder"),
                    EventLogEntryType.Information, envelope);

                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                //Validate if EWS can run eSync
                EwsServiceValidator.PreventExecutionIfEWSDidNotStartUpProperly();

                envelope.SyncProfile.InitializeRequestState();

                // Change DB Scope property to sync database if it is set to True earlier in the ESync workflow
                FixIncorrectPropertyValues(envelope.SyncProfile);

                DebugWriter.SaveParameterState<FolderSyncEnvelope>("Esync.SynchronizeFolder", envelope);

                // Receives the envelope whose profile was already initialized and normalized
                // above.
                FolderSyncRequestHandler folderSync = new FolderSyncRequestHandler();
                folderSync.SynchronizeFolder(envelope, this._service);
            }
            catch (Exception ex)
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Errored Out", "Folder") + ", Error: " +
                    ex.ToString(), EventLogEntryType.Error, envelope);
            }
            finally
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Completed", "Folder"),
                    EventLogEntryType.Information, envelope);
                JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
            }
        }

        /// <summary>
        /// Template-file sync follows the same pattern, and its log entries are labelled "Template
        /// Files".
        /// </summary>
        internal void SynchronizeTemplateFiles(TemplateFileSyncEnvelope envelope)
        {
            try
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Started", "Template Files"),
                    EventLogEntryType.Information, envelope);

                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                //Validate if EWS can run eSync
                EwsServiceValidator.PreventExecutionIfEWSDidNotStartUpProperly();

                envelope.SyncProfile.InitializeRequestState();

                // Change DB Scope property to sync database if it is set to True earlier in the ESync workflow
                FixIncorrectPropertyValues(envelope.SyncProfile);

                DebugWriter.SaveParameterState<TemplateFileSyncEnvelope>("Esync.SynchronizeTemplateFiles",
                    envelope);

                // A new handler is created for each request and given the normalized envelope and
                // the shared service.
                var templateSync = new TemplateFileSyncRequestHandler();
                templateSync.SynchronizeTemplateFiles(envelope, this._service);
            }
            catch (Exception ex)
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Errored Out", "Template Files") +
                    ", Error: " + ex.ToString(), EventLogEntryType.Error, envelope);

            }
            finally
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Completed", "Template Files"),
                    EventLogEntryType.Information, envelope);
                JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
            }
        }
        /// <summary>
        /// Multisite sync. The parameters object is passed straight to FixIncorrectPropertyValues,
        /// which takes SyncProfileActions, so it must be assignable to that type.
        /// </summary>
        internal void SynchronizeMultiSite(MultiSiteSyncParameters profileActions)
        {
            try
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Started", "Multisite"),
                    EventLogEntryType.Information, profileActions);

                JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();

                //Validate if EWS can run eSync
                EwsServiceValidator.PreventExecutionIfEWSDidNotStartUpProperly();

                profileActions.InitializeRequestState();

                // Change DB Scope property to sync database if it is set to True earlier in the ESync workflow
                FixIncorrectPropertyValues(profileActions);

                DebugWriter.SaveParameterState<MultiSiteSyncParameters>("Esync.SynchronizeMultiSite",
                    profileActions);

                // Gets the same parameters object that was initialized and normalized above.
                MultiSiteSyncRequestHandler multisitehandler = new MultiSiteSyncRequestHandler();
                multisitehandler.SynchronizeMultiSite(profileActions, this._service);
            }
            catch (Exception ex)
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Errored Out", "Multisite") + ", Error: " +
                    ex.ToString(), EventLogEntryType.Error, profileActions);

            }
            finally
            {
                JallavikL4EventLogger.Write(
                    string.Format("eSync ({0}) Completed", "Multisite"),
                    EventLogEntryType.Information, profileActions);

                JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
            }
        }

        /// <summary>
        /// Mutates the profile in place. Every entry point calls it after InitializeRequestState
        /// and before the debug save and the hand-off. SyncDatabase is only ever switched on here,
        /// never off.
        /// </summary>
        private static void FixIncorrectPropertyValues(SyncProfileActions profileActions)
        {
            // Change DB Scope property to sync database if it is set to True earlier in the ESync workflow
            if (!profileActions.SyncDatabase)
            {
                // If no intent is set, SyncDatabase is left as it was.
                var syncIntent = profileActions.SyncIntent;
                if (syncIntent.HasValue)
                {
                    // Under SourceWins the database flag is left unchanged. Otherwise the check
                    // also needs Safe.List to return true for DBScope.
                    if (profileActions.SyncIntent.Value != ESyncIntent.SourceWins &&
                        Safe.List(profileActions.DBScope))
                    {
                        // True when at least one scope is not None. Example: DBScope [None, X]
                        // gives a count of 1, so the flag becomes true. DBScope [None] gives 0, so
                        // it stays false.
                        profileActions.SyncDatabase =
                            profileActions.DBScope
                                          .Where(p => p != SyncDBScope.None)
                                          .Count() > 0;
                    }
                }
            }

            // Always recomputed, overwriting any incoming value. Example: SyncAssets false and
            // SyncPrivateAssets true gives true. Both false gives false, even if SyncAssetLibrary
            // was true on input.
            profileActions.SyncAssetLibrary = profileActions.SyncAssets || profileActions.SyncPrivateAssets;
        }
    }
}
