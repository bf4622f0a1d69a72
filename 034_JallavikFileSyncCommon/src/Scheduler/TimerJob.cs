/*
 * Runs scheduled jobs on a one-shot timer. ScheduleTimerBase keeps its job list, last run time and
 * stopped flag under one lock. Start records the current time and arms the timer for the earliest
 * next run. Each elapse advances the stored last time to now, runs every job for its times in
 * [last, now) outside the lock, then re-arms unless stopped. TimerJob expands its schedule over
 * that interval and calls its method once per time, passing the sender and that time.
 */
using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common.Scheduler.EventManager;
using Jallavik.FileSync.Common.Scheduler.MethodManager;

namespace Jallavik.FileSync.Common.Scheduler
{
    /// <summary>A schedule and the method that runs at its times.</summary>
    public class TimerJob
    {
        public TimerJob(IScheduledItem schedule, IMethodCall method)
        {
            Schedule = schedule;
            Method = method;
        }

        public IScheduledItem Schedule { get; set; }

        public IMethodCall Method { get; set; }

        public DateTime NextRunTime(DateTime time, bool IncludeStartTime)
        {
            return Schedule.NextRunTime(time, IncludeStartTime);
        }

        /// <summary>
        /// Runs the method once for each time of the schedule from begin (included) to end
        /// (excluded); an exception goes to the error handler, when there is one.
        /// </summary>
        public void Execute(object sender, DateTime begin, DateTime end, ExceptionEventHandler error)
        {
            // All times are collected before any call, so a slow method does not shift the
            // interval being run.
            List<DateTime> times = new List<DateTime>();
            Schedule.AddEventsInInterval(begin, end, times);

            foreach (DateTime time in times)
            {
                try
                {
                    Method.Execute(new EventParameterSetter(sender, time));
                }
                catch (Exception ex)
                {
                    // DynamicInvoke wraps a method's exception in TargetInvocationException, so
                    // the handler is given the inner one. Without a handler, `throw;` rethrows the
                    // wrapper as caught and ends the loop.
                    Exception inner = ex is System.Reflection.TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                    if (error == null) throw;
                    error(sender, new ExceptionEventArgs(time, inner));
                }
            }
        }
    }

    /// <summary>
    /// A timer that runs its jobs at the times of their schedules: it sleeps until the earliest
    /// next time, runs every job's times since the last run, and sleeps again.
    /// </summary>
    public class ScheduleTimerBase : IDisposable
    {
        private readonly System.Timers.Timer _timer;
        private readonly TimerJobList _jobs = new TimerJobList();
        private readonly object _sync = new object();
        private readonly IEventStorage _eventStorage = new LocalEventStorage();
        private volatile bool _stopped = true;

        public ScheduleTimerBase()
        {
            _timer = new System.Timers.Timer();
            // The timer is one-shot and re-armed only after a run finishes, so elapses cannot
            // overlap.
            _timer.AutoReset = false;
            _timer.Elapsed += Timer_Elapsed;
        }

        public event ExceptionEventHandler Error;

        public void AddJob(TimerJob Event)
        {
            lock (_sync) { _jobs.Add(Event); }
        }

        public void AddJob(IScheduledItem Schedule, Delegate f, params object[] Params)
        {
            AddJob(new TimerJob(Schedule, new DelegateMethodCall(f, Params)));
        }

        public void ClearJobs()
        {
            lock (_sync) { _jobs.Clear(); }
        }

        public void Start()
        {
            lock (_sync)
            {
                _stopped = false;
                DateTime now = DateTime.Now;
                _eventStorage.RecordLastTime(now);
                QueueNextTime(now);
            }
        }

        public void Stop()
        {
            lock (_sync)
            {
                _stopped = true;
                _timer.Stop();
            }
        }

        public void Dispose()
        {
            Stop();
            _timer.Dispose();
        }

        private void QueueNextTime(DateTime thisTime)
        {
            DateTime next = _jobs.NextRunTime(thisTime);
            // MaxValue means no job has a next time; the timer is left unarmed.
            if (next == DateTime.MaxValue) return;
            double interval = (next - DateTime.Now).TotalMilliseconds;
            // A time already past fires after 1 ms. Intervals above int.MaxValue ms are capped
            // there, and the elapse then re-queues.
            if (interval < 1) interval = 1;
            if (interval > int.MaxValue) interval = int.MaxValue;
            _timer.Interval = interval;
            _timer.Start();
        }

        private void Timer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            TimerJob[] jobs;
            DateTime last, now;
            lock (_sync)
            {
                if (_stopped) return;
                last = _eventStorage.ReadLastTime();
                now = DateTime.Now;
                // If the clock moved backwards, the interval is empty rather than reversed, so no
                // time runs twice.
                if (now < last) now = last;
                _eventStorage.RecordLastTime(now);
                jobs = _jobs.Jobs;
            }

            foreach (TimerJob job in jobs)
            {
                // Jobs run outside the lock, so AddJob and Stop are not held up by a long job.
                job.Execute(this, last, now, Error);
            }

            lock (_sync)
            {
                // A Stop during the run prevents re-arming.
                if (!_stopped) QueueNextTime(now);
            }
        }
    }
}
