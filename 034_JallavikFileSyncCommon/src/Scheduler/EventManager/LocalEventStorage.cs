/*
 * Keeps the last recorded time in memory for the life of the instance.
 */
using System;

namespace Jallavik.FileSync.Common.Scheduler.EventManager
{
    [Serializable]
    public class LocalEventStorage : IEventStorage
    {
        private DateTime _LastTime;

        public LocalEventStorage()
        {
            // DateTime.MaxValue means nothing recorded yet; the first read then stores the current
            // UTC time and returns it again on later reads.
            _LastTime = DateTime.MaxValue;
        }

        #region IEventStorage Members

        public void RecordLastTime(DateTime Time)
        {
            _LastTime = Time;
        }

        public DateTime ReadLastTime()
        {
            if(_LastTime == DateTime.MaxValue)
                _LastTime = DateTime.UtcNow;

            return _LastTime;
        }

        #endregion
    }
}
