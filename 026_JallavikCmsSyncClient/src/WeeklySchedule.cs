using Jallavik.FileSync.Common;
using System;

namespace Jallavik.Cms.Sync.Client
{
    // <summary>
    // Represents weekly sync schedule object.
    // </summary>
    public class WeeklySchedule : DailySchedule
    {
        /// <summary>
        /// Kept in step with Frequency through the Day setter.
        /// </summary>
        private DayOfWeek _dayOfWeek;

        // <summary>
        // Instantiates the WeeklySchedule object 
        // </summary>
        public WeeklySchedule()
        {
            // Sunday is the default day; the field is set directly, so Frequency is not updated
            // here.
            this._dayOfWeek = DayOfWeek.Sunday;
            // Marks the inherited daily schedule as recurring once a week.
            this.Recurrence = ScheduleInterval.Week;
        }

        // <summary>
        // Represents the day of the week to sync the profile.
        // </summary>
        public DayOfWeek Day
        {
            get { return this._dayOfWeek; }
            set
            {
                this._dayOfWeek = value;
                // Frequency stores the day as its number text, so Wednesday becomes "3", following
                // DayOfWeek where Sunday is 0.
                this.Frequency = GetFrequency(this._dayOfWeek);
            }
        }

        /// <summary>
        /// Turns a day into the text form held in Frequency, such as Saturday to "6".
        /// </summary>
        private string GetFrequency(DayOfWeek day)
        {
            return Convert.ToInt32(day).ToString();
        }
    }
}
