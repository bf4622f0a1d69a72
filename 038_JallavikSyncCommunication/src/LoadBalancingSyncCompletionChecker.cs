/*
 * Polls the status of one load-balanced sync request until the background sync thread it watches
 * has finished. A JallavikServicesTimer calls TimerWork every 20 seconds. Each pass asks for the
 * status by request id, either in-process or over a WCF channel, and sets a ManualResetEvent for
 * async callers when the status is Completed or Failed. A watchdog task replaces the timer if no
 * tick has been seen within the interval. Any error sets the event, stops polling, aborts the sync
 * thread and records the failure. Callers construct the checker, call the public
 * CheckRemoteLoadBalancerSyncStatus once, and Dispose it to stop the timer.
 */
using Jallavik.FileSync.Common;
using System;
using System.Linq;
using System.Net.Sockets;
using System.ServiceModel;
using System.Threading;
using System.Threading.Tasks;
using Jallavik.Sync.SyncServices;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Load balancing sync completion checker class
    /// </summary>
    public class LoadBalancingSyncCompletionChecker : IDisposable
    {
        #region Variables
        private LoadBalancedSyncThreadParams _loadBalancerSyncThreadParams;
        private Thread _loadBalancerSyncThread;
        private ManualResetEvent _loadBalancingSyncProgressEvent;
        private LoadBalancerSyncThreadWorker _loadBalanceSyncWorker;
        private JallavikServicesTimer _serviceDataTimer = new JallavikServicesTimer();
        /// <summary>
        /// Polling interval in seconds; it is multiplied by 1000 for the timer, and the watchdog
        /// waits one second longer than this.
        /// </summary>
        private int _timerInterval = 20;
        /// <summary>
        /// Set when HandleException has already stopped polling, so Dispose does not call
        /// StopPolling a second time.
        /// </summary>
        private bool _serviceDataTimerStopped = false;
        /// <summary>
        /// Set by each real timer tick and read by the watchdog, which treats it staying false as a
        /// timer that never fired.
        /// </summary>
        private bool _checkRemoteLoadBalancerSyncStatusFired = false;
        /// <summary>
        /// Guard that makes TimerWork return at once while another pass, from the timer or the
        /// watchdog, is still in progress.
        /// </summary>
        private bool _checkRemoteLoadBalancerSyncStatusRunning = false;
        #endregion

        #region Construction/Destruction
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="input">LoadBalancedSyncThreadParams</param>
        /// <param name="loadBalancerSyncThread">Load balancing sync thread</param>
        /// <param name="loadBalancingSyncProgressEvent">Load balancing sync progress event</param>
        /// <param name="worker">LoadBalancerSyncThreadWorker class</param>
        public LoadBalancingSyncCompletionChecker(LoadBalancedSyncThreadParams input, Thread loadBalancerSyncThread,
            ManualResetEvent loadBalancingSyncProgressEvent, LoadBalancerSyncThreadWorker worker)
        {
            DebugWriter.MarkMethodEntry(WriterCategories.LOAD_BALANCING);
            _loadBalancerSyncThreadParams = input;
            _loadBalancerSyncThread = loadBalancerSyncThread;
            _loadBalancingSyncProgressEvent = loadBalancingSyncProgressEvent;
            _loadBalanceSyncWorker = worker;
            // Watchdog restarts are enabled by default; setting this to false ends the watchdog
            // loop at its next check.
            EnsureTimerFires = true;
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Timer callback; it records the tick before doing the work so the watchdog sees the timer
        /// as alive even if the poll is slow or fails.
        /// </summary>
        private void CheckRemoteLoadBalancerSyncStatus(Object stateInfo)
        {
            DebugWriter.MarkMethodEntry(WriterCategories.LOAD_BALANCING);
            _checkRemoteLoadBalancerSyncStatusFired = true;
            TimerWork(stateInfo);
        }

        private void TimerWork(Object stateInfo)
        {
            if (_checkRemoteLoadBalancerSyncStatusRunning)
                return;
            _checkRemoteLoadBalancerSyncStatusRunning = true;
            DebugWriter.MarkMethodEntry(WriterCategories.LOAD_BALANCING);
            JallavikServicesTimer serviceDataTimer = null;
            try
            {
                LoadBalanceSyncStatus sts = default(LoadBalanceSyncStatus);
                // The state array is laid out as [url, timer, LoadBalancerParameters, isAsync], as
                // built by the public CheckRemoteLoadBalancerSyncStatus; missing trailing items
                // leave their values null.
                object[] args = stateInfo as object[];
                string url = null;
                bool? isAsync = null;
                LoadBalancerParameters loadBalParams = null;
                if (args.Length > 0)
                    url = args[0].ToString();
                if (args.Length > 1)
                    serviceDataTimer = args[1] as JallavikServicesTimer;
                if (args.Length > 2)
                    loadBalParams = args[2] as LoadBalancerParameters;
                if (args.Length > 3)
                    isAsync = (bool)args[3];
                if (!string.IsNullOrEmpty(url) && serviceDataTimer != null && loadBalParams != null)
                {
                    DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, "Going to pause polling");
                    // Polling is paused for the duration of the status call and is resumed below
                    // only while the sync thread is still running.
                    serviceDataTimer.PausePolling();

                    // A local URL is answered by an in-process SiteCommunicationService instance;
                    // any other URL gets a non-streamed WCF channel.
                    if (EnvironmentHelper.IsLocalServerCall(url))
                    {
                        var service = new SiteCommunicationService();
                        sts = service.GetLoadBalanceSyncStatus(loadBalParams.Profile.RequestId);
                    }
                    else  // remote call
                    {
                        var channelManager = new ChannelManager<ISiteCommunicationChannel>();

                        try
                        {
                            ISiteCommunicationChannel channel = channelManager.GetNonStreamedChannel(url);
                            DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, "Going to: GetLoadBalanceSyncStatus()");
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                            sts = channel.GetLoadBalanceSyncStatus(loadBalParams.Profile.RequestId);
                        }
                        finally
                        {
                            // Closes the channel manager whether or not the remote call threw.
                            channelManager.Close();
                        }
                    }
                    DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, String.Format("status={0}", sts));

                    // Completed and Failed both end the wait. The event is set only when isAsync
                    // is true; if it is null or false, the event is left as it is.
                    if (sts == LoadBalanceSyncStatus.Completed || sts == LoadBalanceSyncStatus.Failed)
                    {
                        if (isAsync != null)
                            if ((bool)isAsync)
                            {
                                DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, "Going to: _loadBalancingSyncProgressEvent.Set()");
                                _loadBalancingSyncProgressEvent.Set();
                            }
                    }

                    // When this is false, the timer stays paused, so polling ends once the sync
                    // thread is done.
                    if (ThreadStillRunningOrNoThread())
                    {
                        DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, "Going to continue polling");
                        serviceDataTimer.ContinuePolling();
                    }
                    else
                    {
                        DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, "Will not continue polling because" +
                                              " worker has completed.");
                    }
                }
                else
                {
                    DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, "url OR serviceDataTimer OR loadBalParams"
                                          + " is NULL.");
                }
            }
            catch (Exception ex)
            {
                HandleException(stateInfo, serviceDataTimer, ex);
            }
            finally
            {
                _checkRemoteLoadBalancerSyncStatusRunning = false;
                DebugWriter.MarkMethodCompletion(WriterCategories.LOAD_BALANCING);
            }
        }

        /// <summary>
        /// Returns false only when both the worker and the thread are set and either the worker
        /// reports ExecutionCompleted or the thread is no longer alive. With nothing tracked, or
        /// only one of the two set, it returns true, so polling keeps going.
        /// </summary>
        private bool ThreadStillRunningOrNoThread()
        {
            // _loadBalanceSyncWorker and _loadBalancerSyncThread are expected to be either both null or both non-null
            if (_loadBalanceSyncWorker == null && _loadBalancerSyncThread == null)
            {
                return true;
            }

            if (_loadBalanceSyncWorker != null && _loadBalancerSyncThread != null)
            {
                if (_loadBalanceSyncWorker.ExecutionCompleted == false && _loadBalancerSyncThread.IsAlive)
                {
                    return true;
                }
                return false;
            }

            // This state is abd.
            return true;
        }

        /// <summary>
        /// Same test as ThreadStillRunningOrNoThread, but returns false when nothing is tracked or
        /// only one of the two is set. The watchdog loop therefore runs only while a tracked worker
        /// is truly running.
        /// </summary>
        private bool ThreadIfAliveIsStillRunning()
        {
            // _loadBalanceSyncWorker and _loadBalancerSyncThread are expected to be either both null or both non-null
            if (_loadBalanceSyncWorker == null && _loadBalancerSyncThread == null)
            {
                return false;
            }

            if (_loadBalanceSyncWorker != null && _loadBalancerSyncThread != null)
            {
                if (_loadBalanceSyncWorker.ExecutionCompleted == false && _loadBalancerSyncThread.IsAlive)
                {
                    return true;
                }
                return false;
            }

            // This state is abd.
            return false;
        }

        /// <summary>
        /// Steps run in this order: log the error, release the waiting thread, stop the timer,
        /// abort the sync thread, then record the failure. Every failure here is logged and
        /// swallowed, so the timer callback never throws.
        /// </summary>
        private void HandleException(Object stateInfo, JallavikServicesTimer serviceDataTimer, Exception ex)
        {
            try
            {
                ConsoleWriter.WriteLine(ex,stateInfo);

                // ensure that load balancing master thread does not wait to completion
                try
                {
                    if (_loadBalancingSyncProgressEvent != null)
                    {
                        // Set before anything else so that a failure in the later steps cannot
                        // leave the waiter blocked.
                        _loadBalancingSyncProgressEvent.Set();
                    }
                }
                catch (Exception ex2)
                {
                    ConsoleWriter.WriteLine(ex2);
                }

                if (serviceDataTimer != null)
                {
                    serviceDataTimer.StopPolling();
                    // Marks the timer as stopped so Dispose only disposes it.
                    _serviceDataTimerStopped = true;
                    DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, "Stopped service data timer.");
                }

                DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, "_loadBalancerSyncThread state is: " +
                                      (_loadBalancerSyncThread != null ? _loadBalancerSyncThread.ThreadState.ToString() : "null"));
                if (_loadBalancerSyncThread != null)
                {
                    // Abort is requested only for a thread that is running or blocked in a wait,
                    // sleep or join.
                    if (_loadBalancerSyncThread.ThreadState == ThreadState.Running ||
                        _loadBalancerSyncThread.ThreadState == ThreadState.WaitSleepJoin)
                    {
                        _loadBalancerSyncThread.Abort();
                        // Blocks in one-second steps until the abort request is no longer pending;
                        // the failure is recorded only after that.
                        while ((_loadBalancerSyncThread.ThreadState & ThreadState.AbortRequested) != 0)
                        {
                            Thread.Sleep(1000);
                        }
                        DebugWriter.WriteLine(WriterCategories.LOAD_BALANCING, "Aborted _loadBalancerSyncThread");

                        if (_loadBalancerSyncThreadParams != null)
                        {
                            // Saves an error status with code LOAD_BALANCE_MAIN_THREAD_ABORTED
                            // against the sync profile, naming the server and carrying the
                            // exception message.
                            SyncStatusInfoList.SaveSyncInformation(_loadBalancerSyncThreadParams.Parameters.Profile,
                                SyncStatusCode.LOAD_BALANCE_MAIN_THREAD_ABORTED,
                                _loadBalancerSyncThreadParams.Parameters.Profile.RequestState.StatusInfo,
                                StatusType.Error,
                                "Loadbalancing aborted for " + _loadBalancerSyncThreadParams.Server,
                                ex.Message);
                        }
                    }
                }
            }
            catch (Exception ex3)
            {
                ConsoleWriter.WriteLine(ex3,stateInfo);
            }
        }

        #endregion

        #region Public

        /// <summary>
        /// Gets or sets the ensure timer fires
        /// </summary>
        public bool EnsureTimerFires { get; set; }

        /// <summary>
        /// Check remote load balancer sync status starts polling timers
        /// </summary>
        /// <param name="remoteUrl">Remote url</param>
        /// <param name="isAsync">Is async value</param>
        /// <param name="loadBalParams">LoadBalanceParameter object</param>
        public void CheckRemoteLoadBalancerSyncStatus(String remoteUrl, Boolean isAsync, LoadBalancerParameters loadBalParams)
        {
            DebugWriter.MarkMethodEntry(WriterCategories.LOAD_BALANCING);
            try
            {
                // Both flags are reset so a new run does not inherit the stopped or fired state of
                // an earlier one.
                _serviceDataTimerStopped = false;
                _checkRemoteLoadBalancerSyncStatusFired = false;

                // This one array is shared with the watchdog, which swaps a new timer into index
                // 1, so later ticks receive the replacement.
                object[] parameters = new object[] { remoteUrl, _serviceDataTimer, loadBalParams, isAsync };
                // The timer is started with 20 * 1000 = 20000 ms.
                _serviceDataTimer.StartPolling(new TimerCallback(CheckRemoteLoadBalancerSyncStatus),
                    parameters, _timerInterval * 1000);

                // It is possible .Net does not honor Timer setting and in that case no timer may fire.
                // Following code is introduced to handle that scenario, to ensure that timer always fires.
                Task.Factory.StartNew(() => HandleSystemTimerFailure(parameters), TaskCreationOptions.LongRunning);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex,remoteUrl,isAsync);
                throw;
            }
            finally
            {
                DebugWriter.MarkMethodCompletion(WriterCategories.LOAD_BALANCING);
            }
        }

        /// <summary>
        /// First waits (20 + 1) * 1000 = 21000 ms. It then loops while no tick has been recorded,
        /// EnsureTimerFires is true and the sync thread is still running. Each pass disposes the
        /// current timer, starts a new one, polls once directly and sleeps another 21 seconds.
        /// </summary>
        private void HandleSystemTimerFailure(object[] parameters)
        {
            DebugWriter.MarkMethodEntry(WriterCategories.LOAD_BALANCING);
            Thread.Sleep((_timerInterval + 1) * 1000);
            while (_checkRemoteLoadBalancerSyncStatusFired == false && EnsureTimerFires && ThreadIfAliveIsStillRunning())
            {
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.LOAD_BALANCING, WriterCategories.WARNING),
                    "Timer did not fire within interval.");
                if (_serviceDataTimer != null)
                {
                    _serviceDataTimer.StopPolling();
                    _serviceDataTimer.Dispose();
                    DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.LOAD_BALANCING, WriterCategories.WARNING),
                        "Disposed faulty Timer.");
                }
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.LOAD_BALANCING, WriterCategories.WARNING),
                    "Resetting flags.");
                // The flag is cleared before the new timer starts, so only a tick from the
                // replacement timer can end the loop.
                _checkRemoteLoadBalancerSyncStatusFired = false;
                _serviceDataTimerStopped = false;
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.LOAD_BALANCING, WriterCategories.WARNING),
                    "Restarting new Timer.");
                // The old timer was disposed above and cannot be restarted, so a fresh instance
                // takes its place in the field, in the state array and in Dispose.
                _serviceDataTimer = new JallavikServicesTimer();
                parameters[1] = _serviceDataTimer;
                _serviceDataTimer.StartPolling(new TimerCallback(CheckRemoteLoadBalancerSyncStatus),
                    parameters, _timerInterval * 1000);
                // Runs one poll right away instead of waiting another interval; this direct call
                // does not set the fired flag.
                TimerWork(parameters);
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.LOAD_BALANCING, WriterCategories.WARNING),
                    "Sleeping for Timer.");
                Thread.Sleep((_timerInterval + 1) * 1000);
            }
        }

        /// <summary>
        /// IDisposable Dispose method
        /// </summary>
        public void Dispose()
        {
            // Stops polling only if HandleException has not already done so, then disposes the
            // timer and clears the field, so a second Dispose call does nothing.
            if (_serviceDataTimer != null)
            {
                if (!_serviceDataTimerStopped)
                {
                    _serviceDataTimer.StopPolling();
                    _serviceDataTimerStopped = true;
                }
                _serviceDataTimer.Dispose();
                _serviceDataTimer = null;
            }
        }
        #endregion
    }

}
