/*
 * Wraps a thread pool timer and counts live timers in a performance counter. The callback and
 * period are set through properties before Start creates the timer. Stop and Dispose release the
 * timer and decrement the counter once. The settings are kept, so Start can be called again.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Threading;

    /// <summary>
    /// A thin wrapper around System.Threading.Timer
    /// </summary>
    public class ReliableTimer : IDisposable
    {
        #region private members
        private Timer _internalTimer = null;
        private TimerCallback _callback = null;
        /// <summary>
        /// Due time in milliseconds before the first callback, fixed at construction.
        /// </summary>
        private int _startDelayTime = 0;
        private int _interval = 0;
        #endregion
        
        /// <summary>Start delays, in milliseconds, by name: CONSTANT starts the timer at once.</summary>
        public static class TIMER_TYPE
        {
            public const int CONSTANT = 0;
        }

        public ReliableTimer(int startDelayTime) 
        {
            _startDelayTime = startDelayTime;
        }

        public void Start(object state)
        {
            // CallBack and an Interval of at least 1 ms must both be set first; otherwise Start
            // logs and returns without creating a timer.
            if (_interval < 1 || _callback == null)
            {
                ConsoleWriter.WriteLineWithCallStack(String.Format("ReliableTimer could not be started because: interval='{0}' or callback=NULL.", _interval));
                return;
            }

            _internalTimer = new Timer(_callback, state, _startDelayTime, _interval);

            // raise event on peformance counter.
            if (JallavikWinServicePerfCounters.Default != null)
            {
                JallavikWinServicePerfCounters.Default.IncrementNumberOfTimersCreatedCounter();
            }
            DebugWriter.WriteLine("timer", "Created Timer");
        }

        public void Stop()
        {
            Dispose();
        }

        public void Dispose()
        {
            if (_internalTimer != null)
            {
                _internalTimer.Dispose();
                // Clearing the reference makes repeated Dispose or Stop calls do nothing, so the
                // counter drops once per created timer.
                _internalTimer = null;
                JallavikWinServicePerfCounters.Default.DecrementNumberOfTimersCreatedCounter();
            }
        }

        #region public properties

        public Timer InternalTimer
        {
            get { return _internalTimer; }
        }

        public TimerCallback CallBack
        {
            get { return _callback; }
            set { _callback = value; }
        }

        public int Interval
        {
            get
            {
                return _interval;
            }
            set
            {
                _interval = value;
                if (_internalTimer != null)
                {
                    // On a running timer, both the due time and the period become the new
                    // interval, so the next callback comes one full interval after the change, not
                    // after the start delay.
                    _internalTimer.Change(_interval, _interval);
                }
            }
        }
        #endregion
    }
}
