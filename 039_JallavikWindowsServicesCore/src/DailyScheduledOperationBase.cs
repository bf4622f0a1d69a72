/*
 * Runs a subclass-defined job once every 24 hours from a timer that the constructor creates and
 * starts, and also on demand through ExecuteOperation. Both paths go through
 * PerformScheduledOperation. It uses the _performingScheduledOperation flag to skip a run while
 * one is already in progress, logs any exception instead of rethrowing it, and clears the flag
 * afterwards. Dispose stops and releases the timer.
 */
using Jallavik.FileSync.Common;
using System;
using System.Threading;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Configuration;
using Jallavik.DbSync.Service;


namespace Jallavik.WindowsServices.Core
{
    public abstract class DailyScheduledOperationBase : IDisposable
    {
        protected Jallavik.FileSync.Common.ReliableTimer _cleanUpTimer;
        /// <summary>
        /// Set for the duration of a run; a second call that finds it true returns at once without
        /// doing the work.
        /// </summary>
        protected Boolean _performingScheduledOperation = false;
        /// <summary>
        /// True only while a run started by the timer callback is executing; runs through
        /// ExecuteOperation leave it false.
        /// </summary>
        protected Boolean _timerInitiated = false;

        protected DailyScheduledOperationBase()
        {
            // Timer that fires every 24 hours
            if (_cleanUpTimer == null)
            {
                _cleanUpTimer = new Jallavik.FileSync.Common.ReliableTimer(0);
                // 24 hours converts to 86,400,000 milliseconds, which fits in an int.
                _cleanUpTimer.Interval = (int)TimeSpan.FromHours(24).TotalMilliseconds;
                _cleanUpTimer.CallBack = _cleanUpTimer_Elapsed;
                _cleanUpTimer.Start(null);
                Jallavik.FileSync.Common.ConsoleWriter.WriteLine("schedule", "Started scheduled operation timer");
            }
        }

        private void _cleanUpTimer_Elapsed(object state)
        {
            // Lowers the priority of whichever thread executes the timer callback before the job
            // runs on it.
            System.Threading.Thread.CurrentThread.Priority = ThreadPriority.BelowNormal; // very low priority
            _timerInitiated = true;
            try
            {
                PerformScheduledOperation();
            }
            finally
            {
                _timerInitiated = false;
            }
        }

        public void ExecuteOperation()
        {
            PerformScheduledOperation();
        }


        private void PerformScheduledOperation()
        {
            // Checked before the flag is set, so a call arriving during a run is dropped, not
            // queued.
            if (_performingScheduledOperation == true)
            {
                DebugWriter.WriteLine("schedule", "Skipping operation as it is already in progress.");
                return;
            }

            try
            {
                _performingScheduledOperation = true;
                DebugWriter.WriteLine("schedule", "Starting scheduled operation execution.");

                SafelyPerformScheduledOperation();
            }
            catch (Exception totalException)
            {
                // Exceptions from the subclass are logged and swallowed here, so neither the timer
                // callback nor ExecuteOperation sees them.
                ConsoleWriter.WriteLine(totalException);
            }
            finally
            {
                _performingScheduledOperation = false;
                DebugWriter.WriteLine("schedule", "Finished scheduled operation execution.");
            }
        }

        protected abstract void SafelyPerformScheduledOperation();

        public void Dispose()
        {
            if (_cleanUpTimer != null)
            {
                _cleanUpTimer.Stop();
                _cleanUpTimer.Dispose();
            }
        }
    }
}
