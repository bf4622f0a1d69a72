/*
 * Finds eSync runs recorded as running whose threads have died and cleans up after each one. For
 * each dead run it records an error carrying a fixed user message and runs the cleanup routine
 * that matches its sync type. TimedCleanUpOfDeadESyncThreads is the entry point. It and the
 * private cleanup pass each guard against re-entry with their own static flag, and the pass also
 * takes a lock, so overlapping calls return at once instead of cleaning twice. Failures are
 * written to the console and never escape to the caller.
 */
namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;

    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Framework;
    using Jallavik.WindowsServices.Common;

    /// <summary>
    /// This class is used to cleanup any esync threads that died in the WCF.
    /// </summary>
    public static class UnhandledSyncThreadDeathHandler
    {
        #region Fields

        /// <summary>
        /// Passed into every WCFESyncRequestThreadDiedException and abnormal-termination call, so
        /// users of any sync type see this same text.
        /// </summary>
        private const string USER_MESSAGE = "The esync thread died (possibly due to scarcity of system resources) and had to be cleaned up. Please try again later.";

        /// <summary>
        /// Set only while a cleanup pass holds _checkSyncLock. A second caller sees it and returns
        /// without waiting on the lock.
        /// </summary>
        private static bool _checking = false;

        private static object _checkSyncLock = new object();

        /// <summary>
        /// Flag to indicate whether the timer callback function is running.
        /// </summary>
        private static bool _timerElapsing = false;

        private static int _timerInterval = 5;

        #endregion

        #region Methods

        /// <summary>
        /// This method is used to determine if UnhandledSyncThreadDeathHandler has started cleaning up dead eSyncs.
        /// </summary>
        public static bool CleaningUpDeadESyncThreads()
        {
            // Reports the timer-entry flag, which is true only while
            // TimedCleanUpOfDeadESyncThreads is inside its try block.
            return _timerElapsing;
        }

        /// <summary>
        /// This method is used to determine if UnhandledSyncThreadDeathHandler has anything to cleanup.
        /// </summary>
        public static bool HaveAnythingToCleanUp()
        {
            // Queries the dead runs afresh on each call. The returned value is whatever Safe.List
            // gives for that list.
            List<UniqueESyncIdentifier> deadESyncIdentifiers = ServiceSyncStatus.FindDeadESyncsInCurrentlyRunningESyncIdentifiers();
            return Safe.List(deadESyncIdentifiers);
        }

        /// <summary>
        /// This method is used to check the deadlocked esync threads after a specified interval.
        /// </summary>
        public static void TimedCleanUpOfDeadESyncThreads()
        {
            // An overlapping call returns at once, so at most one timed cleanup runs its body at a
            // time through this path.
            if (_timerElapsing)
            {
                return;
            }

            DebugWriter.MarkMethodEntry("info", 3);

            try
            {
                _timerElapsing = true;
                CleanUpDeadESyncThreads();
            }
            catch (Exception exception)
            {
                ConsoleWriter.WriteLine(exception);
            }
            finally
            {
                // Cleared in finally, so an exception during cleanup does not leave later timer
                // calls permanently skipped.
                _timerElapsing = false;
            }
        }

        /// <summary>
        /// This method is used to cleanup the dead eSync threads.
        /// </summary>
        private static void CleanUpDeadESyncThreads()
        {
            if (_checking)
            {
                return;
            }

            DebugWriter.MarkMethodEntry("info", 3);

            // The lock serializes passes that get past the flag check. _checking is reset in
            // finally even on the early return below.
            lock (_checkSyncLock)
            {
                _checking = true;

                try
                {
                    // Null and empty results are treated alike, and nothing is logged to the
                    // warning console in that case.
                    List<UniqueESyncIdentifier> deadESyncIdentifiers = ServiceSyncStatus.FindDeadESyncsInCurrentlyRunningESyncIdentifiers();

                    if (deadESyncIdentifiers == null || deadESyncIdentifiers.Count == 0)
                    {
                        DebugWriter.WriteLine("info", "Skipping as there are NO dead esync threads.", 3);
                        return;
                    }

                    const string divider = "*******************************************";
                    var warningCategory = WriterCategories.Join(new string[] { "esync", "warning" });
                    ConsoleWriter.WriteLine(warningCategory, divider);
                    ConsoleWriter.WriteLine(warningCategory, $"{deadESyncIdentifiers.Count} dead esync threads found.");

                    //Process each dead esync thread
                    for (var index = 0; index < deadESyncIdentifiers.Count; index++)
                    {
                        CleanUpDeadESyncThread(deadESyncIdentifiers[index]);
                    }

                    ConsoleWriter.WriteLine(warningCategory, $"Cleaned up {deadESyncIdentifiers.Count} dead esync threads.");
                    ConsoleWriter.WriteLine(warningCategory, divider);
                }
                catch (Exception exception)
                {
                    ConsoleWriter.WriteLine(exception);
                }
                finally
                {
                    _checking = false;
                }
            }
        }

        /// <summary>
        /// Cleans up one dead run according to the method it invoked. Any exception is written to
        /// the console and swallowed.
        /// </summary>
        private static void CleanUpDeadESyncThread(UniqueESyncIdentifier identifier)
        {
            DebugWriter.MarkMethodEntry("info");

            // Thread state is logged only when a handle is still attached, purely as a diagnostic
            // before cleanup.
            if (identifier.GetSyncThreadHandle() != null)
            {
                var warningCategory = WriterCategories.Join(new string[] { "esync", "warning" });
                ConsoleWriter.WriteLine(warningCategory, "SyncThreadHandle is NOT NULL");
                ConsoleWriter.WriteLine(warningCategory, $"Thread IsAlive is {identifier.GetSyncThreadHandle().IsAlive}");
                ConsoleWriter.WriteLine(warningCategory, $"ThreadState is {identifier.GetSyncThreadHandle().ThreadState}");
            }

            try
            {
                switch (identifier.MethodInvoked)
                {
                    // Content sync cleanup also receives the identifier's FoldersToSync. Folder
                    // and multi-site cleanup take only the profile and flags.
                    case ESyncType.ContentSync:

                        var contentSyncRequestHandler = new ContentSyncRequestHandler();
                        contentSyncRequestHandler.HandleError(identifier.Profile, new ContentSyncProcessManager(), new WCFESyncRequestThreadDiedException(USER_MESSAGE));
                        contentSyncRequestHandler.Cleanup(identifier.Profile, false, true, true, identifier.FoldersToSync);
                        break;
                    case ESyncType.CoreSync:
                        HandleBaseSyncCleanup(identifier);
                        break;
                    case ESyncType.TemplateSync:
                        HandleTemplateSyncCleanup(identifier);
                        break;
                    case ESyncType.FolderSync:
                        var folderSyncRequestHandler = new FolderSyncRequestHandler();
                        folderSyncRequestHandler.HandleError(identifier.Profile, new FolderSyncProcessManager(), new WCFESyncRequestThreadDiedException(USER_MESSAGE));
                        folderSyncRequestHandler.Cleanup(identifier.Profile, false, true, true);
                        break;
                    case ESyncType.MultiSiteSync:
                        var multiSiteSyncRequestHandler = new MultiSiteSyncRequestHandler();
                        multiSiteSyncRequestHandler.HandleError(identifier.Profile, false, new WCFESyncRequestThreadDiedException(USER_MESSAGE));
                        multiSiteSyncRequestHandler.Cleanup(identifier.Profile, false, true, true);
                        break;
                    // Core data sync shares the core sync cleanup. A sync type with no case here
                    // gets no cleanup and no log line.
                    case ESyncType.CoreDataSync:
                        HandleBaseSyncCleanup(identifier);
                        break;
                }

            }
            catch (Exception exception)
            {
                ConsoleWriter.WriteLine(exception);
            }
        }

        /// <summary>
        /// Resets the controller's initial-sync flag before handling termination. Cleanup is passed
        /// ESyncType.CoreSync for both core and core data runs.
        /// </summary>
        private static void HandleBaseSyncCleanup(UniqueESyncIdentifier identifier)
        {
            var basicSyncRequest = new CoreScopeESyncController();

            basicSyncRequest.SetInitialSyncFlag(false);
            var syncProfile = identifier.Profile as SyncProfileActions;
            // Only profiles that are SyncProfileActions can be cleaned up. Other profile types
            // just log a warning.
            if (syncProfile != null)
            {
                basicSyncRequest.HandleSyncAbnormalTermination(syncProfile, USER_MESSAGE);
                basicSyncRequest.Cleanup(syncProfile, syncProfile.SyncsFiles(), true, true, ESyncType.CoreSync);
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.Join(new string[] { "esync", "warning" }), "Could not clean-up dead core esync thread.");
            }
        }

        /// <summary>
        /// Records the error first, then fetches local and remote site configuration, which the
        /// server-info cleanup needs before the final cleanup.
        /// </summary>
        private static void HandleTemplateSyncCleanup(UniqueESyncIdentifier identifier)
        {
            var templateSyncRequestHandler = new TemplateFileSyncRequestHandler();
            templateSyncRequestHandler.HandleError(identifier.Profile, new TemplateFileSyncProcessManager(), new WCFESyncRequestThreadDiedException(USER_MESSAGE));

            SiteConfigurationData remoteSiteConfigData = null;
            SiteConfigurationData localSiteConfigData = null;

            // Rewrites the profile's SiteUrl in place. "localhost" becomes this machine's host
            // name, and the schedule service path is swapped for the site communication service
            // path. For example, a URL on localhost ending in
            // SyncCommunicationScheduleService2.svc ends up on the host name with
            // SiteCommunicationService2.svc.
            identifier.Profile.SiteUrl = identifier.Profile.SiteUrl.Replace("localhost",
                        ServiceConfiguration.GetHostName());
            identifier.Profile.SiteUrl = identifier.Profile.SiteUrl.Replace("Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc",
                "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");

            var syncCommunicationScheduledService = new SyncCommunicationScheduledService();
            // The local lookup uses the rewritten SiteUrl and this machine's host name. The remote
            // lookup below uses the profile's remote URL, server name and path.
            localSiteConfigData = syncCommunicationScheduledService.GetSiteConfigurationData(
                identifier.Profile.SiteUrl,
                identifier.Profile.LocalSiteConnString,
                ServiceConfiguration.GetHostName(),
                identifier.Profile.SitePath,
                identifier.Profile.IsLoadBalancedCall);

            remoteSiteConfigData = syncCommunicationScheduledService.GetSiteConfigurationData(
                identifier.Profile.RemoteUrl,
                identifier.Profile.RemoteSiteConnString,
                identifier.Profile.RemoteServerName,
                identifier.Profile.RemoteSitePath,
                identifier.Profile.IsLoadBalancedCall);

            templateSyncRequestHandler.ServerInfoCleanup(identifier.Profile, remoteSiteConfigData, localSiteConfigData);
            templateSyncRequestHandler.Cleanup(identifier.Profile);
        }

        #endregion
    }
}
