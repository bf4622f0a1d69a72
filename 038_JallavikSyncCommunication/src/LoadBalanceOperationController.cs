/*
 * Serialises requests from load-balancer clients to stop (disable) or resume (enable) load
 * balancing, and records which clients have stopped it and for which profiles.
 * EnableOrDisableLoadBalancing takes a static lock and lets LoadBalancingLockManager hold back
 * conflicting disable calls. It refuses a disable when the same folders are being synced locally,
 * and otherwise starts or stops the balancer and updates the per-client stop lookup. For profiles
 * from a remote load balancer, that update also registers or unregisters the profile's folders and
 * files, which FileCanBeIgnoredByFileWatcher then looks up. Two static values expose the client in
 * progress and a stop-everything flag, and the lock manager reads both while deciding whether to
 * wait.
 */
using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Sync.Communication
{
    internal static class LoadBalanceOperationController
    {
        #region Private Variables and Fields
        /// <summary>
        /// Set by a disable with no profile and cleared by an enable with no profile; while it is
        /// true, LoadBalancingLockManager makes other disable calls wait.
        /// </summary>
        private static bool _allLoadBalancingAlreadyStoppedForSomeClient = false;
        /// <summary>
        /// Name of the client whose request is inside the locked section; it is empty when none is,
        /// because the finally block resets it.
        /// </summary>
        private static string _clientWithinSetLibraryLoadBalancing = "";
        /// <summary>
        /// Held for the whole of EnableOrDisableLoadBalancing, so only one enable or disable
        /// request runs at a time.
        /// </summary>
        private static object _setLibraryLoadBalancingSyncLock = new object();

        #endregion

        #region Private Static Methods, FilesToBeIgnoredByFileWatchersList, AddToFilesToBeIgnoredByFileWatchersList, - RemoveFromFilesToBeIgnoredByFileWatchersList

        /// <summary>
        /// Tells file watchers whether a change can be left out of the load-balancing queue because
        /// another load-balancing server is sending it; null or empty names count as ignorable. The
        /// lookup runs under the shared list's lock, so it does not interleave with the add and
        /// remove helpers below.
        /// </summary>
        internal static bool FileCanBeIgnoredByFileWatcher(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
                return true;

            bool returnValue;

            lock (LoadBalancerVariables.FilesOrFoldersGoingToBeSentByLBClientSyncLock)
            {
                returnValue = LoadBalancerVariables.FilesOrFoldersGoingToBeSentByLBClientContainsFile(fileName);
                if (returnValue)
                    DebugWriter.WriteLine(WriterCategories.loadbalance, string.Format("File '{0}' was sent by another LB server. It can be skipped from the LB queue.", fileName), 3);
            }

            return returnValue;
        }

        private static void AddToFilesToBeIgnoredByFileWatchersList(LoadBalancingProfile profile)
        {
            // Only profiles from a remote load balancer carry files to register; other profiles
            // leave the list unchanged.
            if (!profile.IsFromRemoteLoadBalancer())
                return;

            // The one-argument overload is called with the sending server's name before the
            // profile's folders and files are added under that server; paths and server names are
            // lowercased so that stored entries share one case.
            LoadBalancerVariables.RemoveFromFilesOrFoldersGoingToBeSentByLBClient(profile.LBWorkQueueSendingServerName.ToLower());

            for (int i = 0; i < profile.LBWorkQueueUniqueFolders.Count; i++)
            {
                LoadBalancerVariables.AddToFilesOrFoldersGoingToBeSentByLBClient(profile.LBWorkQueueUniqueFolders[i].ToLower(), profile.LBWorkQueueSendingServerName.ToLower());
            }

            for (int i = 0; i < profile.LBWorkQueueUniqueFiles.Count; i++)
            {
                LoadBalancerVariables.AddToFilesOrFoldersGoingToBeSentByLBClient(profile.LBWorkQueueUniqueFiles[i].ToLower(), profile.LBWorkQueueSendingServerName.ToLower());
            }

        }

        private static void RemoveFromFilesToBeIgnoredByFileWatchersList(LoadBalancingProfile profile)
        {
            // Mirrors the add helper: profiles not from a remote load balancer were never
            // registered, so there is nothing to remove.
            if (!profile.IsFromRemoteLoadBalancer())
            {
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.loadbalance, WriterCategories.warning), "Returning as profile not from remote load balancer.", 3);
                return;
            }

            // Removal passes the same lowercased path and server pairs that the add helper stored.
            for (int i = 0; i < profile.LBWorkQueueUniqueFolders.Count; i++)
            {
                LoadBalancerVariables.RemoveFromFilesOrFoldersGoingToBeSentByLBClient(profile.LBWorkQueueUniqueFolders[i].ToLower(), profile.LBWorkQueueSendingServerName.ToLower());
            }

            for (int i = 0; i < profile.LBWorkQueueUniqueFiles.Count; i++)
            {
                LoadBalancerVariables.RemoveFromFilesOrFoldersGoingToBeSentByLBClient(profile.LBWorkQueueUniqueFiles[i].ToLower(), profile.LBWorkQueueSendingServerName.ToLower());
            }

        }

        #endregion

        #region Private Static Methods, Client Load Balancer Stop Details, AddToClientLoadBalancerStopDetailsLookUp, RemoveFromClientLoadBalancerStopDetailsLookUp

        /// <summary>
        /// Records that a client has stopped load balancing, either for one profile or, when
        /// profile is null, for everything. A known client gets the profile appended only if no
        /// stored profile matches it by server names and site paths, so a repeated request does not
        /// duplicate entries. The file-watcher list is updated after the lookup lock is released.
        /// </summary>
        private static void AddToClientLoadBalancerStopDetailsLookUp(string clientName, LoadBalancingProfile profile)
        {
            LoadBalancerStopDetail loadBalancerStopDetail;
            lock (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUpSyncLock)
            {
                if (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp.ContainsKey(clientName))
                {
                    if (profile != null)
                    {
                        var profilesOfThisClient = LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp[clientName].Profiles;

                        if (!profilesOfThisClient.Exists(p => SyncProfileLBMatcher.ServerNamesAndSitePathsMatchedForLB(p, profile)))
                            LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp[clientName].Profiles.Add(profile);
                    }

                    if (profile == null)
                        LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp[clientName].ProfilesIncludeNull = true;
                }
                else
                {
                    // For a new client a null pause is stored as the flag and not as a list
                    // entry, the same as for an existing client.
                    loadBalancerStopDetail = new LoadBalancerStopDetail();
                    loadBalancerStopDetail.ClientName = clientName;
                    if (profile != null)
                        loadBalancerStopDetail.Profiles.Add(profile);
                    else
                        loadBalancerStopDetail.ProfilesIncludeNull = true;

                    LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp.Add(clientName, loadBalancerStopDetail);
                }
            }

            AddToFilesToBeIgnoredByFileWatchersList(profile);
        }

        /// <summary>
        /// Undoes a stop record: a profile removes every stored profile that matches it by server
        /// names and site paths, while null clears the stop-everything flag. The client's entry is
        /// deleted once it has no profiles and the flag is false. For example, a client that
        /// stopped P1 and also sent a null stop keeps its entry after re-enabling P1 until a null
        /// enable arrives. Unknown clients are left alone.
        /// </summary>
        private static void RemoveFromClientLoadBalancerStopDetailsLookUp(string clientName, LoadBalancingProfile profile)
        {
            lock (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUpSyncLock)
            {
                if (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp.ContainsKey(clientName))
                {
                    if (profile != null)
                    {
                        var profilesOfThisClient = LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp[clientName].Profiles;

                        profilesOfThisClient.RemoveAll(p => SyncProfileLBMatcher.ServerNamesAndSitePathsMatchedForLB(p, profile));
                    }
                    else
                    {
                        LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp[clientName].ProfilesIncludeNull = false;
                    }

                    if (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp[clientName].Profiles.Count == 0 && LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp[clientName].ProfilesIncludeNull == false)
                    {
                        LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp.Remove(clientName);
                    }
                }
            }

            RemoveFromFilesToBeIgnoredByFileWatchersList(profile);
        }

        #endregion

        #region Enabling Or Disabling Load Balancing

        /// <summary>
        /// Handles a client's request to stop (enable false) or resume load balancing, optionally
        /// for one profile. The returned status tells the client whether the stop took effect or
        /// was refused, or whether the balancer runs again after a resume. Each stage is reported
        /// through a SetLibraryLoadBalancingCalled event.
        /// </summary>
        internal static SetLibraryLoadBalancingStatus EnableOrDisableLoadBalancing(bool enable, string clientName, LoadBalancingProfile profile)
        {
            DebugWriter.MarkMethodEntry(WriterCategories.loadbalance, 3, false, 179, enable, clientName, profile);

            SyncLoadBalanceService.RaiseSetLibraryLoadBalancingCalledEvent(clientName, DateTime.UtcNow, enable ? EnableOrDisableLoadBalancingStatus.SetLbEnableRequestReceivedOnLbClientSide : EnableOrDisableLoadBalancingStatus.SetLbDisableRequestReceivedOnLbClientSide);

            LoadBalancerVariables.RemoveFromFilesOrFoldersGoingToBeSentByLBClient(profile.GetSendingServerName().ToLower());

            lock (_setLibraryLoadBalancingSyncLock)
            {
                SyncLoadBalanceService.RaiseSetLibraryLoadBalancingCalledEvent(clientName, DateTime.UtcNow, EnableOrDisableLoadBalancingStatus.SyncLockAcquired);

                // For a disable this may block until no request is flagged in progress and no
                // client has stopped everything; an enable passes straight through.
                LoadBalancingLockManager.ProtectSetLibraryLoadBalancingFromReEntrancy(enable, clientName, profile);

                // A disable is refused when the same set of folders is already being synced here;
                // enables skip this check. This return comes before the in-progress flag is set,
                // so it does not depend on the finally block.
                if ((!enable && LoadBalancingLockManager.IsAnybodySyncingSameSetOfFoldersLocally(enable, clientName, profile)))
                {
                    DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.loadbalance), "*******************************************************************");
                    DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.warning, WriterCategories.loadbalance), "RETURN=RequestCancelledAsAnotherServerOrCurrentServerIsSyncingSameSetOfFolders");
                    DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.loadbalance), "*******************************************************************");

                    SyncLoadBalanceService.RaiseSetLibraryLoadBalancingCalledEvent(clientName, DateTime.UtcNow, EnableOrDisableLoadBalancingStatus.RequestCancelledAsAnotherServerOrCurrentServerIsSyncingSameSetOfFolders);

                    return SetLibraryLoadBalancingStatus.RequestCancelledAsAnotherServerOrCurrentServerIsSyncingSameSetOfFolders;
                }

                // Waiting callers and AllowToMoveForwardSkippingFurtherChecks read these two
                // values, and the finally block resets both whatever happens in the try.
                ServiceSyncStatus.CurrentlySettingLibraryLoadBalancing = true;

                _clientWithinSetLibraryLoadBalancing = clientName;

                DebugWriter.WriteLine(WriterCategories.loadbalance, string.Format("########## Started EnableOrDisableLoadBalancing(enable={0}) ##########", enable));

                try
                {
                    if (enable)
                        SyncLoadBalanceService.RaiseSetLibraryLoadBalancingCalledEvent(clientName, DateTime.UtcNow, EnableOrDisableLoadBalancingStatus.StopLoadBalancingInvokeForEnable);
                    else
                        SyncLoadBalanceService.RaiseSetLibraryLoadBalancingCalledEvent(clientName, DateTime.UtcNow, EnableOrDisableLoadBalancingStatus.StopLoadBalancingInvokeForDisable);

                    // The balancer is started or stopped before the stop lookup and the flag
                    // change, so if this call throws, neither is touched.
                    LoadBalanceStartController.ActuallyStopOrStartLoadBalancing(enable, clientName, profile);

                    if (!enable)
                    {
                        //If this method getting called for nonprofile specific call - then set variable.
                        if (profile == null)
                            _allLoadBalancingAlreadyStoppedForSomeClient = true;

                        // Recording the stop also registers a remote profile's files for the file
                        // watchers.
                        AddToClientLoadBalancerStopDetailsLookUp(clientName, profile);

                        SyncLoadBalanceService.RaiseLibraryLoadBalancingStoppedEvent(clientName);

                        DebugWriter.WriteLine(WriterCategories.loadbalance, "RETURN=DisabledAndLockAcquired");

                        SyncLoadBalanceService.RaiseSetLibraryLoadBalancingCalledEvent(clientName, DateTime.UtcNow, EnableOrDisableLoadBalancingStatus.LbDisableProcessedAndFinished);

                        return SetLibraryLoadBalancingStatus.DisabledAndLockAcquired;
                    }
                    else
                    {
                        //If this method getting called for nonprofile specific call - then set variable.
                        if (profile == null)
                            _allLoadBalancingAlreadyStoppedForSomeClient = false;

                        RemoveFromClientLoadBalancerStopDetailsLookUp(clientName, profile);

                        // After a resume the status depends on whether the balancer actually runs
                        // again; if it does not, the client gets DisabledButNotLocked even though
                        // its stop record was removed.
                        if (LoadBalancerStatus.IsLoadBalancerRunningAfterStopSignal())
                        {
                            DebugWriter.WriteLine(WriterCategories.loadbalance, "RETURN=Enabled");

                            SyncLoadBalanceService.RaiseSetLibraryLoadBalancingCalledEvent(clientName, DateTime.UtcNow, EnableOrDisableLoadBalancingStatus.LbEnableProcessedAndFinished);

                            return SetLibraryLoadBalancingStatus.Enabled;
                        }
                        else
                        {
                            DebugWriter.WriteLine(WriterCategories.loadbalance, "RETURN=DisabledButNotLocked");

                            SyncLoadBalanceService.RaiseSetLibraryLoadBalancingCalledEvent(clientName, DateTime.UtcNow, EnableOrDisableLoadBalancingStatus.LbEnableProcessedButLbNotRunning);

                            return SetLibraryLoadBalancingStatus.DisabledButNotLocked;
                        }
                    }
                }
                catch
                {
                    throw;
                }
                finally
                {
                    //Set the bool back to false.
                    ServiceSyncStatus.CurrentlySettingLibraryLoadBalancing = false;

                    //As last step reset the client.
                    _clientWithinSetLibraryLoadBalancing = "";

                    // Logged after the flag and client name have been reset, showing the balancer
                    // state at the moment the response goes back.
                    DebugWriter.WriteLine(WriterCategories.loadbalance, string.Format("IsLoadBalancerRunningAfterStopSignal()={0}.", LoadBalancerStatus.IsLoadBalancerRunningAfterStopSignal()));

                    DebugWriter.WriteLine(WriterCategories.loadbalance, string.Format("########## Finished EnableOrDisableLoadBalancing(enable={0}) ##########", enable));

                    //Respond back to client.
                    SyncLoadBalanceService.RaiseSetLibraryLoadBalancingCalledEvent(clientName, DateTime.UtcNow, enable ? EnableOrDisableLoadBalancingStatus.LbRequestResponseReturnedToLbClient : EnableOrDisableLoadBalancingStatus.LbRequestResponseReturnedToLbClient);
                }
            }
        }
        #endregion

        /// <summary>
        /// Read by LoadBalancingLockManager to let the client already inside the locked section
        /// through, and to name that client in wait messages.
        /// </summary>
        internal static string ClientWithinSetLibraryLoadBalancing
        {
            get
            {
                return _clientWithinSetLibraryLoadBalancing;
            }
        }

        /// <summary>
        /// True from a profile-less disable until a profile-less enable from any client.
        /// </summary>
        internal static bool AllLoadBalancingAlreadyStoppedForSomeClient
        {
            get
            {
                return _allLoadBalancingAlreadyStoppedForSomeClient;
            }
        }
    }
}
