/*
 * Sends a selected set of queued files to each remote load-balancing server, either one server at
 * a time or as parallel calls, and keeps retrying servers whose sync ended in a retryable status.
 * StartLoadBalancing runs RunLoadBalancedSyncForServer for each server ID and collects every
 * non-success status keyed by server name. It passes that map to RetryFailedLoadBalancedSyncs,
 * which calls RetryLoadBalancedSyncForServer for each entry and calls itself again after a random
 * pause while any failures remain. Before each remote call the thread waits while the global stop
 * flag is set and while the lock manager reports a conflicting sync. It then raises the
 * sync-started event and, in a finally block, the sync-completed event. Subscribers to those two
 * static events are kept in fields that are updated without locks.
 */
namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;
    using System.Threading;

    using Jallavik.FileSync.Common;

    /// <summary>
    /// Class responsible for unique work item tracker and also for calling sync load balancer code
    /// to send the work items to the relevant servers and waiting for response from them for the
    /// queue to be fully processed.
    /// </summary>
    public static class LoadBalancerQueueWorkHandler
    {
        /// <summary>
        /// The Load Balancer Sync Status.
        /// </summary>
        public enum ClientSyncStatus
        {
            /// <summary>
            /// The Unknown.
            /// </summary>
            Unknown, 

            /// <summary>
            /// The Synchronize Library Files Completed.
            /// </summary>
            SynchronizeLibraryFilesCompleted, 

            /// <summary>
            /// The Could Not Stop Remote Load Balancer.
            /// </summary>
            CouldNotStopRemoteLoadBalancer, 

            /// <summary>
            /// The Start Library Load Balancing Completed.
            /// </summary>
            StartLibraryLoadBalancingCompleted, 

            /// <summary>
            /// The Cancelled As Stop Load Balancing Flag Set.
            /// </summary>
            CancelledAsStopLoadBalancingFlagSet, 

            /// <summary>
            /// The Error As Knowledge File Was Locked.
            /// </summary>
            ErrorAsKnowledgeFileWasLocked
        }

        /// <summary>Local cached copy of all events to call.</summary>
        private static Action<string, List<LoadBalanceQueuedFile>, DateTime>
            loadBalancerSyncStartedEventToRaise;

        /// <summary>Local cached copy of all events to call.</summary>
        private static Action<string, DateTime>
            loadBalancerSyncCompletedEventToRaise;

        /// <summary>Notify that LB sync began in some server</summary>
        public static event Action<string, List<LoadBalanceQueuedFile>, DateTime>
            LoadBalancerSyncStartedEvent
        {
            // Subscribes without a lock. It takes a snapshot of the current delegate, builds a new
            // combined delegate from it, and stores the result only if the field still holds the
            // snapshot. For example, two threads adding handlers at once both read null, and one
            // stores its handler. The other's exchange then fails, and that thread retries by
            // combining onto the stored handler, so neither subscription is lost.
            add
            {
                Action<string, List<LoadBalanceQueuedFile>, DateTime>
                    newEvent;
                Action<string, List<LoadBalanceQueuedFile>, DateTime>
                    prevEvent = loadBalancerSyncStartedEventToRaise;
                do
                {
                    newEvent = prevEvent;
                    Action<string, List<LoadBalanceQueuedFile>, DateTime>
                        cmpEvent = (Action<string, List<LoadBalanceQueuedFile>, DateTime>)Delegate.Combine(
                            newEvent, value);
                    // CompareExchange stores cmpEvent only when the field still equals newEvent,
                    // and it returns the value it found. When that value equals newEvent, the
                    // store happened; any other value means another thread got there first, and
                    // the loop repeats starting from that value.
                    prevEvent = System.Threading.Interlocked.CompareExchange(ref loadBalancerSyncStartedEventToRaise, cmpEvent, newEvent);
                }
                while (prevEvent != newEvent);
            }

            // Unsubscribes with the same compare-and-retry loop as add, using Delegate.Remove.
            // Delegate.Remove drops the last occurrence of value and returns the list unchanged if
            // value was never added. Removing the only handler leaves the field null, which the
            // raise method treats as no subscribers.
            remove
            {
                Action<string, List<LoadBalanceQueuedFile>, DateTime>
                    newEvent;
                Action<string, List<LoadBalanceQueuedFile>, DateTime>
                    prevEvent = loadBalancerSyncStartedEventToRaise;
                do
                {
                    newEvent = prevEvent;
                    Action<string, List<LoadBalanceQueuedFile>, DateTime>
                        cmpEvent = (Action<string, List<LoadBalanceQueuedFile>, DateTime>)Delegate.Remove(
                            newEvent, value);
                    prevEvent = System.Threading.Interlocked.CompareExchange(ref loadBalancerSyncStartedEventToRaise, cmpEvent, newEvent);
                }
                while (prevEvent != newEvent);
            }
        }

        /// <summary>Notify that LB sync has ended in some server</summary>
        public static event Action<string, DateTime>
            LoadBalancerSyncCompletedEvent
        {
            // Uses the same lock-free add loop as the started event, applied to the
            // completed-event field.
            add
            {
                Action<string, DateTime>
                newEvent;
                Action<string, DateTime>
                    prevEvent = loadBalancerSyncCompletedEventToRaise;
                do
                {
                    newEvent = prevEvent;
                    Action<string, DateTime>
                        cmpEvent = (Action<string, DateTime>)Delegate.Combine(
                            newEvent, value);
                    prevEvent = System.Threading.Interlocked.CompareExchange(ref loadBalancerSyncCompletedEventToRaise, cmpEvent, newEvent);
                }
                while (prevEvent != newEvent);
            }

            // Uses the same lock-free remove loop as the started event, applied to the
            // completed-event field.
            remove
            {
                Action<string, DateTime>
                newEvent;
                Action<string, DateTime>
                    prevEvent = loadBalancerSyncCompletedEventToRaise;
                do
                {
                    newEvent = prevEvent;
                    Action<string, DateTime>
                        cmpEvent = (Action<string, DateTime>)Delegate.Remove(
                            newEvent, value);
                    prevEvent = System.Threading.Interlocked.CompareExchange(ref loadBalancerSyncCompletedEventToRaise, cmpEvent, newEvent);
                }
                while (prevEvent != newEvent);
            }
        }

        /// <summary>Raise <see cref="LoadBalancerSyncStartedEvent"/> if subscribed.</summary>
        /// <param name="serverName">Server name, where the sync is happening.</param>
        /// <param name="syncedItems">A list of files being synced.</param>
        /// <param name="time">Server time in UTC, when this event was raised.</param>
        private static void RaiseLoadBalancerSyncStartedEvent(string serverName, List<LoadBalanceQueuedFile> syncedItems, DateTime time)
        {
            // Nothing is raised when no handler is subscribed. Handlers run synchronously on the
            // calling sync thread, before the remote sync call, so a slow subscriber delays that
            // call.
            if (loadBalancerSyncStartedEventToRaise != null)
            {
                try
                {
                    // If one handler throws, the handlers after it in the invocation list are not
                    // called. The exception is logged and swallowed, so the sync itself goes on.
                    loadBalancerSyncStartedEventToRaise(serverName, syncedItems, time);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex, @"c:\Git\v920\CMS\CoreService\Jallavik.Sync.Communication\LoadBalancing\LoadBalancerQueueWorkHandler.cs", 44);
                }
            }
        }

        /// <summary>Raise <see cref="LoadBalancerSyncCompletedEvent"/> if subscribed.</summary>
        /// <param name="serverName">Server name, where the sync is happening.</param>
        /// <param name="time">Server time in UTC, when this event was raised.</param>
        private static void RaiseLoadBalancerSyncCompletedEvent(string serverName, DateTime time)
        {
            // Called from finally blocks after each remote sync attempt, whether that attempt
            // succeeded, returned a failure status or threw.
            if (loadBalancerSyncCompletedEventToRaise != null)
            {
                try
                {
                    // Exceptions from subscribers are logged here rather than thrown out of the
                    // finally block that raised the event.
                    loadBalancerSyncCompletedEventToRaise(serverName, time);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex, @"c:\Git\v920\CMS\CoreService\Jallavik.Sync.Communication\LoadBalancing\LoadBalancerQueueWorkHandler.cs", 59);
                }
            }
        }

        /// <summary>The start load balancing exposed by this work tracker.</summary>
        public static void StartLoadBalancing(
            List<string> serverIds, 
            Action<LoadBalanceQueueEvent> eventRaiseMethod, 
            Dictionary<string, SiteConfigurationData> siteConfigDataLookUpByFolderPath, 
            List<LoadBalanceQueuedFile> itemsSelectedForLBSync, 
            LoadBalancingProfile profile)
        {
            // Marks entry into the debug category; the finally block below marks completion even
            // when an exception escapes.
            DebugWriter.MarkMethodEntry("loadbalance");

            try
            {
                // Nothing is synced when there are no items or no server list. An empty server
                // list passes this check, but then the loops below do no work and nothing is
                // retried.
                if (itemsSelectedForLBSync != null && itemsSelectedForLBSync.Count > 0 && serverIds != null)
                {
                    // Maps each server whose first attempt did not end in
                    // StartLibraryLoadBalancingCompleted to its status. Dictionary.Add throws on a
                    // repeated key, so each server name must appear only once in serverIds.
                    var overallFailedServers = new Dictionary<string, ClientSyncStatus>();

                    // Parallel calls are used only when this server is not part of the ESync
                    // forest and parallel sync is enabled in configuration. Otherwise the servers
                    // are handled one after another.
                    if (!CommonConfig.ServerIsPartOfESyncForest() &&
                        CommonConfig.EnabledParallelSyncToLBServers())
                    {
                        DebugWriter.WriteLine(
                            "loadbalance",
                            "Load Balancing will be done in parallel for multiple servers.",
                            3);

                        var lbCallsToExecute = new List<Action>();
                        // Dictionary does not support concurrent writes, so each parallel call
                        // adds its failures under this lock.
                        object overallFailedServersSyncLock = new object();

                        for (var i = 0; i < serverIds.Count; i++)
                        {
                            // Declared inside the loop so that each lambda captures its own server
                            // name.
                            var remoteServerName = serverIds[i];

                            // Each call gets its own dictionary and list, so no two threads share
                            // these collections. The SiteConfigurationData values and the
                            // queued-file items are the same objects, not copies.
                            var siteConfigDataLookUpByFolderPathCopy = new Dictionary<string, SiteConfigurationData>();
                            foreach (var siteItem in siteConfigDataLookUpByFolderPath)
                            {
                                siteConfigDataLookUpByFolderPathCopy.Add(siteItem.Key, siteItem.Value);
                            }

                            var itemsSelectedForLBSyncCopy = new List<LoadBalanceQueuedFile>(itemsSelectedForLBSync);
                            // The profile is deep-cloned because its receiving-server name is set
                            // per server, and one shared profile would let a thread see another
                            // server's name. This clone is the profile that the lock check in
                            // RunLoadBalancedSyncForServer receives.
                            var profileCopy = ObjectSerializer.DeepClone(profile);
                            profileCopy.LBWorkQueueReceivingServerName = remoteServerName;

                            lbCallsToExecute.Add(
                                () =>
                                    {
                                        // The result is an empty map on success, for the local
                                        // host, or when an unexpected exception was logged. It is
                                        // a one-entry map when the remote sync reported a failure
                                        // status or the knowledge file was locked.
                                        var failedClientsDict =
                                         RunLoadBalancedSyncForServer(
                                             remoteServerName,
                                             eventRaiseMethod,
                                             siteConfigDataLookUpByFolderPathCopy,
                                             itemsSelectedForLBSyncCopy,
                                             profileCopy);

                                        if (failedClientsDict != null && failedClientsDict.Count > 0)
                                        {
                                            foreach (var dictItem in failedClientsDict)
                                            {
                                                lock (overallFailedServersSyncLock)
                                                {
                                                    overallFailedServers.Add(dictItem.Key, dictItem.Value);
                                                }
                                            }
                                        }
                                    });
                        }

                        // Hands all per-server calls to WorkParallelizer at below-normal thread
                        // priority.
                        WorkParallelizer.ExecuteInParallel(lbCallsToExecute, ThreadPriority.BelowNormal, false);
                    }
                    else
                    {
                        DebugWriter.WriteLine("loadbalance", "Load Balancing will be done in single threaded mode.", 3);

                        foreach (var remoteServerName in serverIds)
                        {
                            // In single-threaded mode the caller's profile is changed in place, so
                            // after this loop it names the last server in serverIds.
                            profile.LBWorkQueueReceivingServerName = remoteServerName;

                            var failedClientsDict =
                                RunLoadBalancedSyncForServer(
                                    remoteServerName,
                                    eventRaiseMethod,
                                    siteConfigDataLookUpByFolderPath,
                                    itemsSelectedForLBSync,
                                    profile);

                            if (failedClientsDict != null && failedClientsDict.Count > 0)
                            {
                                foreach (var dictItem in failedClientsDict)
                                {
                                    overallFailedServers.Add(dictItem.Key, dictItem.Value);
                                }
                            }
                        }
                    }

                    // Retries get the original inputs. The retry method makes its own copies in
                    // parallel mode and sets the profile's server name again in sequential mode.
                    if (overallFailedServers != null && overallFailedServers.Count > 0)
                    {
                        RetryFailedLoadBalancedSyncs(
                            siteConfigDataLookUpByFolderPath,
                            itemsSelectedForLBSync,
                            overallFailedServers,
                            eventRaiseMethod,
                            profile);
                    }
                }
                else
                {
                    DebugWriter.WriteLine(
                        "loadbalance",
                        "Skipped because itemsSelectedForLBSync=NULL_OR_EMPTY OR serverIds=NULL");
                }
            }
            finally
            {
                DebugWriter.MarkMethodCompletion("loadbalance");
            }
        }

        /// <summary>Run sync for each server in their own thread.</summary>
        /// <param name="remoteServerName">Remote Server Name.</param>
        /// <param name="eventRaiseMethod">Event to call while processing.</param>
        /// <param name="siteConfigDataLookUpByFolderPath">Dictionary instance with key as folder path and value as site config data.</param>
        /// <param name="itemsSelectedForLBSync">List of items that should be synced.</param>
        /// <param name="profile">Profile object.</param>
        /// <returns>
        /// Returns dictionary with key as failed remote server name, value as status.
        /// </returns>
        private static Dictionary<string, ClientSyncStatus> RunLoadBalancedSyncForServer(
            string remoteServerName,
            Action<LoadBalanceQueueEvent> eventRaiseMethod,
            Dictionary<string, SiteConfigurationData> siteConfigDataLookUpByFolderPath,
            List<LoadBalanceQueuedFile> itemsSelectedForLBSync,
            LoadBalancingProfile profile)
        {
            // Stays Unknown until SyncLoadBalancerWorkQueue returns a status.
            var ret = ClientSyncStatus.Unknown;
            var failedServers = new Dictionary<string, ClientSyncStatus>();

            try
            {
                // A server whose name equals this host's name, ignoring case, is skipped and
                // reported as no failure, so it is never synced or retried from here and no events
                // are raised for it.
                if (string.Compare(remoteServerName, Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName(), true) != 0)
                {
                    // Non-local server name scenario here below.
                    while (LoadBalanceSync.StopLoadBalancing)
                    {
                        // Polls every 60 seconds while the global stop flag is set; there is no
                        // limit on how long the thread can wait here.
                        Thread.Sleep(60000 /*60 sec*/);
                    }

                    // This second wait blocks while IsAnybodySyncingSameSetOfFoldersAnywhere
                    // reports true for this host, the profile and the target server, checking
                    // again every 60 seconds. It starts only after the stop flag has cleared.
                    while (LoadBalancingLockManager.IsAnybodySyncingSameSetOfFoldersAnywhere(
                                false,
                                System.Net.Dns.GetHostName(),
                                profile,
                                remoteServerName))
                    {
                        _waitForLockedFileSyncsThreadWriter.WriteLine(
                            WriterCategories.Join("warning", "loadbalance"),
                            "Waiting as some other server is syncing the same set of folders currently.",
                            2);
                        Thread.Sleep(60000 /*60 sec*/);
                    }

                    try
                    {
                        LogBeforeMakingLBSyncCall(
                            remoteServerName,
                            eventRaiseMethod,
                            itemsSelectedForLBSync);

                        // The sync call gets a new LoadBalancingProfile built from the item list,
                        // not the profile argument, which is used only for the lock check above.
                        ret = new LoadBalanceSync().SyncLoadBalancerWorkQueue(
                                remoteServerName,
                                siteConfigDataLookUpByFolderPath,
                                itemsSelectedForLBSync,
                                new LoadBalancingProfile(itemsSelectedForLBSync));

                        // Any status other than StartLibraryLoadBalancingCompleted counts as a
                        // failure. For example, CancelledAsStopLoadBalancingFlagSet is recorded
                        // here and later retried.
                        if (ret != ClientSyncStatus.StartLibraryLoadBalancingCompleted)
                        {
                            failedServers.Add(remoteServerName, ret);
                            DebugWriter.WriteLine(
                                WriterCategories.Join("loadbalance", "warning"),
                                string.Format("Load balancing was not successful: {0}, for server {1}", ret, remoteServerName));
                        }
                        else
                        {
                            DebugWriter.WriteLine(
                                WriterCategories.Join("loadbalance", "warning"),
                                string.Format("Load balancing was successful: {0}, for server {1}", ret, remoteServerName));
                        }
                    }
                    catch (Jallavik.FileSync.Common.TargetKnowledgeFileAlreadyLockedByAnotherSyncException tkex)
                    {
                        ConsoleWriter.WriteLine(tkex, @"c:\Git\v920\CMS\CoreService\Jallavik.Sync.Communication\LoadBalancing\LoadBalancerQueueWorkHandler.cs", 208);
                        // A locked knowledge file is turned into the retryable
                        // ErrorAsKnowledgeFileWasLocked status instead of being thrown on.
                        failedServers.Add(remoteServerName, ClientSyncStatus.ErrorAsKnowledgeFileWasLocked);

                        DebugWriter.WriteLine(
                            WriterCategories.Join("loadbalance", "warning"),
                            string.Format("Load balancing was not successful: {0}, for server {1}", ret, remoteServerName));
                    }
                    finally
                    {
                        // Raised for each attempt that got past the wait loops. It is paired with
                        // the started event raised in LogBeforeMakingLBSyncCall and is raised even
                        // when that call or the sync throws.
                        RaiseLoadBalancerSyncCompletedEvent(remoteServerName, DateTime.UtcNow);
                    }
                }
                else
                {
                    DebugWriter.WriteLine(
                        "loadbalance",
                        string.Format("Skipping SyncLoadBalancerWorkQueue() call for server '{0}'.", remoteServerName));
                }

                return failedServers;
            }
            catch (Exception ex)
            {
                // Any other exception is logged and the failures gathered so far are returned. The
                // failure entry is added only after the remote call returns, so a server whose
                // call threw such an exception is not retried.
                ConsoleWriter.WriteLine(ex, @"c:\Git\v920\CMS\CoreService\Jallavik.Sync.Communication\LoadBalancing\LoadBalancerQueueWorkHandler.cs", 223);
                return failedServers;
            }
        }

        /// <summary>
        /// Log out a message before calling the LB method on target empty/unloaded server.
        /// </summary>
        /// <param name="remoteServerName">Remote server name, where the sync will happen.</param>
        /// <param name="eventRaiseMethod">Event to call when processing.</param>
        /// <param name="itemsSelectedForLBSync">List of items that will be synced.</param>
        private static void LogBeforeMakingLBSyncCall(
            string remoteServerName,
            Action<LoadBalanceQueueEvent> eventRaiseMethod,
            List<LoadBalanceQueuedFile> itemsSelectedForLBSync)
        {
            // Runs before each remote call, for first attempts and retries alike.
            DebugWriter.WriteLine(
                "loadbalance",
                string.Format("Calling SyncLoadBalancerWorkQueue() for server '{0}'.", remoteServerName));

            // eventRaiseMethod is optional; when it is given, it receives
            // SyncingClientWithRemoteServers once per server call.
            if (eventRaiseMethod != null)
            {
                eventRaiseMethod(LoadBalanceQueueEvent.SyncingClientWithRemoteServers);
            }

            // The started event carries the item list and a UTC time, matching the UTC time of the
            // completed event.
            RaiseLoadBalancerSyncStartedEvent(remoteServerName, itemsSelectedForLBSync, DateTime.UtcNow);
        }

        /// <summary>
        /// Method responsible to retry failed servers until they are optimal.
        /// </summary>
        /// <param name="siteConfigDataLookUpByFolderPath">Site config information.</param>
        /// <param name="itemsSelectedForLBSync">List of items to sync.</param>
        /// <param name="failedServers">List of failed servers.</param>
        /// <param name="eventRaiseMethod">Event to raise.</param>
        /// <param name="profile">Profile of system.</param>
        private static void RetryFailedLoadBalancedSyncs(
            Dictionary<string, SiteConfigurationData> siteConfigDataLookUpByFolderPath,
            List<LoadBalanceQueuedFile> itemsSelectedForLBSync,
            Dictionary<string, ClientSyncStatus> failedServers,
            Action<LoadBalanceQueueEvent> eventRaiseMethod,
            LoadBalancingProfile profile)
        {
            // Created anew for each retry round, so only servers that fail again are carried into
            // the next round.
            var currentFailedServers = new Dictionary<string, ClientSyncStatus>();

            // The configuration is read again each round, so a change between rounds switches
            // between parallel and sequential mode.
            if (!CommonConfig.ServerIsPartOfESyncForest() &&
                CommonConfig.EnabledParallelSyncToLBServers())
            {
                DebugWriter.WriteLine(
                        "loadbalance",
                        "Load Balancing will be done in parallel for multiple servers.",
                        3);

                var lbCallsToExecute = new List<Action>();
                object currentFailedServersSyncLock = new object();

                foreach (var failedServerItem in failedServers)
                {
                    // Copied into locals inside the loop so that each lambda keeps its own server
                    // name and status.
                    string serverName = failedServerItem.Key;
                    ClientSyncStatus status = failedServerItem.Value;

                    var siteConfigDataLookUpByFolderPathCopy = new Dictionary<string, SiteConfigurationData>();

                    foreach (var siteItem in siteConfigDataLookUpByFolderPath)
                    {
                        siteConfigDataLookUpByFolderPathCopy.Add(siteItem.Key, siteItem.Value);
                    }

                    var itemsSelectedForLBSyncCopy = new List<LoadBalanceQueuedFile>(itemsSelectedForLBSync);
                    // Deep-cloned for the same reason as in StartLoadBalancing, because each
                    // parallel call sets its own receiving-server name.
                    var profileCopy = ObjectSerializer.DeepClone(profile);
                    profileCopy.LBWorkQueueReceivingServerName = serverName;

                    lbCallsToExecute.Add(
                        () =>
                        {
                            var failedClientsDict =
                                RetryLoadBalancedSyncForServer(
                                siteConfigDataLookUpByFolderPathCopy,
                                itemsSelectedForLBSyncCopy,
                                serverName,
                                status,
                                eventRaiseMethod,
                                profileCopy);

                            if (failedClientsDict != null && failedClientsDict.Count > 0)
                            {
                                foreach (var dictItem in failedClientsDict)
                                {
                                    lock (currentFailedServersSyncLock)
                                    {
                                        currentFailedServers.Add(dictItem.Key, dictItem.Value);
                                    }
                                }
                            }
                        });
                }

                WorkParallelizer.ExecuteInParallel(lbCallsToExecute, ThreadPriority.BelowNormal, false);
            }
            else
            {
                DebugWriter.WriteLine("loadbalance", "Load Balancing will be done in single threaded mode.", 3);

                foreach (var failedServerItem in failedServers)
                {
                    // Sets the shared profile's server name before each retry, as the
                    // single-threaded path of StartLoadBalancing does.
                    profile.LBWorkQueueReceivingServerName = failedServerItem.Key;

                    var failedClientsDict =
                        RetryLoadBalancedSyncForServer(
                        siteConfigDataLookUpByFolderPath,
                        itemsSelectedForLBSync,
                        failedServerItem.Key,
                        failedServerItem.Value,
                        eventRaiseMethod,
                        profile);

                    if (failedClientsDict != null && failedClientsDict.Count > 0)
                    {
                        foreach (var dictItem in failedClientsDict)
                        {
                            currentFailedServers.Add(dictItem.Key, dictItem.Value);
                        }
                    }
                }
            }

            if (currentFailedServers != null && currentFailedServers.Count > 0)
            {
                // Wait for some random time before retrying
                Random random = new Random();
                // Random.Next excludes its upper bound, so the pause lasts from 10 to 199 whole
                // seconds; for example, Next returning 45 sleeps 45,000 ms. A new Random is
                // created each round.
                Thread.Sleep(1000 * random.Next(10, 200));

                // Calls itself with only the servers that failed again. This ends only when a
                // round has no failures and has no round limit, and each round adds a stack frame.
                RetryFailedLoadBalancedSyncs(
                    siteConfigDataLookUpByFolderPath,
                    itemsSelectedForLBSync,
                    currentFailedServers,
                    eventRaiseMethod,
                    profile);
            }
        }

        /// <summary>
        /// Method responsible to retry failed servers until they are optimal.
        /// </summary>
        /// <param name="siteConfigDataLookUpByFolderPath">Site config information.</param>
        /// <param name="itemsSelectedForLBSync">List of items to sync.</param>
        /// <param name="remoteServerName">Server name where the sync will occur.</param>
        /// <param name="previousStatus">Status given by a sync before retry really.</param>
        /// <param name="eventRaiseMethod">Event to raise.</param>
        /// <param name="profile">Profile of system.</param>
        private static Dictionary<string, ClientSyncStatus> RetryLoadBalancedSyncForServer(
            Dictionary<string, SiteConfigurationData> siteConfigDataLookUpByFolderPath,
            List<LoadBalanceQueuedFile> itemsSelectedForLBSync,
            string remoteServerName,
            ClientSyncStatus previousStatus,
            Action<LoadBalanceQueueEvent> eventRaiseMethod,
            LoadBalancingProfile profile)
        {
            DebugWriter.MarkMethodEntry("loadbalance");
            // Empty unless this retry fails again, so an empty map tells the caller that no
            // further round is needed for this server.
            var ret = new Dictionary<string, ClientSyncStatus>();

            // Only three statuses are retried. Any other, such as Unknown or
            // SynchronizeLibraryFilesCompleted, is logged and dropped by returning an empty map,
            // which ends retries for that server.
            switch (previousStatus)
            {
                case ClientSyncStatus.CouldNotStopRemoteLoadBalancer:
                case ClientSyncStatus.CancelledAsStopLoadBalancingFlagSet:
                case ClientSyncStatus.ErrorAsKnowledgeFileWasLocked:
                    break;
                default:
                    DebugWriter.WriteLine(
                        WriterCategories.Join("loadbalance", "warning"),
                        string.Format("Load balancing status {0} is not supported. Will skip retry for server {1}", previousStatus, remoteServerName));
                    return ret;
            }

            // Reached only for the three retryable statuses, and all three follow one path: the
            // same waits and remote call as the first attempt.
            switch (previousStatus)
            {
                case ClientSyncStatus.CouldNotStopRemoteLoadBalancer:
                case ClientSyncStatus.CancelledAsStopLoadBalancingFlagSet:
                case ClientSyncStatus.ErrorAsKnowledgeFileWasLocked:
                    // Non-local server name scenario here below.
                    while (LoadBalanceSync.StopLoadBalancing)
                    {
                        // Polls every 60 seconds while the stop flag is set, with no limit on
                        // waiting, as in the first attempt.
                        Thread.Sleep(60000/*60 sec*/);
                    }

                    while (LoadBalancingLockManager.IsAnybodySyncingSameSetOfFoldersAnywhere(
                                false,
                                System.Net.Dns.GetHostName(),
                                profile,
                                remoteServerName))
                    {
                        _waitForLockedFileSyncsThreadWriter.WriteLine(
                            WriterCategories.Join("warning", "loadbalance"),
                            "Waiting as some other server is syncing the same set of folders currently.",
                            2);

                        Thread.Sleep(60000 /*60 sec*/);
                    }

                    try
                    {
                        LogBeforeMakingLBSyncCall(
                            remoteServerName,
                            eventRaiseMethod,
                            itemsSelectedForLBSync);

                        // As in the first attempt, the remote call gets a profile built from the
                        // item list, and the profile argument serves only the lock check.
                        var result = new LoadBalanceSync().SyncLoadBalancerWorkQueue(
                                        remoteServerName,
                                        siteConfigDataLookUpByFolderPath,
                                        itemsSelectedForLBSync,
                                        new LoadBalancingProfile(itemsSelectedForLBSync));

                        // A new failure status goes back into the next round; for example, a
                        // second CouldNotStopRemoteLoadBalancer is retried again.
                        if (result != ClientSyncStatus.StartLibraryLoadBalancingCompleted)
                        {
                            ret.Add(remoteServerName, result);
                            DebugWriter.WriteLine(
                                WriterCategories.Join("loadbalance", "warning"),
                                string.Format("Load balancing was not successful {0}, for server {1}.", result, remoteServerName));
                        }
                        else
                        {
                            DebugWriter.WriteLine(
                                WriterCategories.Join("loadbalance", "warning"),
                                string.Format("Load balancing was successful {0}, for server {1}", result, remoteServerName));
                        }
                    }
                    catch (Jallavik.FileSync.Common.TargetKnowledgeFileAlreadyLockedByAnotherSyncException tkex)
                    {
                        ConsoleWriter.WriteLine(tkex, @"c:\Git\v920\CMS\CoreService\Jallavik.Sync.Communication\LoadBalancing\LoadBalancerQueueWorkHandler.cs", 378);
                        ret.Add(remoteServerName, ClientSyncStatus.ErrorAsKnowledgeFileWasLocked);

                        DebugWriter.WriteLine(
                            WriterCategories.Join("loadbalance", "warning"),
                            string.Format("Load balancing was not successful {0}, for server {1}.", ClientSyncStatus.ErrorAsKnowledgeFileWasLocked, remoteServerName));

                        // Pauses five seconds after a locked knowledge file before returning, in
                        // addition to the random pause taken before the next round.
                        Thread.Sleep(5000);
                    }
                    finally
                    {
                        RaiseLoadBalancerSyncCompletedEvent(remoteServerName, DateTime.UtcNow);
                    }

                    break;
            }

            return ret;
        }

        /// <summary>
        /// This writer is a static field, so the wait loops of every sync thread, first attempts
        /// and retries alike, write through this one instance.
        /// </summary>
        private static NonVerboseWriter _waitForLockedFileSyncsThreadWriter = NonVerboseWriter.GetNewInstance(5, WriterType.ConsoleAndFile);
    }
}
