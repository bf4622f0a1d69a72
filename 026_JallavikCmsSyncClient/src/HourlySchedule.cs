using System;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;

namespace Jallavik.Cms.Sync.Client
{
    public class HourlySchedule : Schedule
    {
        /// <summary>
        /// Default frequency value assigned to every new hourly schedule.
        /// </summary>
        public const string DefaultHourlyFrequency = "1:0";

        public HourlySchedule()
        {
            // Start time is taken in UTC, matching Schedule.
            _startTime = DateTime.UtcNow;
            _frequency = HourlySchedule.DefaultHourlyFrequency;
            Recurrence = ScheduleInterval.Hour;
        }

        /// <summary>
        /// This is a shortcut to the _startTime property which is the basic point that will not change even as the Day_Of_Month cron setting changes day-to-day scheduling
        /// </summary>
        public int Minute
        {
            get
            {
                return _startTime.Minute;
            }
            set
            {
                // Only the minute changes; year, month, day, hour and second are kept. Values
                // outside 0 to 59 throw and leave the start time unchanged.
                if (value >= 0 && value < 60)
                {
                    // Milliseconds of the old start time are dropped because this DateTime
                    // constructor has no millisecond argument.
                    _startTime = new DateTime(_startTime.Year, _startTime.Month, _startTime.Day, _startTime.Hour, value, _startTime.Second);
                }
                else
                {
                    throw new ArgumentException("Minute value should be greater than or equal 0 and less than 60");
                }
            }
        }
    }
}
