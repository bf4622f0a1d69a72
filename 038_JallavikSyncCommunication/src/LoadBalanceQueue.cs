/*
 * Moves file-change records through three lists held in SyncStorage.ServiceState and drives one
 * background worker thread that load-balances them across validated servers. A 5-second timer
 * moves new entries from LoadBalancerQueueData into LoadBalancerQueuedWaitingData and then into
 * LoadBalancerWorkQueue, skipping entries whose change type and case-insensitive full name are
 * already queued. A second timer creates the worker or signals it through an auto-reset event; it
 * fires 60 s after Start and later every 30 s per validated server. Each worker pass waits out
 * competing syncs, snapshots the work queue, hands it to LoadBalancerQueueWorkHandler, removes the
 * processed entries and blocks again, while static events report progress and queue counts. Start
 * must run first, since the timers exist only after it.
 */
namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Framework;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
    using Microsoft.Practices.Unity.InterceptionExtension;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Net;
    using System.Threading;

    /// <summary>
    /// Lock order used throughout: LoadBalancerQueueDataSyncLock, then
    /// LoadBalancerQueuedWaitingDataSyncLock, then LoadBalancerWorkQueueSyncLock, then
    /// _currentlyLoadBalancingItemsSyncLock. Every nested lock in this class takes them in that
    /// order, so a new nested lock must follow it too. The class is static, so all state below is
    /// shared by the two timer callbacks, the single worker thread and outside callers of the
    /// public members.
    /// </summary>
    [TagAttribute("Logger")]
    [ExceptionCallHandler("Log Policy")]
    public static class LoadBalanceQueue
    {
        /// <summary>
        /// Single worker thread running LoadBalancerQueueProcessingWork. It is created the first
        /// time ActivateWorkThread finds work and is never replaced; later activations only signal
        /// waitHandle.
        /// </summary>
        private static Thread workerThread;
        /// <summary>
        /// Auto-reset signal the worker blocks on after every pass. Each Set releases one WaitOne,
        /// and the event then resets itself.
        /// </summary>
        private static System.Threading.EventWaitHandle waitHandle;
        /// <summary>
        /// Public and assignable from outside. The worker creates a LoadBalanceSync only when this
        /// is still null, so a value set earlier is used for every batch.
        /// </summary>
        public static ILoadBalanceSync _loadBalSync = null;
        /// <summary>
        /// Created by Start with a 5000 ms interval; its callback moves newly recorded changes
        /// toward the work queue.
        /// </summary>
        private static ReliableTimer _fileWatcherQueueReadTimer = null;
        /// <summary>
        /// Re-entry guard: while a queue-read callback is moving items, later ticks only refresh
        /// the waiting-data count and return.
        /// </summary>
        private static bool _fileWatcherQueueReadTimerInProgress = false;
        private static System.Threading.TimerCallback _fileWatcherQueueReadTimerElapsedHandler = null;

        /// <summary>
        /// Starts at 60000 ms. ResetThreadActivationTimerInterval later sets it to 30 s per
        /// validated server.
        /// </summary>
        private static ReliableTimer _threadActivationTimer = null;
        /// <summary>
        /// Set for the whole of a thread-activation callback, which can block for minutes inside
        /// ActivateWorkThread. Ticks that arrive meanwhile only publish counts.
        /// </summary>
        private static bool _threadActivationTimerInProgress = false;
        private static System.Threading.TimerCallback _threadActivationTimerElapsedHandler = null;

        /// <summary>
        /// One writer per recurring log message, so each repeating wait or pause line goes through
        /// its own instance.
        /// </summary>
        private static NonVerboseWriter _queueCountsWaitWriter = NonVerboseWriter.GetNewInstance(5, WriterType.Info);
        private static NonVerboseWriter _backgroundOperationWaitWriter = NonVerboseWriter.GetNewInstance(5, WriterType.Info);
        private static NonVerboseWriter _cleanQueueWaitWriter = NonVerboseWriter.GetNewInstance(5, WriterType.Info);
        private static NonVerboseWriter _pauseWorkBetweenSyncsWriter = NonVerboseWriter.GetNewInstance(5, WriterType.Info);
        private static NonVerboseWriter _waitForServiceStartWriter = NonVerboseWriter.GetNewInstance(1, WriterType.Info);
        private static NonVerboseWriter _waitWithinLBWorkThreadWriter = NonVerboseWriter.GetNewInstance(5, WriterType.Info);

        /// <summary>
        /// Loop condition of the worker. Stop clears it, but the worker only rereads it after
        /// waitHandle releases the worker's wait.
        /// </summary>
        private static bool _continueWork;
        /// <summary>
        /// Recomputed by PauseWorkBeforeLBWorkSync. On entry it means under a minute since
        /// ServiceSyncStatus.LastSyncTime, and on each recheck under 30 seconds. It is read by the
        /// pause flags and by TooSoonSinceLastSync.
        /// </summary>
        private static bool _tooSoonSinceLastSync;
        /// <summary>
        /// Guard in ActivateWorkThread, so an activation that arrives while another is still
        /// waiting for service start or for the queue to fill returns at once.
        /// </summary>
        private static bool _activatingWorkThread;
        private static object _activateWorkThreadSyncLock;
        private static object _threadActivationTimerElapsedSyncLock;

        /// <summary>
        /// Snapshot of the work queue taken at the start of a batch, and null between batches.
        /// DequeueChosenItemsFromLBWorkQueue drops from the work queue exactly the entries still in
        /// this list, matched by change type and case-insensitive file name.
        /// </summary>
        private static List<LoadBalanceQueuedFile> _currentlyLoadBalancingItems = null;
        private static object _currentlyLoadBalancingItemsSyncLock;

        /// <summary>
        /// Subscribers are called on timer or worker threads. The Raise helpers below catch and log
        /// any exception a subscriber throws.
        /// </summary>
        public static event Action<List<LoadBalanceQueuedFile>, DateTime> QueueInputCallReceivedEvent;
        public static event Action<LoadBalanceQueueEvent, DateTime, LoadBalancerWorkPauseFlags> LoadBalancerQueueProgressEvent;
        public static event Action<int, DateTime> WorkQueueCountChangedEvent;
        public static event Action<int, DateTime> QueuedWaitingDataCountChangedEvent;
        public static event Action<DateTime> DoWorkStartEvent;
        public static event Action<DateTime> DoWorkEndEvent;

        /// <summary>
        /// Each Raise helper checks for subscribers and logs a handler exception instead of letting
        /// it escape. A failing listener therefore cannot abort a timer callback or a worker batch.
        /// </summary>
        private static void RaiseDoWorkStartEvent(DateTime time)
        {
            if (DoWorkStartEvent != null)
            {
                try
                {
                    DoWorkStartEvent(time);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
            }
        }
        private static void RaiseDoWorkEndEvent(DateTime time)
        {
            if (DoWorkEndEvent != null)
            {
                try
                {
                    DoWorkEndEvent(time);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
            }
        }
        private static void RaiseWorkQueueCountChangedEvent(int workQueueCount, DateTime time)
        {
            if (WorkQueueCountChangedEvent != null)
            {
                try
                {
                    WorkQueueCountChangedEvent(workQueueCount, time);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
            }
        }
        private static void RaiseQueuedWaitingDataCountChangedEvent(int queuedWaitingDataCount, DateTime time)
        {
            if (QueuedWaitingDataCountChangedEvent != null)
            {
                try
                {
                    QueuedWaitingDataCountChangedEvent(queuedWaitingDataCount, time);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
            }
        }
        private static void RaiseQueueInputCallReceivedEvent(List<LoadBalanceQueuedFile> queueData, DateTime time)
        {
            if (QueueInputCallReceivedEvent != null)
            {
                try
                {
                    QueueInputCallReceivedEvent(queueData, time);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
            }
        }
        private static void RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent eventType, DateTime time, LoadBalancerWorkPauseFlags flags)
        {
            if (LoadBalancerQueueProgressEvent != null)
            {
                try
                {
                    LoadBalancerQueueProgressEvent(eventType, time, flags);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
            }
        }

        /// <summary>
        /// The event starts signaled. After its first pass the worker's WaitOne returns at once, so
        /// the worker makes a second pass straight away before it blocks. Both timer callbacks are
        /// bound here once, so Start reuses the same delegates every time it creates a timer.
        /// </summary>
        static LoadBalanceQueue()
        {
            _continueWork = true;
            waitHandle = new AutoResetEvent(true);

            _tooSoonSinceLastSync = false;
            _activatingWorkThread = false;
            _activateWorkThreadSyncLock = new object();
            _threadActivationTimerElapsedSyncLock = new object();

            _currentlyLoadBalancingItems = null;
            _currentlyLoadBalancingItemsSyncLock = new object();

            _continueWork = true;
            if (_fileWatcherQueueReadTimerElapsedHandler == null)
            {
                _fileWatcherQueueReadTimerElapsedHandler = new TimerCallback(_fileWatcherQueueReadTimer_Elapsed);
            }
            if (_threadActivationTimerElapsedHandler == null)
            {
                _threadActivationTimerElapsedHandler = new TimerCallback(_threadActivationTimer_Elapsed);
            }
        }

        /// <summary>
        /// Does nothing when load balancing is disabled in CommonConfig. Timers are created only if
        /// null, so a second Start adds no timers; it still republishes Initialized and both queue
        /// counts.
        /// </summary>
        public static void Start()
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);
            if (!Jallavik.FileSync.Common.CommonConfig.GetLoadBalancingEnabledFlag())
            {
                DebugWriter.WriteLine(DebugWriter.LOADBAL, "Skipping start as load balancing is not enabled for the service.");
                return;
            }

            if (_fileWatcherQueueReadTimer == null)
            {
                _fileWatcherQueueReadTimer = new ReliableTimer(ReliableTimer.TIMER_TYPE.CONSTANT);
                // The queue-read stage runs every 5 s.
                _fileWatcherQueueReadTimer.Interval = 5000;
                _fileWatcherQueueReadTimer.CallBack = _fileWatcherQueueReadTimerElapsedHandler;
                _fileWatcherQueueReadTimer.Start(null);
                ConsoleWriter.WriteLine(DebugWriter.LOADBAL, "Started _fileWatcherQueueReadTimer");
            }
            if (_threadActivationTimer == null)
            {
                _threadActivationTimer = new ReliableTimer(ReliableTimer.TIMER_TYPE.CONSTANT);
                // The first activation attempt comes after 60 s; the interval is later tuned to
                // the server count.
                _threadActivationTimer.Interval = 60000;
                _threadActivationTimer.CallBack = _threadActivationTimerElapsedHandler;
                _threadActivationTimer.Start(null);
                ConsoleWriter.WriteLine(DebugWriter.LOADBAL, "Started _threadActivationTimer_Elapsed");
            }
            // Publishes the current state so listeners see the queue sizes before any timer fires.
            RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.Initialized, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());

            lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
            {
                RaiseWorkQueueCountChangedEvent(SyncStorage.ServiceState.LoadBalancerWorkQueue.Count, DateTime.UtcNow);
            }
            lock (SyncStorage.ServiceState.LoadBalancerQueuedWaitingDataSyncLock)
            {
                RaiseQueuedWaitingDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueuedWaitingData.Count, DateTime.UtcNow);
            }

        }

        /// <summary>
        /// Also a no-op when load balancing is disabled. It disposes both timers and nulls them, so
        /// a later Start creates fresh ones. Clearing _continueWork ends the worker loop only once
        /// the worker next gets past waitHandle, and this method does not signal it.
        /// </summary>
        public static void Stop()
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);
            if (!Jallavik.FileSync.Common.CommonConfig.GetLoadBalancingEnabledFlag())
            {
                DebugWriter.WriteLine(DebugWriter.LOADBAL, "Skipping stop as load balancing is not enabled for the service.");
                return;
            }

            if (_fileWatcherQueueReadTimer != null)
            {
                _fileWatcherQueueReadTimer.Stop();
                _fileWatcherQueueReadTimer.Dispose();
                _fileWatcherQueueReadTimer = null;
            }
            // Also kill the thread activation timer. for consistency and good measure.
            if (_threadActivationTimer != null)
            {
                _threadActivationTimer.Stop();
                _threadActivationTimer.Dispose();
                _threadActivationTimer = null;
            }
            _continueWork = false;
        }

        /// <summary>
        /// Restarts whichever timers exist. Before Start or after Stop both fields are null and
        /// nothing happens.
        /// </summary>
        public static void StartQueueInputTimer(ILoadBalancingProfile detail)
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);
            if (_fileWatcherQueueReadTimer != null)
            {
                _fileWatcherQueueReadTimer.Start(null);
            }
            if (_threadActivationTimer != null)
            {
                _threadActivationTimer.Start(null);
            }
        }

        /// <summary>
        /// Pauses both timers without disposing them; StartQueueInputTimer resumes them. A worker
        /// pass that is already running is not affected.
        /// </summary>
        public static void StopQueueInputTimer(ILoadBalancingProfile detail)
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);
            if (_fileWatcherQueueReadTimer != null)
            {
                _fileWatcherQueueReadTimer.Stop();
            }
            if (_threadActivationTimer != null)
            {
                _threadActivationTimer.Stop();
            }
        }

        #region QueueInput Methods

        /// <summary>
        /// First stage of the pipeline, run on each tick. Example: QueueData holds [a.txt Changed,
        /// b.txt Created], the worker is idle and no sync is running. Both entries move to
        /// QueuedWaitingData and are removed from QueueData, state is saved, and QueueInput then
        /// copies them into the work queue.
        /// </summary>
        private static void _fileWatcherQueueReadTimer_Elapsed(object state)
        {
            // These counts are read under their own locks only for the log line. They may be stale
            // by the time the checks below run.
            int queuedWaitingDataCount = 0;
            lock (SyncStorage.ServiceState.LoadBalancerQueuedWaitingDataSyncLock)
            {
                queuedWaitingDataCount = SyncStorage.ServiceState.LoadBalancerQueuedWaitingData.Count;
            }
            int queueDataCount = 0;
            lock (SyncStorage.ServiceState.LoadBalancerQueueDataSyncLock)
            {
                queueDataCount = SyncStorage.ServiceState.LoadBalancerQueueData.Count;
            }
            _queueCountsWaitWriter.WriteLine(DebugWriter.LOADBAL, string.Format("[loadBalancerQueuedWaitingDataCount={0}, loadBalancerQueueDataCount={1}]", queuedWaitingDataCount, queueDataCount));

            if (_fileWatcherQueueReadTimerInProgress)
            {
                lock (Jallavik.FileSync.Common.SyncStorage.ServiceState.LoadBalancerQueuedWaitingDataSyncLock)
                {
                    RaiseQueuedWaitingDataCountChangedEvent(Jallavik.FileSync.Common.SyncStorage.ServiceState.LoadBalancerQueuedWaitingData.Count, DateTime.UtcNow);
                }
                return;
            }
            // If nothing new is recorded, the tick only refreshes the waiting count. Entries
            // already sitting in QueuedWaitingData are not reprocessed by such a tick.
            lock (Jallavik.FileSync.Common.SyncStorage.ServiceState.LoadBalancerQueueDataSyncLock)
            {
                if (Jallavik.FileSync.Common.SyncStorage.ServiceState.LoadBalancerQueueData.Count < 1)
                {
                    lock (Jallavik.FileSync.Common.SyncStorage.ServiceState.LoadBalancerQueuedWaitingDataSyncLock)
                    {
                        RaiseQueuedWaitingDataCountChangedEvent(Jallavik.FileSync.Common.SyncStorage.ServiceState.LoadBalancerQueuedWaitingData.Count, DateTime.UtcNow);
                    }
                    return;
                }
            }

            RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.QueueReadTimerElapsed, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());

            // While any sync, a batch, library load-balancing setup or StopLoadBalancing is
            // active, new changes stay in QueueData and are retried on a later tick.
            if (!AllowedToQueueWork("_fileWatcherQueueReadTimer_Elapsed()"))
            {
                return;
            }

            // Set only after all early returns, and cleared in finally, so an exception from the
            // move or from QueueInput still lets later ticks run.
            _fileWatcherQueueReadTimerInProgress = true;
            try
            {
                List<LoadBalanceQueuedFile> removed;
                // Move the items from queue to a waiting list from where to grab data.
                RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.AddingToLoadBalancerQueuedWaitingData, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());

                bool saveState = false;
                removed = new List<LoadBalanceQueuedFile>();
                lock (SyncStorage.ServiceState.LoadBalancerQueueDataSyncLock)
                {
                    // Each entry is added to the waiting list first. Removal happens afterwards
                    // because a List cannot be changed while foreach enumerates it.
                    foreach (LoadBalanceQueuedFile item in SyncStorage.ServiceState.LoadBalancerQueueData)
                    {
                        lock (SyncStorage.ServiceState.LoadBalancerQueuedWaitingDataSyncLock)
                        {
                            SyncStorage.ServiceState.LoadBalancerQueuedWaitingData.Add(item);
                            removed.Add(item);
                            saveState = true;
                        }
                    }
                    if (saveState)
                    {
                        for (int j = 0; j < removed.Count; j++)
                        {
                            // Removal matches by change type and case-insensitive full name.
                            // Duplicate entries for the same file and change type all go on the
                            // first match, and later passes find nothing. RemoveAll runs
                            // immediately, so the lambda reads the current value of j.
                            SyncStorage.ServiceState.LoadBalancerQueueData.RemoveAll(p => p.FileWatcherChangeType == removed[j].FileWatcherChangeType && string.Compare(p.FullFileName, removed[j].FullFileName, true) == 0);
                        }
                    }
                }
                // State is saved once, after both lists are updated and outside the queue lock.
                if (saveState)
                {
                    SyncStorage.SaveState();
                }
                // Let the requests come in while we are ready to process current requests.
                lock (SyncStorage.ServiceState.LoadBalancerQueuedWaitingDataSyncLock)
                {
                    // Subscribers get the live waiting list while its lock is held. A handler that
                    // takes another queue lock here would have to respect the lock order.
                    RaiseQueueInputCallReceivedEvent(SyncStorage.ServiceState.LoadBalancerQueuedWaitingData, DateTime.UtcNow);
                    RaiseQueuedWaitingDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueuedWaitingData.Count, DateTime.UtcNow);
                }

                // QueueInput repeats the permission check before moving waiting entries into the
                // work queue. Any exception it rethrows is logged by the catch below.
                QueueInput();
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
            }
            finally
            {
                _fileWatcherQueueReadTimerInProgress = false;
            }
        }

        /// <summary>
        /// Wakes or creates the worker. Counts are published on every tick, even when another
        /// activation is still running or work is not allowed.
        /// </summary>
        private static void _threadActivationTimer_Elapsed(object state)
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);

            lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
            {
                RaiseWorkQueueCountChangedEvent(SyncStorage.ServiceState.LoadBalancerWorkQueue.Count, DateTime.UtcNow);
            }
            lock (SyncStorage.ServiceState.LoadBalancerQueuedWaitingDataSyncLock)
            {
                RaiseQueuedWaitingDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueuedWaitingData.Count, DateTime.UtcNow);
            }

            if (_threadActivationTimerInProgress)
            {
                DebugWriter.MarkMethodCompletion(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);
                return;
            }

            // The lock admits one activation at a time. The flag lets ticks that see it set return
            // instead of queueing on this lock.
            lock (_threadActivationTimerElapsedSyncLock)
            {
                _threadActivationTimerInProgress = true;
                try
                {
                    // Same gate as the queue-read path. In particular, no activation is attempted
                    // while a batch is running (CurrentlyDoingLBWork).
                    if (!AllowedToQueueWork("ActivateWorkThread()"))
                    {
                        return;
                    }
                    RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.ActivatingWorkThread, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());
                    ActivateWorkThread();
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
                finally
                {
                    _threadActivationTimerInProgress = false;
                    DebugWriter.MarkMethodCompletion(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);
                }
            }
        }

        /// <summary>
        /// Second gate after entries have moved to the waiting list. If it fails they stay there
        /// until a later run passes both gates and QueuePertinentInfo handles them.
        /// </summary>
        private static void QueueInput()
        {
            RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.AllowingToQueueWorkCheck, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());

            if (!AllowedToQueueWork("QueueInput()"))
            {
                return;
            }

            RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.QueueingInput, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());
            QueuePertinentInfo();
        }

        #endregion QueueInput Methods

        #region ActivateWorkThread

        /// <summary>
        /// Runs on the activation timer's callback thread and can hold it for a long time. It waits
        /// for service start, and then for up to MaxTimeCounterBeforeSyncThreadActivation rounds of
        /// 10 s while the work queue fills.
        /// </summary>
        private static void ActivateWorkThread()
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);

            if (_activatingWorkThread)
            {
                DebugWriter.MarkMethodCompletion(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);
                return;
            }

            lock (_activateWorkThreadSyncLock)
            {
                _activatingWorkThread = true;
                try
                {
                    // Lets wait for some time if the Service just started and EWS Service did not initialize itself before triggering Work() as Work() could throw NExecption.
                    while (EwsMemoryState.ServiceStartCompleted == false)
                    {
                        _waitForServiceStartWriter.WriteLine(DebugWriter.LOADBAL, "Waiting for the service to start before processing work thread.");
                        // Polls once a minute with no upper bound. The activation flag stays set
                        // throughout, so other activations return.
                        Thread.Sleep(60000);
                    }

                    // Nothing to do if a batch is already running or the work queue is empty.
                    if (!ServiceSyncStatus.LoadBalanceQueue.CurrentlyDoingLBWork && QueueHasItems())
                    {
                        int lbWorkQueueCount = 0;
                        int tryCount = 0;
                        lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
                        {
                            lbWorkQueueCount = SyncStorage.ServiceState.LoadBalancerWorkQueue.Count;
                        }
                        // Batching: waits until the queue holds at least the configured minimum or
                        // the try limit is reached. Example: with minimum 10, limit 6 and a queue
                        // stuck at 3, there are six 10 s sleeps, and then the worker is started or
                        // signaled anyway with 3 entries.
                        if (lbWorkQueueCount < CommonConfig.MinWorkQueueCountBeforeSyncThreadActivation())
                        {
                            // Sleep - we want to wait a few cycles to give the queue some more items, so that
                            // processing is more efficient.
                            while (lbWorkQueueCount < CommonConfig.MinWorkQueueCountBeforeSyncThreadActivation() && tryCount < CommonConfig.MaxTimeCounterBeforeSyncThreadActivation())
                            {
                                RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.WaitingForQueueToFillUp, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());
                                Thread.Sleep(10000);
                                tryCount++;
                                lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
                                {
                                    lbWorkQueueCount = SyncStorage.ServiceState.LoadBalancerWorkQueue.Count;
                                }
                            }
                        }
                        // On the first activation the new thread begins a pass immediately,
                        // without needing waitHandle.
                        if (workerThread == null) // Take care of the situation when service shuts down abruptly before workerThread is initialized.
                        {
                            workerThread = new Thread(LoadBalancerQueueProcessingWork);
                            workerThread.Priority = ThreadPriority.BelowNormal;
                            workerThread.IsBackground = true; // There is no specific use here; its just in case we forget about making this a background thread
                            workerThread.Start();
                            DebugWriter.WriteLine(DebugWriter.LOADBAL, "LB Started work thread explicitly...", DebugWriter.DEVELOPER);
                        }
                        // Thread is waiting at the waitHandle.WaitOne()
                        else if ((workerThread.ThreadState == (ThreadState.WaitSleepJoin | ThreadState.Background)))
                        {
                            // Only runs when ThreadState is exactly WaitSleepJoin plus Background;
                            // in other states, such as Running, this activation sends no signal.
                            // Thread.Sleep inside the worker's pause loops also reports
                            // WaitSleepJoin. A Set at such a time leaves the event signaled, so
                            // the next WaitOne returns at once.
                            waitHandle.Set();
                            DebugWriter.WriteLine(DebugWriter.LOADBAL, "LB Thread was waiting, started it...", DebugWriter.DEVELOPER);
                        }
                    }
                }
                finally
                {
                    _activatingWorkThread = false;
                    DebugWriter.MarkMethodCompletion(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);
                }
            }
        }

        #endregion ActivateWorkThread

        /// <summary>
        /// Gate shared by both timer paths. It returns false, and logs through its own writer,
        /// while any of seven conditions holds. Unlike PauseWorkBeforeLBWorkSync it also checks
        /// CurrentlyDoingLBWork, so once the worker sets that flag the timer paths move nothing new
        /// toward the work queue.
        /// </summary>
        private static bool AllowedToQueueWork(string methodName)
        {
            // Don't create copy of file watcher queue if something is currently being read from the database or being synced from Client OR some syncing got paused by admin from WebUI
            if (ServiceSyncStatus.CurrentlySyncingWithServer ||
                ServiceSyncStatus.CurrentlySyncingForClient ||
                ServiceSyncStatus.LoadBalanceQueue.CurrentlyDoingLBWork ||
                ServiceSyncStatus.CurrentlySettingLibraryLoadBalancing ||
                ServiceSyncStatus.SyncOrchestratorSyncInProgress ||
                LoadBalanceSync.StopLoadBalancing ||
                ServiceSyncStatus.AnySyncsCurrentlyRunning())
            {
                _backgroundOperationWaitWriter.WriteLine(WriterCategories.Join(DebugWriter.LOADBAL, DebugWriter.WARNING), string.Format("{0} processing is paused currently. (CurrentlySyncingWithServer={1}, CurrentlySyncingForClient={2}, CurrentlyDoingLBWork={3}, SyncOrchestratorSyncInProgress={4}, StopLoadBalancing={5}, ESyncInProgress={6})",
                    methodName,
                    ServiceSyncStatus.CurrentlySyncingWithServer,
                    ServiceSyncStatus.CurrentlySyncingForClient,
                    ServiceSyncStatus.LoadBalanceQueue.CurrentlyDoingLBWork,
                    ServiceSyncStatus.SyncOrchestratorSyncInProgress,
                    LoadBalanceSync.StopLoadBalancing,
                    ServiceSyncStatus.AnySyncsCurrentlyRunning()));
                return false;
            }
            return true;
        }

        /// <summary>
        /// Second stage: copies each waiting entry into the work queue unless one with the same
        /// change type and case-insensitive full name is already there. It then removes every
        /// examined entry from the waiting list, duplicate or not. Example: work queue [a.txt
        /// Changed], waiting [A.TXT Changed, a.txt Deleted]. Only the Deleted entry is enqueued,
        /// both leave the waiting list, and the method returns true.
        /// </summary>
        private static bool QueuePertinentInfo()
        {
            bool queued = false;
            List<LoadBalanceQueuedFile> waitingItemsFullyProcessed = new List<LoadBalanceQueuedFile>();
            // We have to loop and find out if item already exists in queue or not. Can't simply put items in queue as it does not have that functionality built-in!
            try
            {
                lock (SyncStorage.ServiceState.LoadBalancerQueuedWaitingDataSyncLock)
                {
                    foreach (LoadBalanceQueuedFile queuedItem in SyncStorage.ServiceState.LoadBalancerQueuedWaitingData)
                    {
                        lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
                        {
                            // The empty-queue branch and the not-found branch enqueue the same
                            // way. The search only matters when the queue already has entries.
                            if (SyncStorage.ServiceState.LoadBalancerWorkQueue.Count == 0)
                            {
                                SyncStorage.ServiceState.LoadBalancerWorkQueue.Enqueue(queuedItem);
                                queued = true;
                                DebugWriter.WriteLine(DebugWriter.LOADBAL, String.Format("Enqueued [{0}, {1}] in internal list.", queuedItem.FullFileName, queuedItem.FileWatcherChangeType), DebugWriter.DEVELOPER);
                            }
                            else
                            {
                                LoadBalanceQueuedFile preFoundItem = SyncStorage.ServiceState.LoadBalancerWorkQueue.Where(p => p.FileWatcherChangeType == queuedItem.FileWatcherChangeType && string.Compare(p.FullFileName, queuedItem.FullFileName, true) == 0).FirstOrDefault();

                                if (preFoundItem == null)
                                {
                                    SyncStorage.ServiceState.LoadBalancerWorkQueue.Enqueue(queuedItem);
                                    queued = true;
                                    DebugWriter.WriteLine(DebugWriter.LOADBAL, String.Format("Enqueued [{0}, {1}] in internal list.", queuedItem.FullFileName, queuedItem.FileWatcherChangeType), DebugWriter.DEVELOPER);
                                }
                            }
                        }
                        // Recorded for removal afterwards, because the waiting list is being
                        // enumerated here.
                        waitingItemsFullyProcessed.Add(queuedItem);
                    }
                }
                lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
                {
                    RaiseWorkQueueCountChangedEvent(SyncStorage.ServiceState.LoadBalancerWorkQueue.Count, DateTime.UtcNow);
                }
                // Saves only if the work queue changed. The waiting-list removal below saves again
                // on its own.
                if (queued)
                {
                    SyncStorage.SaveState();
                }

                RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.QueueingPertinentInfo, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());
                // Entries are removed one by one under the waiting lock, and state is then saved
                // once.
                if (Safe.List(waitingItemsFullyProcessed))
                {
                    foreach (LoadBalanceQueuedFile item in waitingItemsFullyProcessed)
                    {
                        lock (SyncStorage.ServiceState.LoadBalancerQueuedWaitingDataSyncLock)
                        {
                            SyncStorage.ServiceState.LoadBalancerQueuedWaitingData.Remove(item);
                        }
                    }
                    SyncStorage.SaveState();
                }
                RaiseQueuedWaitingDataCountChangedEvent(SyncStorage.ServiceState.LoadBalancerQueuedWaitingData.Count, DateTime.UtcNow);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(DebugWriter.LOADBAL, ex);
                // Rethrown so the queue-read callback logs it. Because the finally clears the
                // processed list before any removal, every waiting entry stays in the waiting
                // list. Entries already enqueued are then skipped as duplicates on the next run,
                // as long as they are still in the work queue.
                throw;
            }
            finally
            {
                waitingItemsFullyProcessed.Clear();
            }

            return queued;
        }

        /// <summary>
        /// Worker thread body, one pass per signal. Each pass waits out competing syncs, snapshots
        /// the whole work queue, waits for the folder lock, fetches validated servers, runs the
        /// batch and removes the processed entries. Whatever happens, the inner finally then blocks
        /// on waitHandle until ActivateWorkThread signals again.
        /// </summary>
        private static void LoadBalancerQueueProcessingWork()
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.INFO, false);
            JallavikWinServicePerfCounters.Default.IncrementNumberOfThreadsCreatedCounter();
            // In one Work Thread, Handle One LB BATCH
            ValidatedRemoteServerListResponse validatedServerListResponse = null;
            try
            {
                while (_continueWork)
                {
                    try
                    {
                        PauseWorkBeforeLBWorkSync();

                        // Cleared before the queue check, so the copy and count accessors report
                        // nothing between batches.
                        lock (_currentlyLoadBalancingItemsSyncLock)
                        {
                            _currentlyLoadBalancingItems = null;
                        }

                        if (QueueHasItems())
                        {
                            try
                            {
                                // Set before the snapshot. While it is true, AllowedToQueueWork
                                // refuses both timer paths. The finally below always clears it and
                                // raises DoWorkEnd, including on continue or on an exception.
                                ServiceSyncStatus.LoadBalanceQueue.CurrentlyDoingLBWork = true;
                                RaiseDoWorkStartEvent(DateTime.UtcNow);

                                RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.ConvertingWorkQueueList, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());

                                lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
                                {
                                    lock (_currentlyLoadBalancingItemsSyncLock)
                                    {
                                        // Snapshot only: the queue itself stays intact until
                                        // DequeueChosenItemsFromLBWorkQueue, so entries that
                                        // arrive during the batch are kept.
                                        _currentlyLoadBalancingItems = SyncStorage.ServiceState.LoadBalancerWorkQueue.ToList<LoadBalanceQueuedFile>();
                                    }
                                }

                                // The snapshot field is assigned only on this thread, so the
                                // reference used for the profile and the handlers stays the same
                                // for the whole pass.
                                LoadBalancingProfile profile = new LoadBalancingProfile(_currentlyLoadBalancingItems);

                                // Wait as some other server is syncing the same set
                                // of folders currently. We don't want to sync
                                // same set of folders together, all the time.
                                WaitForLocalFileSyncKnowledgeToGetUnlocked(profile);

                                // Rechecked after the possibly long wait above; an empty snapshot
                                // skips the batch.
                                bool haveLoadBalancingItems = false;
                                lock (_currentlyLoadBalancingItemsSyncLock)
                                {
                                    haveLoadBalancingItems = (_currentlyLoadBalancingItems != null && _currentlyLoadBalancingItems.Count > 0);
                                }

                                if (haveLoadBalancingItems)
                                {
                                    if (_loadBalSync == null)
                                    {
                                        _loadBalSync = new LoadBalanceSync();
                                    }

                                    RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.GettingValidatedRemoteServerList, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());

                                    DebugWriter.WriteLine(DebugWriter.LOADBAL, "Going to call GetValidatedRemoteServerList() method.");
                                    validatedServerListResponse = _loadBalSync.GetValidatedRemoteServerList(_currentlyLoadBalancingItems);

                                    // Runs before the empty-list check. With zero servers the
                                    // interval is left unchanged.
                                    ResetThreadActivationTimerInterval(validatedServerListResponse);

                                    if (!Safe.List(validatedServerListResponse.ServerNames))
                                    {
                                        DebugWriter.WriteLine(DebugWriter.WARNING, "Returning as there are no validated LB servers available.");
                                        // continue still runs both finally blocks.
                                        // CurrentlyDoingLBWork is cleared and the worker blocks on
                                        // waitHandle before the loop condition is checked. The
                                        // work queue is untouched, so the same entries are tried
                                        // on the next signal.
                                        continue;
                                    }

                                    // Lets the work handler report its own stages through the same
                                    // progress event, with the current pause flags attached.
                                    Action<LoadBalanceQueueEvent> progressCallback = (queueEvent) =>
                                     {
                                         RaiseLoadBalancerQueueProgressEvent(queueEvent, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());
                                     };

                                    try
                                    {
                                        // local-start - _currentlyLoadBalancingItems can be empty after it's handed over to the notification handler. But in any case, the below LoadBalanceWork() method works off a copy of the given list. So, it doesn't matter.
                                        LoadBalancerNotificationStrategyLocalHandler.OnBeforeRunStart(_currentlyLoadBalancingItems, profile, validatedServerListResponse.ServerNames);
                                        LoadBalancerQueueWorkHandler.StartLoadBalancing(validatedServerListResponse.ServerNames, progressCallback, validatedServerListResponse.SiteConfigDataLookUpByFolderPath, _currentlyLoadBalancingItems, profile);

                                        // local-end
                                        LoadBalancerNotificationStrategyLocalHandler.OnAfterRunComplete(_currentlyLoadBalancingItems, profile, validatedServerListResponse.ServerNames);

                                        // Only reached after OnAfterRunComplete returns. On an
                                        // exception the work queue keeps every entry, the error
                                        // hook runs, and the exception is rethrown to the loop's
                                        // catch, which logs it.
                                        DequeueChosenItemsFromLBWorkQueue();
                                    }
                                    catch (Exception ex)
                                    {
                                        ConsoleWriter.WriteLine(ex);
                                        // local-end
                                        LoadBalancerNotificationStrategyLocalHandler.OnAfterRunError(ex, _currentlyLoadBalancingItems, profile, validatedServerListResponse.ServerNames);
                                        throw;
                                    }
                                }
                            }
                            finally
                            {
                                ServiceSyncStatus.LoadBalanceQueue.CurrentlyDoingLBWork = false;
                                RaiseDoWorkEndEvent(DateTime.UtcNow);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Catches everything from one pass so the loop keeps running. The finally
                        // then blocks until the next signal.
                        ConsoleWriter.WriteLine(ex);
                    }
                    finally
                    {
                        // ALWAYS STOP and Wait For Next Signal - VERY IMPORTANT TO AVOID RUNAWAY THREADS / HIGH CPU
                        MarkLoadBalancerQueueProcessingWorkAsCompleted();
                    }

                }
            }

            finally
            {
                // Runs only when the loop ends: after Stop cleared _continueWork and a later
                // signal released the final wait, or when the wait itself throws.
                DebugWriter.MarkMethodCompletion(DebugWriter.LOADBAL, DebugWriter.INFO, false);
                JallavikWinServicePerfCounters.Default.DecrementNumberOfThreadsCreatedCounter();
            }
        }

        /// <summary>
        /// Polls once a minute, with no limit, while LoadBalancingLockManager, given the local host
        /// name and the profile, reports a sync of the same folders. CurrentlyDoingLBWork stays
        /// true meanwhile, so the timer paths stay paused too.
        /// </summary>
        private static void WaitForLocalFileSyncKnowledgeToGetUnlocked(LoadBalancingProfile profile)
        {
            while (LoadBalancingLockManager.IsAnybodySyncingSameSetOfFoldersLocally(false, Dns.GetHostName(), profile))
            {
                _waitWithinLBWorkThreadWriter.WriteLine(WriterCategories.Join(DebugWriter.WARNING, DebugWriter.LOADBAL), "Waiting as some other server is syncing the same set of folders currently.");
                Thread.Sleep(60000);
            }
        }

        /// <summary>
        /// The interval is 30 s per validated server, in milliseconds. One server gives 30000, two
        /// give 60000 (the Start value, so no restart), and five give 150000. The timer is
        /// restarted only when the value changes, so repeated batches with the same server count do
        /// not keep postponing the next activation.
        /// </summary>
        private static void ResetThreadActivationTimerInterval(ValidatedRemoteServerListResponse validatedServerListResponse)
        {
            // Schedule activation of Worker Thread depending on how many servers there are.
            // Otherwise you get Too Many Signals to the Worker thread.
            if (validatedServerListResponse.ServerNames.Count > 0)
            {
                var minutesIntoAnInterval = 30 * validatedServerListResponse.ServerNames.Count;
                var intervalInMilliSeconds = 1000 * minutesIntoAnInterval;
                if (_threadActivationTimer.Interval != intervalInMilliSeconds)
                {
                    _threadActivationTimer.Stop();
                    _threadActivationTimer.Interval = intervalInMilliSeconds;
                    _threadActivationTimer.Start(null);
                    DebugWriter.WriteLine(DebugWriter.LOADBAL, "****************************************************************************************");
                    DebugWriter.WriteLine(DebugWriter.LOADBAL, String.Format("Reset the thread activation timer interval to {0} seconds", minutesIntoAnInterval));
                    DebugWriter.WriteLine(DebugWriter.LOADBAL, "****************************************************************************************");
                }
            }
        }

        /// <summary>
        /// Empties the work queue and re-enqueues only the entries missing from the snapshot.
        /// Example: snapshot [a, b] and queue [a, b, c], because c arrived during the batch; a and
        /// b are dropped and c is kept. Entries the handlers removed from the snapshot list are
        /// kept for the next batch.
        /// </summary>
        private static void DequeueChosenItemsFromLBWorkQueue()
        {
            // Remove Processed LB Items from the actual persisted Queue
            List<LoadBalanceQueuedFile> itemsToKeep = new List<LoadBalanceQueuedFile>();
            RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.GettingNotProcessedList, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());

            lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
            {
                while (SyncStorage.ServiceState.LoadBalancerWorkQueue.Count > 0)
                {
                    LoadBalanceQueuedFile deQueuedLBItem = SyncStorage.ServiceState.LoadBalancerWorkQueue.Dequeue();
                    RaiseWorkQueueCountChangedEvent(SyncStorage.ServiceState.LoadBalancerWorkQueue.Count, DateTime.UtcNow);

                    try
                    {
                        lock (_currentlyLoadBalancingItemsSyncLock)
                        {
                            // Matches by change type and case-insensitive full name, so every
                            // queue entry equal to a snapshot entry is dropped, duplicates
                            // included.
                            if (_currentlyLoadBalancingItems.Where(p => p.FileWatcherChangeType == deQueuedLBItem.FileWatcherChangeType && string.Compare(p.FullFileName, deQueuedLBItem.FullFileName, true) == 0).FirstOrDefault() == null)
                            {
                                itemsToKeep.Add(deQueuedLBItem);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                    }
                }
            }

            // Kept entries are re-enqueued outside the lock, in their original relative order.
            AddItemsToLoadBalancerWorkQueue(itemsToKeep);
        }

        /// <summary>
        /// No-op for null or empty input. Otherwise it enqueues each entry under its own lock
        /// acquisition, then saves state once and publishes the new count.
        /// </summary>
        private static void AddItemsToLoadBalancerWorkQueue(List<LoadBalanceQueuedFile> items)
        {
            if (items == null || items.Count == 0)
            {
                return;
            }
            foreach (LoadBalanceQueuedFile itemNotBreachCriticalPoint in items)
            {
                lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
                {
                    SyncStorage.ServiceState.LoadBalancerWorkQueue.Enqueue(itemNotBreachCriticalPoint);
                }
            }
            SyncStorage.SaveState();
            lock (SyncStorage.ServiceState.LoadBalancerWorkQueueSyncLock)
            {
                RaiseWorkQueueCountChangedEvent(SyncStorage.ServiceState.LoadBalancerWorkQueue.Count, DateTime.UtcNow);
            }
        }

        /// <summary>
        /// Blocks the worker until waitHandle is set. Because the event auto-resets, one Set
        /// releases one pass, and a Set made while the worker was busy releases the next wait at
        /// once.
        /// </summary>
        private static void MarkLoadBalancerQueueProcessingWorkAsCompleted()
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);
            DebugWriter.WriteLine(DebugWriter.LOADBAL, "Waiting for next signal.");
            RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.WaitingForNextSignal, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());

            // Tell the thread to stop and Wait
            waitHandle.WaitOne();
        }

        /// <summary>
        /// Blocks the worker, polling every 10 s, until no sync, library setup or StopLoadBalancing
        /// is active and the last sync is old enough. On entry "too soon" means under 1 minute;
        /// each recheck uses 30 s. Example: the last sync was 45 s ago, so the flag is true. After
        /// one 10 s sleep it is 55 s, above 30, and the loop ends if nothing else holds. With no
        /// LastSyncTime the flag stays false.
        /// </summary>
        private static void PauseWorkBeforeLBWorkSync()
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);

            _tooSoonSinceLastSync = false;
            if (ServiceSyncStatus.LastSyncTime != null)
            {
                _tooSoonSinceLastSync = (DateTime.UtcNow - ServiceSyncStatus.LastSyncTime.Value).TotalMinutes < 1;
            }

            try
            {
                // This while loop will stop us the infinite loop of queue Unreads, duplicate syncs and other sync issues
                while (
                    ServiceSyncStatus.CurrentlySyncingForClient ||
                    ServiceSyncStatus.CurrentlySyncingWithServer ||
                    ServiceSyncStatus.SyncOrchestratorSyncInProgress ||
                    ServiceSyncStatus.CurrentlySettingLibraryLoadBalancing ||
                    _tooSoonSinceLastSync ||
                    LoadBalanceSync.StopLoadBalancing ||
                    ServiceSyncStatus.AnySyncsCurrentlyRunning())
                {
                    RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.PausingWorkBetweenSyncs, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());
                    // Status flag seen by other components while paused. The finally always clears
                    // it and raises ContinuingWorkBetweenSyncs, even when there was no pause.
                    LoadBalancerStatus.WorkPausedBeforeLBQueueSyncRunsAgain = true;
                    _pauseWorkBetweenSyncsWriter.WriteLine(String.Format("Paused Work() as CurrentlySyncingWithServer={0}, CurrentlySyncingForClient={1}, SyncOrchestratorSyncInProgress={2}, TooSoonSinceLastSync={3}, StopLoadBalancing={4}, ESyncInProgress={5}, CurrentlySettingLibraryLoadBalancing={6}",
                                                                        ServiceSyncStatus.CurrentlySyncingWithServer,
                                                                        ServiceSyncStatus.CurrentlySyncingForClient,
                                                                        ServiceSyncStatus.SyncOrchestratorSyncInProgress,
                                                                        _tooSoonSinceLastSync,
                                                                        LoadBalanceSync.StopLoadBalancing,
                                                                        ServiceSyncStatus.AnySyncsCurrentlyRunning(),
                                                                        ServiceSyncStatus.CurrentlySettingLibraryLoadBalancing));
                    Thread.Sleep(10 * 1000);
                    if (ServiceSyncStatus.LastSyncTime != null)
                    {
                        _tooSoonSinceLastSync = (DateTime.UtcNow - ServiceSyncStatus.LastSyncTime.Value).TotalSeconds < 30;
                    }
                }
            }
            finally
            {
                LoadBalancerStatus.WorkPausedBeforeLBQueueSyncRunsAgain = false;
                RaiseLoadBalancerQueueProgressEvent(LoadBalanceQueueEvent.ContinuingWorkBetweenSyncs, DateTime.UtcNow, CreateLoadBalancerWorkPauseFlags());
            }
        }

        /// <summary>
        /// Snapshot of the current pause conditions attached to every progress event. The values
        /// are read at call time, and AnySyncsCurrentlyRunning is evaluated on each call.
        /// </summary>
        private static LoadBalancerWorkPauseFlags CreateLoadBalancerWorkPauseFlags()
        {
            return new LoadBalancerWorkPauseFlags()
            {
                CurrentlySyncingWithServer = ServiceSyncStatus.CurrentlySyncingWithServer,
                CurrentlySyncingForClient = ServiceSyncStatus.CurrentlySyncingForClient,
                SyncOrchestratorSyncInProgress = ServiceSyncStatus.SyncOrchestratorSyncInProgress,
                TooSoonSinceLastSync = _tooSoonSinceLastSync,
                LoadBalancingStopped = LoadBalanceSync.StopLoadBalancing,
                SyncsCurrentlyRunning = ServiceSyncStatus.AnySyncsCurrentlyRunning(),
                CurrentlySettingLoadBalancingOnOrOff = ServiceSyncStatus.CurrentlySettingLibraryLoadBalancing
            };
        }

        /// <summary>
        /// Quick check made without the work-queue lock. The worker still tests the snapshot it
        /// copies under the lock for emptiness.
        /// </summary>
        public static bool QueueHasItems()
        {
            if (SyncStorage.ServiceState.LoadBalancerWorkQueue.Count > 0)
                return true;

            return false;
        }

        /// <summary>
        /// Only logs; no queue is cleared, whatever the profile.
        /// </summary>
        public static void EmptyQueue(ILoadBalancingProfile detail)
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.INFO, false);
            DebugWriter.WriteLine(DebugWriter.LOADBAL, "Returning as no need to empty queue.");
        }

        /// <summary>
        /// Disposes the signal and both timers but leaves the fields set. A later Start therefore
        /// finds non-null timers and creates none.
        /// </summary>
        public static void Dispose()
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LOADBAL, DebugWriter.DEVELOPER, false);

            if (waitHandle != null)
            {
                waitHandle.Dispose();
            }
            if (_fileWatcherQueueReadTimer != null)
            {
                _fileWatcherQueueReadTimer.Dispose();
            }
            if (_threadActivationTimer != null)
            {
                _threadActivationTimer.Dispose();
            }
        }

        /// <summary>
        /// Value from the worker's most recent pause check. It is false until that check first
        /// finds a recent sync.
        /// </summary>
        public static bool TooSoonSinceLastSync
        {
            get
            {
                return _tooSoonSinceLastSync;
            }
        }

        /// <summary>
        /// This method returns a list of items that is being load balanced right now. (an empty collection instead of null)
        /// </summary>
        public static List<LoadBalanceQueuedFile> GetCurrentlyLoadBalancingItemsCopy()
        {
            // The copy is made under the lock, so callers can enumerate it while the worker runs.
            // Only the list is new; the LoadBalanceQueuedFile objects are shared.
            lock (_currentlyLoadBalancingItemsSyncLock)
            {
                if (_currentlyLoadBalancingItems == null)
                {
                    return new List<LoadBalanceQueuedFile>();
                }
                return new List<LoadBalanceQueuedFile>(_currentlyLoadBalancingItems);
            }
        }

        /// <summary>
        /// Zero between batches, when the field is null, and also when the snapshot was empty.
        /// </summary>
        public static int GetCurrentlyLoadBalancingItemsCount()
        {
            lock (_currentlyLoadBalancingItemsSyncLock)
            {
                if (_currentlyLoadBalancingItems == null)
                {
                    return 0;
                }
                return _currentlyLoadBalancingItems.Count;
            }
        }
    }
}
