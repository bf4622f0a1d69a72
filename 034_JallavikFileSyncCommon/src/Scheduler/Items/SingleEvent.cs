/*
 * A schedule item for one fixed time.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.FileSync.Common.Scheduler.Items
{
    [Serializable]
    public class SingleEvent : IScheduledItem
    {
        private DateTime _EventTime;

        public SingleEvent(DateTime eventTime)
        {
            _EventTime = eventTime;
        }

        #region IScheduledItem Members

        public void AddEventsInInterval(DateTime Begin, DateTime End, List<DateTime> List)
        {
            // The interval is half-open: an event at exactly Begin is included, and one at exactly
            // End is not.
            if(Begin <= _EventTime && End > _EventTime)
            {
                List.Add(_EventTime);
            }
        }

        /// <summary>
        /// IncludeStartTime picks &gt;= or &gt;: with the event and time both at 09:00, the result
        /// is 09:00 only when true, otherwise DateTime.MaxValue, meaning no further run.
        /// </summary>
        public DateTime NextRunTime(DateTime time, bool IncludeStartTime)
        {
            if(IncludeStartTime)
            {
                if(_EventTime >= time)
                    return _EventTime;
                return DateTime.MaxValue;
            }

            if(_EventTime > time)
                return _EventTime;
            return DateTime.MaxValue;
        }

        #endregion
    }
}
