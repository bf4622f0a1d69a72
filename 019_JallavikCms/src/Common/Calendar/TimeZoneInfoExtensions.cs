using System;

namespace Jallavik.Cms.Common.Calendar
{
    /// <summary>
    /// Time zone helpers for calendar events.
    /// </summary>
    public static class TimeZoneInfoExtensions
    {
        /// <summary>
        /// The zone's offset from UTC at the given UTC time, so daylight-saving time of that date is
        /// taken into account.
        /// </summary>
        public static TimeSpan GetUtcOffsetFromUtc(this TimeZoneInfo timeZone, DateTime utcTime)
        {
            return timeZone.ConvertUtcToTimeZone(utcTime) - utcTime;
        }
    }
}
