using System;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;

namespace Jallavik.Cms.Sync.Client
{
    public class DailySchedule : HourlySchedule
    {
        /// <summary>
        /// The HourlySchedule constructor runs first and sets Recurrence to Hour and the hourly
        /// frequency; both are overridden here.
        /// </summary>
        public DailySchedule()
        {
            Recurrence = ScheduleInterval.Day;
            // Clears the inherited "1:0" hourly frequency.
            Frequency = string.Empty;
        }

        /// <summary>
        /// This is a shortcut to the _startTime property which is the basic point that will not change even as the Day_Of_Month cron setting changes day-to-day scheduling
        /// </summary>
        public int Hour
        {
            get
            {
                return _startTime.Hour;
            }
            set
            {
                // Only the hour changes, within 0 to 23; other values throw and leave the start
                // time unchanged. Milliseconds are dropped.
                if (value >= 0 && value < 24)
                {
                    _startTime = new DateTime(_startTime.Year, _startTime.Month, _startTime.Day, value, _startTime.Minute, _startTime.Second);
                }
                else
                {
                    throw new ArgumentException("Hour value should be greater than or equal to 0 and less than 24.");
                }
            }
        }
    }
}
