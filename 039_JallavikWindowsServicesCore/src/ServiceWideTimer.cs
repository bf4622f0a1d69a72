/*
 * Runs service-wide housekeeping from one ReliableTimer that fires about every second. On each
 * tick, each check asks its subsystem whether there is work and whether that work is already
 * running. HandleTimerBasedTask then compares the last completion time with a per-task interval
 * and starts the work on a background task. When that task ends it writes the current UTC time
 * back through SetLastElapsedTime. Three checks run on every tick, and four more are skipped while
 * ServiceSyncStatus reports the service is too busy. Start creates the timer and Stop stops and
 * disposes it.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication;

namespace Jallavik.WindowsServices.Core
{
    public static class ServiceWideTimer
    {
        #region Core Timer Work Actions

        private static Action ReloadConfigFileToMemoryWorkAction = null;
        private static Action FixTimeStampsForSyncedFilesWorkAction = null;
        private static Action FlushLogToFileWorkAction = null;
        private static Action SendErrorEmailsWorkAction = null;
        private static Action CleanupLBIgnoredFilesWorkAction = null;
        private static Action PushDiagnosticsEventWorkAction = null;
        private static Action CleanUpDeadESyncThreadsWorkAction = null;

        /// <summary>
        /// Tells SetLastElapsedTime which timestamp field to write; None has no field and reaches
        /// the warning branch.
        /// </summary>
        private enum ElapsedTime
        {
            None,
            LastFileTimeStampFixTime,
            LastConfigReloadTime,
            LastLogFileFlushTime,
            LastErrorEmailSendTime,
            LastLBIgnoredFilesListCleanUpTime,
            LastDiagnosticsEventPushTime,
            LastDeadESyncThreadCleanUpTime
        }

        /// <summary>
        /// Runs the work at once when it has never completed (null); otherwise it runs only when at
        /// least elapsedSecondsBoundary seconds have passed since the last completion. Example: the
        /// last flush completed at 12:00:00 UTC with a 2-second boundary, so a tick at 12:00:01.5
        /// skips it and the tick at 12:00:02 starts it.
        /// </summary>
        private static void HandleTimerBasedTask(DateTime? lastElapsedTime, int elapsedSecondsBoundary, Action workAction, ElapsedTime elapsedTimeType)
        {
            if (!lastElapsedTime.HasValue)
            {
                ExecuteTask(workAction, elapsedTimeType);
            }
            else if (lastElapsedTime.HasValue)
            {
                TimeSpan timeSinceLastCheck = (DateTime.UtcNow - lastElapsedTime.Value);

                if (timeSinceLastCheck.TotalSeconds >= elapsedSecondsBoundary)
                {
                    ExecuteTask(workAction, elapsedTimeType);
                }
            }
        }

        /// <summary>
        /// Queues the work without waiting, so the tick returns before the work finishes. The
        /// finally records UtcNow when the work ends, whether or not it succeeded, so the next
        /// interval counts from completion and a failing task waits a full interval instead of
        /// retrying each second. Because the timestamp changes only at the end, each caller's own
        /// "already running" check is what keeps a second copy from starting while one is in
        /// flight.
        /// </summary>
        private static void ExecuteTask(Action workAction, ElapsedTime elapsedTimeType)
        {
            try
            {
                TaskParallelizer.ExecuteWithoutWait(() =>
                {
                    try
                    {
                        workAction();
                    }
                    finally
                    {
                        SetLastElapsedTime(elapsedTimeType, DateTime.UtcNow);
                    }
                }, TaskCreationOptions.PreferFairness);
            }
            catch (AggregateException e)
            {
                // Only AggregateException is caught here; any other exception from queuing reaches
                // the caller's catch.
                ConsoleWriter.WriteLine(e);
            }
        }

        #endregion Core Timer Work Actions

        #region Timer Interface
        
        public static void Start()
        {
            try
            {
                // Creates the timer only when none exists, so repeated calls do not start a second
                // one; the callback fires about every 1000 ms with a null state.
                if (_commonTimer == null)
                {
                    _commonTimer = new ReliableTimer(0);
                    _commonTimer.Interval = 1000;   // 1 second
                    _commonTimer.CallBack = new TimerCallback(_commonTimer_Elapsed);
                    _commonTimer.Start(null);

                    ConsoleWriter.WriteLine("info", "Started _commonTimer");
                }
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
            }
        }

        public static void Stop()
        {
            try
            {
                if (_commonTimer != null)
                {
                    _commonTimer.Stop();
                    _commonTimer.Dispose();
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        private static ReliableTimer _commonTimer = null;
        /// <summary>
        /// Set while a tick runs, so an overlapping callback returns at once instead of queueing on
        /// the lock.
        /// </summary>
        private static Boolean _timerElapsing = false;
        private static object _timerElapsedLock = new object();

        /// <summary>
        /// UTC completion time of each task's last run; null means it has not run since the process
        /// started, so its first eligible tick starts it immediately.
        /// </summary>
        private static DateTime? _lastFileTimeStampFixTime = default(DateTime?);
        private static DateTime? _lastConfigReloadTime = default(DateTime?);
        private static DateTime? _lastLogFileFlushTime = default(DateTime?);
        private static DateTime? _lastErrorEmailSendTime = default(DateTime?);
        private static DateTime? _lastLBIgnoredFilesListCleanUpTime = default(DateTime?);
        private static DateTime? _lastDiagnosticsEventPushTime = default(DateTime?);
        private static DateTime? _lastDeadESyncThreadCleanUpTime = default(DateTime?);

        #endregion Timer Interface

        #region Core Timer Implementation

        private static void _commonTimer_Elapsed(object state)
        {
            // Lowers the priority of the thread that runs this callback so the housekeeping
            // competes less with other work.
            Thread.CurrentThread.Priority = ThreadPriority.BelowNormal;

            if (_timerElapsing)
            {
                return;
            }

            try
            {
                _timerElapsing = true;

                lock (_timerElapsedLock)
                {
                    // These three run on every tick; each check catches its own exceptions, so one
                    // failure does not stop the rest.
                    FixTimeStampsForSyncedFiles();
                    FlushLogToFile();
                    PushDiagnosticsEvent();

                    // While the service is too busy these four are skipped and their timestamps
                    // stay unchanged, so each runs on the first quiet tick past its interval.
                    if (!ServiceSyncStatus.TooBusyForDeferableTimedTasks())
                    {
                        CleanupLBIgnoredFiles();
                        SendErrorEmails();
                        CleanUpDeadESyncThreads();
                        ReloadConfigFileToMemory();
                    }
                }
            }
            finally
            {
                // Cleared in finally so an exception cannot leave the flag set and block every
                // later tick.
                _timerElapsing = false;
            }
        }

        private static void SetLastElapsedTime(ElapsedTime type, DateTime time)
        {
            switch (type)
            {
                case ElapsedTime.LastConfigReloadTime:
                    _lastConfigReloadTime = time;
                    break;
                case ElapsedTime.LastFileTimeStampFixTime:
                    _lastFileTimeStampFixTime = time;
                    break;
                case ElapsedTime.LastLogFileFlushTime:
                    _lastLogFileFlushTime = time;
                    break;
				case ElapsedTime.LastErrorEmailSendTime:
					_lastErrorEmailSendTime = time;
					break;
				case ElapsedTime.LastLBIgnoredFilesListCleanUpTime:
					_lastLBIgnoredFilesListCleanUpTime = time;
					break;
                case ElapsedTime.LastDiagnosticsEventPushTime:
                    _lastDiagnosticsEventPushTime = time;
                    break;
                case ElapsedTime.LastDeadESyncThreadCleanUpTime:
                    _lastDeadESyncThreadCleanUpTime = time;
                    break;
				default:
					DebugWriter.WriteLine("warning", string.Format("Unable to set last elapsed time for type: {0}", type));
					break;
            }
        }

        /// <summary>
        /// Pushes diagnostics at most every 2 seconds, only when something is queued and no push is
        /// in progress.
        /// </summary>
        private static void PushDiagnosticsEvent()
        {
            try
            {
                if (ServiceEventHandler.HaveAnythingToPush() && !ServiceEventHandler.PushingDiagnosticsEvent())
                {
                    HandleTimerBasedTask(_lastDiagnosticsEventPushTime, 2,
                        () => ServiceEventHandler.PushDiagnosticsEvent(),
                        ElapsedTime.LastDiagnosticsEventPushTime);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Flushes the log at most every 2 seconds, and only while no flush or disk write is
        /// already under way.
        /// </summary>
        private static void FlushLogToFile()
        {
            try
            {
                if (SimpleFileLogger.HaveAnythingToFlush() && !SimpleFileLogger.FlushingToLogFile() && !SimpleFileLogger.WritingToDisk())
                {
                    HandleTimerBasedTask(_lastLogFileFlushTime, 2,
                        () => SimpleFileLogger.FlushToLogFile(),
                        ElapsedTime.LastLogFileFlushTime);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Reloads the config at most once a minute, only after the file has changed and while no
        /// reload is running.
        /// </summary>
        private static void ReloadConfigFileToMemory()
        {
            try
            {
                if (CommonConfig.ConfigFileChanged() && !CommonConfig.CurrentlyReloading())
                {
                    HandleTimerBasedTask(_lastConfigReloadTime, 60,
                        () => CommonConfig.ReloadConfigFileToMemory(),
                        ElapsedTime.LastConfigReloadTime);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Cleans up dead sync threads at most every 300 seconds (5 minutes), only when there is
        /// something to clean.
        /// </summary>
        private static void CleanUpDeadESyncThreads()
        {
            try
            {
                if (UnhandledSyncThreadDeathHandler.HaveAnythingToCleanUp() && !UnhandledSyncThreadDeathHandler.CleaningUpDeadESyncThreads())
                {
                    HandleTimerBasedTask(_lastDeadESyncThreadCleanUpTime, 300,
                        () => { UnhandledSyncThreadDeathHandler.TimedCleanUpOfDeadESyncThreads(); },
                        ElapsedTime.LastDeadESyncThreadCleanUpTime);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Sends queued error emails at most once an hour, and only when sending is allowed.
        /// </summary>
        private static void SendErrorEmails()
        {
            try
            {
                if (SmtpClientHelper.AllowedToSend() && SmtpClientHelper.HaveAnythingToSend() && !SmtpClientHelper.SendingEmails())
                {
                    HandleTimerBasedTask(_lastErrorEmailSendTime, 3600,
                        () => { SmtpClientHelper.SendErrorEmails(); },
                        ElapsedTime.LastErrorEmailSendTime);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        private static void CleanupLBIgnoredFiles()
        {
            try
            {
                if (LoadBalancerVariables.LoadBalancingEnabled() && LoadBalancerVariables.HaveAnythingToCleanUp() && !LoadBalancerVariables.CleaningUpIgnoredFiles())
                {
                    // The interval converts configured days to seconds: a setting of 2 gives
                    // 1*24*60*60*2 = 172800 seconds, and 0 removes the wait. The cleanup runs only
                    // while load balancing is enabled.
                    HandleTimerBasedTask(_lastLBIgnoredFilesListCleanUpTime, 1 * 24 * 60 * 60 * CommonConfig.FileWatcherIgnoredFilesCleanupAgeDays(),
                        () => { LoadBalancerVariables.CleanUpIgnoredFiles(); },
                        ElapsedTime.LastLBIgnoredFilesListCleanUpTime);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        private static void FixTimeStampsForSyncedFiles()
        {
            try
            {
                if(FileTimestampFixer.HasPendingWork() && !FileTimestampFixer.CurrentlyRunningFixTimeStampsForSyncedFiles())
                {
                    // Fixes synced-file timestamps at most every 5 seconds while work is pending
                    // and no fix is running.
                    HandleTimerBasedTask(_lastFileTimeStampFixTime, 5,
                        () => { FileTimestampFixer.FixTimeStampsForSyncedFiles(); },
                        ElapsedTime.LastFileTimeStampFixTime);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        #endregion
    }
}
