/*
 * Wraps a System.Threading.Timer that calls a callback on a fixed period, and keeps a performance
 * counter of live timers in step with it. StartPolling creates the timer. PausePolling and
 * ContinuePolling suspend and resume it. StopPolling disposes it and marks the wrapper stopped, so
 * pause and continue do nothing until StartPolling runs again. Dispose also releases the timer.
 */
using System;
using System.Threading;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    public sealed class JallavikServicesTimer : IDisposable
    {
        /// <summary>
        /// Not serialized, so a deserialized copy has no timer, and every method except
        /// StartPolling returns without acting.
        /// </summary>
        [NonSerialized]
        private Timer pollTimer;
        private int timerInterval;
        /// <summary>
        /// Set only by StopPolling and cleared by StartPolling.
        /// </summary>
        private bool threadStopped;

        public void StartPolling(TimerCallback callbackMethod, Object state, int pollCycleInMilliseconds)
        {
            DebugWriter.MarkMethodEntry("timer", DebugLevel.VERBOSE, false);
            this.threadStopped = false;
            if (callbackMethod == null)
            {
                throw (new ArgumentNullException("callbackMethod"));
            }

            if (pollCycleInMilliseconds <= 0)
            {
                throw new ArgumentException("Invalid polling interval ", "pollCycleInMilliseconds");
            }
            
            this.timerInterval = pollCycleInMilliseconds;

            // The due time equals the period, so with 5000 the first call comes after 5 s, then
            // every 5 s.
            this.pollTimer = new Timer(callbackMethod, state, pollCycleInMilliseconds, pollCycleInMilliseconds);
            JallavikWinServicePerfCounters.Default.IncrementNumberOfTimersCreatedCounter();
            DebugWriter.WriteLine("timer", "Created Timer", true, DebugLevel.VERBOSE);
        }

        public void StopPolling()
        {
            if (this.pollTimer == null) return;
            DebugWriter.MarkMethodEntry("timer", DebugLevel.VERBOSE, false);

            this.threadStopped = true;

            this.pollTimer.Dispose();
            JallavikWinServicePerfCounters.Default.DecrementNumberOfTimersCreatedCounter();
            // Clearing the field makes later StopPolling or Dispose calls skip the disposal and
            // the counter decrement.
            this.pollTimer = null;
        }

        /// <summary>
        /// Stops and restarts the timer.
        /// </summary>
        public void PausePolling()
        {
            if (!this.threadStopped)
            {
                if (this.pollTimer == null) return;
                DebugWriter.MarkMethodEntry("timer", DebugLevel.VERBOSE, true);
                if (this.pollTimer != null)
                {
                    // Infinite due time and period stop further callbacks without disposing the
                    // timer; a callback that is already running still finishes.
                    this.pollTimer.Change(Timeout.Infinite, Timeout.Infinite);
                }
            }
        }

        /// <summary>
        /// Restarts the timer from a paused state.
        /// </summary>
        public void ContinuePolling()
        {
            if (!this.threadStopped)
            {
                if (this.pollTimer == null) return;
                DebugWriter.MarkMethodEntry("timer", DebugLevel.VERBOSE, true);
                if (this.pollTimer != null)
                {
                    // Restarts with a full interval before the next call, not the time that was
                    // left.
                    this.pollTimer.Change(this.timerInterval, this.timerInterval);
                }

            }
        }

        #region IDisposable Members

        public void Dispose()
        {
            if (this.pollTimer != null)
            {
                this.pollTimer.Dispose();
                JallavikWinServicePerfCounters.Default.DecrementNumberOfTimersCreatedCounter();
            }
        }

        #endregion
    }
}
