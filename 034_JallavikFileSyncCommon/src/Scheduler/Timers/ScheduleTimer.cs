/*
 * Builds a timer whose scheduled items all raise one Elapsed event, by wrapping each schedule and
 * the handler into a job.
 */
using System;
using Jallavik.FileSync.Common.Scheduler.MethodManager;
using Jallavik.FileSync.Common.Scheduler.EventManager;

namespace Jallavik.FileSync.Common.Scheduler.Timers
{
    public class ReportEventArgs : EventArgs
    {
        public int ReportNo;
        public DateTime EventTime;

        public ReportEventArgs(DateTime Time, int reportNo)
        {
            EventTime = Time;
            ReportNo = reportNo;
        }
    }

    public class ScheduleTimer : ScheduleTimerBase
    {
        public void AddEvent(IScheduledItem Schedule)
        {
            // Subscribe to Elapsed before adding schedules.
            if (Elapsed == null)
                throw new ArgumentNullException("Elapsed", "member variable is null.");
            // Delegates are immutable, so only the handlers subscribed by now are captured; later
            // subscribers are not called for this job.
            AddJob(new TimerJob(Schedule, new DelegateMethodCall(Elapsed)));
        }

        public event ScheduledEventHandler Elapsed;
    }
}
