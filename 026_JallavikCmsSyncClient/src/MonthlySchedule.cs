/*
 * Daily schedule variant whose recurrence is monthly, with the day of month stored in the start
 * time and reported as the frequency string.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.Cms.Sync.Client
{
    public class MonthlySchedule : DailySchedule
    {
        private int _day;

        public MonthlySchedule()
            : base()
        {
            _day = 1;
            _frequency = _day.ToString();
            this.Recurrence = ScheduleInterval.MonthlyRecurrence;
        }

        public int Day
        {
            get { return _startTime.Day; }
            set 
            {
                // Values 1 to 31 pass this check, but the DateTime constructor still throws
                // ArgumentOutOfRangeException when the day does not exist in the start time's
                // month, such as 31 in April.
                if (value > 0 && value <= 31)
                {
                    _startTime = new DateTime(_startTime.Year, _startTime.Month, value, _startTime.Hour, _startTime.Minute, _startTime.Second); 
                    _frequency = value.ToString();
                }
                else
                    throw new ArgumentException("Day value must be greater than 0 and less than or equal to 31.");
            }
        }

        public override string Frequency
        {
            get
            {
                return Day.ToString();
            }
            // Assignments are ignored; set Day instead.
            set
            {
            }
        }
    }
}
