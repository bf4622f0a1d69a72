/*
 * Pairs a scheduled time with the item that produced it and caller data, and orders instances by
 * that time.
 */
using System;

namespace Jallavik.FileSync.Common.Scheduler.EventManager
{
    [Serializable]
    public class EventInstance : IComparable
    {
        public DateTime Time;
        public IScheduledItem ScheduleItem;
        public object Data;

        public EventInstance(DateTime time, IScheduledItem scheduleItem, object data)
        {
            Time = time;
            ScheduleItem = scheduleItem;
            Data = data;
        }

        #region IComparable Members

        /// <summary>
        /// Compares by time against another EventInstance or a bare DateTime; any other object,
        /// null included, counts as equal.
        /// </summary>
        public int CompareTo(object obj)
        {
            if(obj is EventInstance)
                return Time.CompareTo(((EventInstance)obj).Time);
            if(obj is DateTime)
                return Time.CompareTo((DateTime)obj);
            return 0;
        }

        #endregion
    }
}
