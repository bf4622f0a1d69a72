/*
 * Helpers that run around an eSync pass: they check whether a sync is already running here or at
 * the remote site, register and unregister a running pass, and clean up afterwards. A pass is
 * registered by MarkESyncProcessStart and removed by MarkESyncProcessEnd, which
 * HandleFullESyncCompletion calls in its finally block so removal happens even when an earlier
 * completion step throws. Completion restarts remote indexing and load-balance watchers when its
 * flags ask for it, clears IsSyncRunning on the matching record in the server info file, saves a
 * completed status, and then empties the request's status and server lists. Other helpers copy a
 * BasicSyncProfile into a SyncProfileActions, bring a server record in line with a profile, toggle
 * preview mode and build a cache key string.
 */
namespace Jallavik.Sync.Communication
{
    using System.Diagnostics.CodeAnalysis;

    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;

    using Jallavik.DbSync.Core.Enum;
    using Jallavik.FileSync.Common;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;

    /// <summary>
    /// Core sync helper methods.
    /// </summary>
    public static class CoreSyncHelper
    {
        /// <summary>
        /// Sync already in progress sync lock.
        /// </summary>
        private static object _syncAlreadyInProgressSyncLock = new object();
        /// <summary>
        /// This method checks whether sync is already in progress.
        /// </summary>
        /// <param name="profile">Sync profile.</param>
        /// <param name="type">Sync type.</param>
        /// <returns>True if sync is already running else false.</returns>
        public static bool SyncAlreadyInProgress(SyncProfileActions profile, ESyncType type)
        {
            DebugWriter.MarkMethodEntry(WriterCategories.ESync);

            // The lock makes concurrent callers in this process run the local lookup and the
            // remote call one at a time. It covers only this check, not the later start of the
            // sync.
            lock (_syncAlreadyInProgressSyncLock)
            {
                var res = ServiceSyncStatus.SyncAlreadyInProgress(profile, type);
                // A null ReturnValue counts as not running, so an empty local answer falls through
                // to the remote check.
                if (res.ReturnValue.HasValue && res.ReturnValue.Value)
                {
                    return true;
                }

                // We verify the sites we are are syncing with as well.
                res = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>("CheckSyncAlreadyInProgress", new object[] { profile, type }, ((BasicSyncProfile)profile).RemoteUrl);
                // The remote answer follows the same rule. The cast to BasicSyncProfile holds
                // because SyncProfileActions is passed where BasicSyncProfile is required
                // elsewhere in this class.
                if (res.ReturnValue.HasValue && res.ReturnValue.Value)
                {
                    return true;
                }

                // False is returned only when neither the local nor the remote side reported true.
                return false;
            }
        }

        /// <summary>
        /// PreviewMode is set only while the global SkipFileSyncChanges switch is on; otherwise the
        /// profile is left untouched.
        /// </summary>
        internal static void SetParamValueForSkipFileSyncChanges(LoadBalancerParameters parameters)
        {
            if (SyncEnumeration.SkipFileSyncChanges)
            {
                ((BasicSyncProfile)parameters.Profile).PreviewMode = true;
            }
        }

        /// <summary>
        /// This sets PreviewMode to false rather than restoring its earlier value, so while the
        /// switch is on, a profile that was already in preview mode is no longer in it after a
        /// Set/Reset pair.
        /// </summary>
        internal static void ResetParamValueForSkipFileSyncChanges(LoadBalancerParameters parameters)
        {
            if (SyncEnumeration.SkipFileSyncChanges)
            {
                ((BasicSyncProfile)parameters.Profile).PreviewMode = false;
            }
        }

        /// <summary>
        /// Same rule as the overload above, applied to the interface directly without a cast.
        /// </summary>
        internal static void SetParamValueForSkipFileSyncChanges(ISyncProfile parameters)
        {
            if (SyncEnumeration.SkipFileSyncChanges)
            {
                parameters.PreviewMode = true;
            }
        }

        /// <summary>
        /// Like the overload above, this writes false whatever the earlier value was.
        /// </summary>
        internal static void ResetParamValueForSkipFileSyncChanges(ISyncProfile parameters)
        {
            if (SyncEnumeration.SkipFileSyncChanges)
            {
                parameters.PreviewMode = false;
            }
        }

        /// <summary>
        /// ExceptionPolicy.HandleException returns whether the "Log Policy" wants a rethrow. When
        /// it does, an error status carrying the exception message is saved into statusList and the
        /// original exception is rethrown with its stack intact. When it does not, the exception is
        /// swallowed and the caller goes on as if the call had succeeded.
        /// </summary>
        internal static void SynchronizeProcessCall(Action methodCall, BasicSyncProfile profile, SyncStatusInfoList statusList)
        {
            try
            {
                methodCall.Invoke();
            }
            catch (Exception exception)
            {
                if (ExceptionPolicy.HandleException(exception, "Log Policy"))
                {
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.GeneralESyncError, statusList, StatusType.Error, string.Empty, exception.Message);

                    throw;
                }
            }
        }

        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "bool", Justification = "Pre-existing def")]
        internal static void SetJallavikScopeValue(ISyncProfile profile, [SuppressMessage("Microsoft.Design", "CA1021:AvoidOutParameters", MessageId = "0#", Justification = "pre-existing"), SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "bool", Justification = "Pre-existing def")]out bool? hasJallavikScope)
        {
            // The scope is assumed unless a DBScope list is given that lacks the Jallavik schema.
            // A null DBScope therefore gives true.
            hasJallavikScope = true;

            // An empty DBScope list also gives false, because Contains finds nothing. A list
            // holding only other scopes gives false too.
            if (profile.DBScope != null && !profile.DBScope.Contains(SyncDBScope.JallavikSchema))
            {
                hasJallavikScope = false;
            }
        }
        /// <summary>
        /// Loads the server list stored under the profile's SitePath, clears IsSyncRunning on the
        /// matching record, and writes the list back. The save runs even when no record matched.
        /// </summary>
        internal static void UpdateSyncRunning(BasicSyncProfile profile, SyncServerInfoList syncServerInfoList)
        {
            DebugWriter.WriteLine(WriterCategories.ServerInfo, "******** Executing method. ********");

            try
            {
                var localProfile = profile;
                // here we are getting the list of server that we are in list of .\site\clcache\FileSync\serverInfo.xml
                syncServerInfoList.Load(profile.SitePath);

                DebugWriter.WriteLine(WriterCategories.ServerInfo, "Going to run process of marking IsSyncRunning status in server info XML document.");

                //update the server entry to IsSyncRunning = false
                foreach (var syncServerInfo in syncServerInfoList)
                {
                    // since we are already in the list of serverInfo file so no need to verify it just make the entry for loadbalancing request False
                    if (ServerRecordMatchesWithSyncParam(localProfile, syncServerInfo))
                    {
                        syncServerInfo.IsSyncRunning = false;
                        // Only the first matching record is cleared; any later record that also
                        // matches keeps its flag.
                        break;
                    }
                }
                syncServerInfoList.Save(profile.SitePath);
            }
            catch
            {
                throw;
            }
            finally
            {
                // The finally block logs the end of the method even when Load or Save throws.
                DebugWriter.WriteLine(WriterCategories.ServerInfo, "******** Finished Executing method. ********");
            }
        }
        internal static bool ServerRecordMatchesWithSyncParam(BasicSyncProfile profile, SyncServerInfo syncServerInfo)
        {
            // The local connection string must match. The remote one must match too, unless the
            // record's RemoteConnectionInfo is the empty string, in which case the record matches
            // any remote.
            return ConnStringHelper.AreEqual(profile.LocalSiteConnString, syncServerInfo.ConnectionInfo)
                && (ConnStringHelper.AreEqual(profile.RemoteSiteConnString, syncServerInfo.RemoteConnectionInfo) || syncServerInfo.RemoteConnectionInfo == "");
        }

        /// <summary>
        /// Compare server record and update as necessary.
        /// </summary>
        /// <param name="profile">BasicSyncProfile object.</param>
        /// <param name="matchedServerInfo">SyncServerInfo object.</param>
        /// <param name="syncServerInfoList">SyncServerInfoList object.</param>
        internal static void CompareServerRecordAndUpdateAsNecessary(BasicSyncProfile profile, SyncServerInfo matchedServerInfo, SyncServerInfoList syncServerInfoList)
        {
            // A null argument makes the method return silently, with nothing compared or saved.
            if (matchedServerInfo == null || profile == null || syncServerInfoList == null)
            {
                return;
            }

            bool isUpdateAsNecessary = false;

            // Each field that differs is overwritten from the profile and marks the list for
            // saving. The site URL is stored in the form returned by GetSiteCommServiceUrl.
            if (profile.SiteUrl != matchedServerInfo.ServerUrl)
            {
                matchedServerInfo.ServerUrl = ServerUrlParser.GetSiteCommServiceUrl(profile.SiteUrl);
                DebugWriter.WriteLine(WriterCategories.ServerInfo, string.Format(" was updated to '{0}'.", matchedServerInfo.ServerUrl));
                isUpdateAsNecessary = true;
            }
            if (profile.LocalSiteConnString != matchedServerInfo.ConnectionInfo)
            {
                matchedServerInfo.ConnectionInfo = profile.LocalSiteConnString;
                // Connection strings are logged through ConnStringParser.GetSecureString, while
                // paths and URLs are logged as they are.
                DebugWriter.WriteLine(WriterCategories.ServerInfo, string.Format(" was updated to '{0}'.", ConnStringParser.GetSecureString(matchedServerInfo.ConnectionInfo)));
                isUpdateAsNecessary = true;
            }
            if (profile.SitePath != matchedServerInfo.SitePath)
            {
                matchedServerInfo.SitePath = profile.SitePath;
                DebugWriter.WriteLine(WriterCategories.ServerInfo, string.Format(" was updated to '{0}'.", (string)matchedServerInfo.SitePath));
                isUpdateAsNecessary = true;
            }
            if (profile.RemoteSiteConnString != matchedServerInfo.RemoteConnectionInfo)
            {
                matchedServerInfo.RemoteConnectionInfo = profile.RemoteSiteConnString;
                DebugWriter.WriteLine(WriterCategories.ServerInfo, string.Format(" was updated to '{0}'.", ConnStringParser.GetSecureString(matchedServerInfo.RemoteConnectionInfo)));
                isUpdateAsNecessary = true;
            }
            if (profile.RemoteSitePath != matchedServerInfo.RemoteSiteAddress)
            {
                matchedServerInfo.RemoteSiteAddress = profile.RemoteSitePath;
                DebugWriter.WriteLine(WriterCategories.ServerInfo, string.Format("RemoteSiteAddress was updated to '{0}'.", (string)matchedServerInfo.RemoteSiteAddress));
                isUpdateAsNecessary = true;
            }
            // One Save writes all changed fields together. Nothing is written when all five fields
            // already agree.
            if (isUpdateAsNecessary)
            {
                syncServerInfoList.Save(profile.SitePath);
            }
            else
            {
                DebugWriter.WriteLine(WriterCategories.ServerInfo, "No changed found between profile and serverInfo.");
            }
        }

        /// <summary>
        /// Helper method to convert direction enum in file sync profile to enable use with DbSync.
        /// </summary>
        /// <param name="direction">actual direction.</param>
        /// <returns>corresponding direction for DbSync enum.</returns>
        internal static Direction DbDirection(SyncDirection direction)
        {
            // Any value other than the two one-way directions, including an undefined enum value,
            // maps to Bidirectional.
            switch (direction)
            {
                case SyncDirection.UploadOnly:
                    return Direction.UploadOnly;
                case SyncDirection.DownloadOnly:
                    return Direction.DownloadOnly;
                default:
                    return Direction.Bidirectional;
            }
        }

        /// <summary>
        /// Method which converts the syncProfile into syncProfileActions
        /// </summary>
        /// <param name="profile">BasicSyncProfile instance</param>
        /// <returns>Returns Sync Profile Actions.</returns>
        /// <exception cref="System.ArgumentNullException">The connection parameter is null.</exception>
        internal static SyncProfileActions CreateAndConfigureSyncProfileActions(BasicSyncProfile profile)
        {
            DebugWriter.WriteLine(WriterCategories.ESync, "Executing CreateAndConfigureSyncProfileActions() method.");

            try
            {
                // Only the properties listed here are copied. In RemoteUrl and SiteUrl, the
                // FileSyncService2.svc segment is swapped for the communication and load-balance
                // service endpoints; a URL without that segment passes through unchanged, and a
                // null URL throws NullReferenceException at the Replace call. The asset, work-area
                // and upload flags are fixed to false whatever the profile says, and SyncStartTime
                // is the UTC time at which the copy is made.
                SyncProfileActions syncProfileActions = new SyncProfileActions
                {
                    AssetLibraryPath = profile.AssetLibraryPath,
                    AssetsPath = profile.AssetsPath,
                    ConflictResolutionPolicy = profile.ConflictResolutionPolicy,
                    IsLoadBalancedCall = profile.IsLoadBalancedCall,
                    IsRemoteSite = profile.IsRemoteSite,
                    IsRemoteSiteLoadBalanced = profile.IsRemoteSiteLoadBalanced,
                    IsSiteLoadBalanced = profile.IsSiteLoadBalanced,
                    LocalSiteConnString = profile.LocalSiteConnString,
                    PrivateAssetsPath = profile.PrivateAssetsPath,
                    PrivateCatalog = profile.PrivateCatalog,
                    PublishCatalog = profile.PublishCatalog,
                    Recursive = profile.Recursive,
                    RemoteServerName = profile.RemoteServerName,
                    RemoteAssetLibraryPath = profile.RemoteAssetLibraryPath,
                    RemoteAssetsPath = profile.RemoteAssetsPath,
                    RemotePrivateAssetsPath = profile.RemotePrivateAssetsPath,
                    RemotePrivateCatalog = profile.RemotePrivateCatalog,
                    RemotePublishCatalog = profile.RemotePublishCatalog,
                    RemoteSiteConnString = profile.RemoteSiteConnString,
                    RemoteSitePath = profile.RemoteSitePath,
                    RemoteUploadedFilesPath = profile.RemoteUploadedFilesPath,
                    RemoteUploadedImagesPath = profile.RemoteUploadedImagesPath,
                    RemoteUrl = profile.RemoteUrl.Replace("Jallavik.Sync.SyncServices/FileSyncService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc"), // Code to handle RemoteSiteOptimization and LoadBalancing
                    RemoteWorkareaPath = profile.RemoteWorkareaPath,
                    ScopeFilter = profile.ScopeFilter,
                    SitePath = profile.SitePath,
                    SiteUrl = profile.SiteUrl.Replace("Jallavik.Sync.SyncServices/FileSyncService2.svc", "Jallavik.Sync.Communication/SyncLoadBalanceService2.svc"), // Code to handle RemoteSiteOptimization and LoadBalancing
                    SyncAssets = false, // We will use indexing to sync. 
                    SyncDatabase = false, // DB Sync is supported now.
                    SyncDirection = profile.SyncDirection,
                    SyncID = profile.SyncID,
                    SyncPrivateAssets = false, // We will use indexing to sync
                    SyncStartTime = DateTime.UtcNow,
                    SyncTemplates = true, // We are passing the value for backward compatibility as this parameter is not used anywhere in code.
                    SyncUploadedFiles = false, // We will use indexing to sync
                    SyncUploadedImages = false, // We will use indexing to sync
                    SyncWorkArea = false, // We will use indexing to sync
                    UploadedFilesPath = profile.UploadedFilesPath,
                    UploadedImagesPath = profile.UploadedImagesPath,
                    WorkareaPath = profile.WorkareaPath,
                    WebSitePath = profile.WebSitePath,
                    RemoteWebSitePath = profile.RemoteWebSitePath,
                };

                return syncProfileActions;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Create unique key for given request.
        /// </summary>
        /// <param name="serverUrl">Server URL.</param>
        /// <param name="siteAddress">Site address.</param>
        /// <param name="sitePath">Site path.</param>
        /// <param name="syncId">Sync ID.</param>
        /// <returns>Unique key which can be helpful in concurrent calls.</returns>
        internal static string GetCurrentSyncStatusUniqueKey(string serverUrl, string siteAddress, string sitePath, string syncId)
        {
            // Parts that are null or empty are skipped, and values are appended without escaping.
            // For example, serverUrl "srv", siteAddress null, sitePath "p" and syncId "7" give
            // "GetCurrentSyncStatus?serverUrl=srv&sitePath=p&syncId=7". With an empty serverUrl
            // the key reads "GetCurrentSyncStatus?&siteAddress=...".
            StringBuilder sb = new StringBuilder();

            sb.Append("GetCurrentSyncStatus?");
            if (!string.IsNullOrEmpty(serverUrl))
                sb.Append(string.Format("serverUrl={0}", serverUrl));

            if (!string.IsNullOrEmpty(siteAddress))
                sb.Append(string.Format("&siteAddress={0}", siteAddress));

            if (!string.IsNullOrEmpty(sitePath))
                sb.Append(string.Format("&sitePath={0}", sitePath));

            if (!string.IsNullOrEmpty(syncId))
                sb.Append(string.Format("&syncId={0}", syncId));

            return sb.ToString();
        }

        /// <summary>
        /// Registers the profile and type with ServiceSyncStatus; each call needs a matching
        /// MarkESyncProcessEnd so the identifier does not stay registered.
        /// </summary>
        internal static void MarkESyncProcessStart(ESyncType type, SyncProfileActions profile)
        {
            DebugWriter.WriteLine(WriterCategories.ESync, string.Format("****************** eSync process ({0}) started. ******************", type));
            ServiceSyncStatus.AddToCurrentlyRunningESyncIdentifiers(profile, type);
        }

        internal static void MarkESyncProcessEnd(ESyncType type, SyncProfileActions profile)
        {
            // The identifier is removed before the completion line is logged.
            ServiceSyncStatus.RemoveFromCurrentlyRunningESyncIdentifiers(profile, type);
            DebugWriter.WriteLine(WriterCategories.ESync, string.Format("****************** eSync process ({0}) completed. ******************", type));
        }

        internal static void HandleFullESyncCompletion<T>(T profile, bool syncsFiles, bool pauseContinueIndexingExecuted, bool enableLoadBalanceWatchersExecuted, ESyncType type, List<FolderToSync> foldersSynced = null)
            where T : SyncProfileActions
        {
            try
            {
                // The order matters: load balancing is restarted first, then the basic completion
                // reads RequestState.ServerInfo and StatusInfo, and only after that are both lists
                // cleared. If either of the first two steps throws, the lists are not cleared, but
                // the finally block still ends the pass.
                StartLoadBalancerOnESyncCompletion(profile, syncsFiles, pauseContinueIndexingExecuted, enableLoadBalanceWatchersExecuted, foldersSynced);

                HandleBasicESyncCompletion(profile);

                // Each clear is wrapped on its own, so a failure clearing StatusInfo does not stop
                // ServerInfo from being cleared.
                MethodCallHelpers.CallWithExceptionsSupressed(() =>
                {
                    profile.RequestState.StatusInfo.Clear();
                });

                MethodCallHelpers.CallWithExceptionsSupressed(() =>
                {
                    profile.RequestState.ServerInfo.Clear();
                });
            }
            finally
            {
                MarkESyncProcessEnd(type, profile);
            }
        }

        internal static void HandleBasicESyncCompletion<T>(T profile)
            where T : BasicSyncProfile
        {
            // Both steps go through SynchronizeProcessCall. If the first one fails and the policy
            // rethrows, the completed status is never saved; if the policy swallows the error, the
            // second step still runs.
            SynchronizeProcessCall(
                () => { UpdateSyncRunning(profile, profile.RequestState.ServerInfo); },
                profile,
                profile.RequestState.StatusInfo);

            SynchronizeProcessCall(
                () => { SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SetSyncAsCompleted, profile.RequestState.StatusInfo, StatusType.Success, string.Empty, string.Empty); },
                profile,
                profile.RequestState.StatusInfo);
        }

        internal static void StartLoadBalancerOnESyncCompletion<T>(T profile, bool syncsFiles, bool pauseContinueIndexingExecuted, bool enableLoadBalanceWatchersExecuted, List<FolderToSync> foldersSynced)
            where T : SyncProfileActions
        {
            //// update loadbalancing for bidirectional as well
            if (syncsFiles && profile.AllowFileLoadBalancingOnRemoteServersDuringESync())
            {
                // Nothing happens unless the pass synced files and the profile allows remote load
                // balancing. Each restart step below runs only when its own flag is true, and
                // every failure inside those steps is suppressed so that completion continues.
                if (pauseContinueIndexingExecuted)
                {
                    // enable indexing on remote site
                    MethodCallHelpers.CallWithExceptionsSupressed(() =>
                    {
                        // Sends the enable command to the remote URL and server, with a
                        // load-balancing profile built from foldersSynced, which may be null.
                        LoadBalancerController.SendCommand(profile.RemoteUrl, profile.RemoteServerName, true, profile.GetLoadBalancingProfile(foldersSynced));
                    });

                    DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.ESync, WriterCategories.LoadBalance), "Started Indexing");
                }

                // start load balancing timers
                if (enableLoadBalanceWatchersExecuted)
                {
                    MethodCallHelpers.CallWithExceptionsSupressed(() =>
                    {
                        // Turns load balancing back on across all servers that balance toward the
                        // remote server, for the folders that were synced.
                        LoadBalancerController.EnableOrDisableLBOnAllServersLBToRemoteServer(profile, true, foldersSynced);
                    });

                    DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.ESync, WriterCategories.LoadBalance), "Started load balance file watchers");
                }
            }
        }
    }
}
