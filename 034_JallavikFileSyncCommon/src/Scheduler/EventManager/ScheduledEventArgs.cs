/*
 * Event arguments carrying only an event time.
 */
using System;

namespace Jallavik.FileSync.Common.Scheduler.EventManager
{
    [Serializable]
    public class ScheduledEventArgs : EventArgs
    {
        public DateTime EventTime;

        public ScheduledEventArgs(DateTime eventTime)
        {
            EventTime = eventTime;
        }
    }
}
