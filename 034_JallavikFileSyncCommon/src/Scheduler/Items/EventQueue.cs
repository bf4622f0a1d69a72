/*
 * Combines several scheduled items into one. Interval queries gather every child's times into the
 * caller's list, and the next run time is the earliest that any child reports.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.FileSync.Common.Scheduler.Items
{
    public class EventQueue : IScheduledItem
    {
        private List<IScheduledItem> _List;

        public EventQueue()
        {
            _List = new List<IScheduledItem>();
        }

        public void Add(IScheduledItem time)
        {
            _List.Add(time);
        }

        public void Clear()
        {
            _List.Clear();
        }

        #region IScheduledItem Members

        public void AddEventsInInterval(DateTime Begin, DateTime End, List<DateTime> List)
        {
            foreach(IScheduledItem item in _List)
            {
                item.AddEventsInInterval(Begin, End, List);
            }

            // The sort covers the whole list, including entries it held before the call, and
            // duplicate times from different children remain.
            List.Sort();
        }

        public DateTime NextRunTime(DateTime time, bool AllowExact)
        {
            // An empty queue, or one whose children all return DateTime.MaxValue, reports
            // DateTime.MaxValue.
            DateTime latest = DateTime.MaxValue;

            foreach(IScheduledItem item in _List)
            {
                DateTime next = item.NextRunTime(time, AllowExact);
                latest = next < latest ? next : latest;
            }

            return latest;
        }

        #endregion
    }
}
