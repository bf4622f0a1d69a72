/*
 * Storage that keeps nothing: RecordLastTime discards its argument and ReadLastTime always returns
 * the current UTC time.
 */
using System;

namespace Jallavik.FileSync.Common.Scheduler.EventManager
{
    [Serializable]
    public class NullEventStorage : IEventStorage
    {
        public NullEventStorage()
        {
        }

        #region IEventStorage Members

        public void RecordLastTime(DateTime Time)
        {
        }

        public DateTime ReadLastTime()
        {
            return DateTime.UtcNow;
        }

        #endregion
    }
}
