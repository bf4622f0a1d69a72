/*
 * Polls one site's sync queue on a repeating timer and runs at most one job per tick. Start and
 * Stop create and halt the timer under one lock. Each tick takes a second lock with TryEnter, so a
 * tick arriving while a job still runs returns at once instead of waiting. A tick dequeues a job,
 * checks it with JobValidator, marks it Processing and hands it to the handler chosen by its
 * parameter type. It then settles the job from the profile's last run result.
 */
using System;
using System.Threading;

using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication;
using Jallavik.Sync.Common;
using Jallavik.Sync.Entities;

namespace Jallavik.Sync.Communication
{
    public class QueueWatcher : IDisposable
    {
        private ReliableTimer _queuePeekTimer;
        private TimerCallback _queuePeekTimerElapsedHandler;
        /// <summary>
        /// Milliseconds between peeks: QueuePeekDelay is in seconds, so a delay of 5 gives 5000.
        /// </summary>
        private int timerInterval = 
                1000 * Jallavik.FileSync.Common.CommonConfig.QueuePeekDelay();

        private readonly object _stopstartSyncLock;
        private readonly object _queuePeekSyncLock;

        public string site { get; private set; }
        public bool isStarted { get; private set; }

        public QueueWatcher(string site)
        {
            this.site = site;
            this.isStarted = false;
            this._stopstartSyncLock = new object();
            this._queuePeekSyncLock = new object();
            _queuePeekTimerElapsedHandler = new TimerCallback(_queuePeekTimer_Elapsed);
        }

        public void Start()
        {
            lock (_stopstartSyncLock)
            {
                if (!this.isStarted)
                {
                    // A fresh timer is created on every start, so Start after Stop begins polling
                    // again.
                    _queuePeekTimer = new ReliableTimer(0);
                    _queuePeekTimer.Interval = timerInterval;
                    _queuePeekTimer.CallBack = _queuePeekTimerElapsedHandler;
                    _queuePeekTimer.Start(null);
                    this.isStarted = true;
                }
                else
                {
                    ConsoleWriter.WriteLine("queuing", "QueueWatcher.Start() could not start as it was already running.");
                }
            }
        }
        public void Stop()
        {
            lock (_stopstartSyncLock)
            {
                _queuePeekTimer.Stop();
                this.isStarted = false;
            }
        }

        private void _queuePeekTimer_Elapsed(object state)
        {
            if (System.Threading.Monitor.TryEnter(_queuePeekSyncLock))
            {
                try
                {

                    QueueManager qm;
                    Job job;

                    qm = new QueueManager(site);
                    job = qm.Dequeue();

                    if (JobValidator.isReady(job))
                    {
                        // Marked Processing before the handler runs, so the job is recorded as
                        // taken while the sync is underway.
                        qm.UpdateJobStatus(job.Id, JobState.Processing);
                        IJobHandler handler = JobHandlerFactory.GetHandler(site, job.Parameters.GetType());
                        try
                        {
                            handler.Process(job);
                        }
                        catch
                        {
                            // A throwing handler counts as one failed attempt; the rethrow ends
                            // the tick, and the outer catch logs it.
                            qm.UpdateJobItem(job.Id, job.RetryCount + 1, JobState.Failed);
                            throw;
                        }
                        ProfileManager pm = new ProfileManager(site);
                        ProfileEntity profile = pm.GetProfile(job.ProfileId);
                        if (profile != null)
                        {
                            // A non-empty LastRunResult means the run reported a problem, so the
                            // job is failed with its retry count raised. An empty one removes the
                            // job as Completed and updates the profile's next run time. With no
                            // profile found, the job keeps its Processing state.
                            if (!string.IsNullOrEmpty(profile.LastRunResult))
                            {
                                qm.UpdateJobItem(job.Id, job.RetryCount + 1, JobState.Failed);
                            }
                            else
                            {
                                qm.RemoveJobFromQueue(job.Id, JobState.Completed);
                                ScheduleManager sm = new ScheduleManager(site);
                                sm.UpdateNextRuntime(job.ProfileId);
                            }
                        }
                    }
                    else
                    {
                        // Jobs that are not ready but have used up their retries are dropped with
                        // their current state. For a maximum of 3, a Failed job with RetryCount 3
                        // is removed.
                        if (job != null && job.RetryCount >= Jallavik.FileSync.Common.CommonConfig.MaxQueueRetryCount())
                            qm.RemoveJobFromQueue(job.Id, job.State);
                    }
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                } // log any errors, but make sure the peek timer isn't affected.
                finally
                {
                    System.Threading.Monitor.Exit(_queuePeekSyncLock);
                }
            }
        }

        #region IDisposable Members

        public void Dispose()
        {
            if (_queuePeekTimer != null)
                _queuePeekTimer.Dispose();
        }

        #endregion
    }
}
