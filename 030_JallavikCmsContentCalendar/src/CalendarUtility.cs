/*
 * Static helpers for calendar content: they parse date and time strings with fallbacks, find the
 * first, last or Nth matching weekday in a month, and format dates as compact ISO 8601 strings.
 * Each method stands alone and shares no state.
 */
using System;
using System.Collections.ObjectModel;
using System.Globalization;

namespace Jallavik.Cms.Content.Calendar
{
    class CalendarUtility
    {
        /// <summary>
        /// Private constructor stops instances; every member is static.
        /// </summary>
        private CalendarUtility()
        {
        }
        internal static DateTime GetDate(string value)
        {
            return CalendarUtility.GetDate(value, DateTime.MinValue);
        }
        /// <summary>
        /// Returns defaultValue for null, empty or unparseable input; otherwise the parsed value,
        /// adjusted to UTC when the string carries zone information.
        /// </summary>
        internal static DateTime GetDate(string value, DateTime defaultValue)
        {
            DateTime date = defaultValue;
            if (!string.IsNullOrEmpty(value))
            {
                string[] acceptedFormats = new string[] { "r", "R", "g", "M/d/yyyy h:mm tt", "M/d/yyyy h:mm:ss tt", "yyyyMMddTHHmmss", "yyyy-MM-dd", "M/d/yyyy", "M/d/yyyy " };
                if (!DateTime.TryParseExact(value, acceptedFormats, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, out date))
                {
                    // TryParseExact sets date to DateTime.MinValue on failure, so the default has
                    // to be restored here.
                    date = defaultValue;
                }
            }

            return date;
        }
        /// <summary>
        /// Empty or unparseable input gives a zero TimeSpan, since TryParse also writes zero on
        /// failure.
        /// </summary>
        internal static TimeSpan GetTimeSpan(string value)
        {
            TimeSpan time = new TimeSpan(0);
            if (!string.IsNullOrEmpty(value)) {
                TimeSpan.TryParse(value, out time);
            }
            return time;
            
        }
        /// <summary>
        /// Walks forward from the 1st to the Nth day whose weekday is in the collection. For
        /// example, with {Monday}, N=2, January 2024 (the 1st is a Monday): the 1st matches, the
        /// date steps to the 2nd, then walks to the 8th. If N is below 1, the 1st is returned.
        /// </summary>
        internal static DateTime GetNthDayOccurenceInMonth(Collection<DayOfWeek> dayOfWeek, int N, int month, int year)
        {
            DateTime date = new DateTime(year, month, 1);
            for (int index = 1; index <= N; index++)
            {
                while (!dayOfWeek.Contains(date.DayOfWeek))
                {
                    date = date.AddDays(1);
                }
                // Stepping past a match before the next search keeps the same day from being
                // counted twice; after the last match it stays put.
                if (index < N)
                {
                    date = date.AddDays(1);
                }
            }
            return date;
        }

        internal static DateTime GetFirstDayOccurenceInMonth(Collection<DayOfWeek> dayOfWeek, int month, int year)
        {
            return CalendarUtility.GetNthDayOccurenceInMonth(dayOfWeek, 1, month, year);
        }
        internal static DateTime GetFirstDayOccurenceInMonth(DayOfWeek dayOfWeek, int month, int year)
        {
            DateTime date = new DateTime(year, month, 1);
            if (date.DayOfWeek != dayOfWeek)
            {
                // Example: the 1st is a Friday (5) and Tuesday (2) is wanted, so add 7-5+2=4 days
                // to get the 5th.
                if (dayOfWeek > date.DayOfWeek)
                {
                    date = date.AddDays((int)dayOfWeek - (int)date.DayOfWeek);
                }
                else
                {
                    date = date.AddDays(7 - (int)date.DayOfWeek + (int)dayOfWeek);
                }
            }
            return date;
        }

        internal static DateTime GetLastDayOccurrenceInMonth(DayOfWeek dayOfWeek, int month, int year)
        {
            DateTime date = new DateTime(year, month, DateTime.DaysInMonth(year, month));
            if (date.DayOfWeek != dayOfWeek)
            {
                // Example: the last day is the 31st, a Wednesday (3), and Friday (5) is wanted, so
                // go back 7-(5-3)=5 days to the 26th.
                if (date.DayOfWeek > dayOfWeek)
                {
                    date = date.AddDays(0 - ((int)date.DayOfWeek - (int)dayOfWeek));
                }
                else
                {
                    date = date.AddDays(0 - (7 - ((int)dayOfWeek - (int)date.DayOfWeek)));
                }
            }
            return date;
        }

        internal static DateTime GetLastDayOccurrenceInMonth(Collection<DayOfWeek> dayOfWeek, int month, int year)
        {
            DateTime date = new DateTime(year, month, DateTime.DaysInMonth(year, month));
            // Steps back from the month's last day to the nearest day whose weekday is in the
            // collection.
            while (!dayOfWeek.Contains(date.DayOfWeek)) 
            {
                date = date.AddDays(-1);
            }
            return date;
        }

        internal static String GetUtcISODateString(DateTime date)
        {
            string dateOnlyFormatString = "yyyyMMdd";
            string dateTimeFormatString = "yyyyMMddTHHmmssZ";
            // Seconds are ignored here, so a time of 00:00:30 still gives the date-only form. The
            // Z suffix is literal text; no conversion is done.
            if (date.Hour == 0 && date.Minute == 0)
                return date.ToString(dateOnlyFormatString);
            else
                return date.ToString(dateTimeFormatString);

        }
        internal static String GetLocalISODateString(DateTime date)
        {
            string dateOnlyFormatString = "yyyyMMdd";
            string dateTimeFormatString = "yyyyMMddTHHmmss";
            if (date.Hour == 0 && date.Minute == 0)
                return date.ToString(dateOnlyFormatString);
            else
                return date.ToString(dateTimeFormatString);

        }       
    }

}
