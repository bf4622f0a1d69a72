/*
 * Computes the run times of a repeating schedule from a base period and an offset into it. The
 * constructor splits the offset into an optional day number and a time of day. It calls Period
 * once so an unknown base throws at construction. NextRunTime finds the start of the period
 * containing the given time, adds the offset, and steps forward whole periods until the run is not
 * before that time. AddEventsInInterval chains NextRunTime across an interval.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Jallavik.FileSync.Common.Scheduler.Items
{
    /// <summary>
    /// A repeating time: a base period ("ByMinute", "Hourly", "Daily", "Weekly", "Monthly") and
    /// an offset into it, e.g. ("Daily", "1:05:00 AM") or ("Weekly", "5, 2:27:00 AM"), where the
    /// number before the comma is the day of the week (0 = Sunday) or of the month (1 = first).
    /// </summary>
    [Serializable]
    public class ScheduledTime : IScheduledItem
    {
        private readonly string _base;
        private readonly int _day;
        private readonly TimeSpan _time;

        public ScheduledTime(string StrBase, string StrOffset)
        {
            _base = StrBase.Trim();
            string offset = StrOffset.Trim();
            int comma = offset.IndexOf(',');
            if (comma >= 0)
            {
                // The number before the comma is the day; without a comma, _day stays 0.
                _day = int.Parse(offset.Substring(0, comma).Trim(), CultureInfo.InvariantCulture);
                offset = offset.Substring(comma + 1).Trim();
            }
            // A space or colon means a clock time, e.g. "2:27:00 AM" gives 02:27:00. Otherwise the
            // text is a count of seconds, e.g. "90" gives 00:01:30. Both are parsed with the
            // invariant culture.
            _time = offset.IndexOf(' ') >= 0 || offset.Split(':').Length > 1
                ? DateTime.Parse(offset, CultureInfo.InvariantCulture).TimeOfDay
                : TimeSpan.FromSeconds(double.Parse(offset, CultureInfo.InvariantCulture));
            // The result is discarded; the call only makes an unknown base throw here rather than
            // at the first lookup.
            Period(DateTime.Now);
        }

        public void AddEventsInInterval(DateTime Begin, DateTime End, List<DateTime> List)
        {
            // The first lookup admits Begin itself. Each later one excludes the previous time, so
            // the loop always moves forward.
            for (DateTime next = NextRunTime(Begin, true); next < End; next = NextRunTime(next, false))
            {
                List.Add(next);
            }
        }

        public DateTime NextRunTime(DateTime time, bool AllowExact)
        {
            DateTime start = PeriodStart(time);
            DateTime run = start + Offset(start);
            // For example, Daily at 1:05 AM asked at 3:00 PM: the start is midnight, the run at
            // 1:05 AM is earlier, so one day is added and the next day's 1:05 AM is returned.
            while (run < time || (run == time && !AllowExact))
            {
                start = start.Add(Period(start));
                run = start + Offset(start);
            }
            return run;
        }

        private DateTime PeriodStart(DateTime time)
        {
            switch (_base.ToLowerInvariant())
            {
                case "byminute": return new DateTime(time.Year, time.Month, time.Day, time.Hour, time.Minute, 0);
                case "hourly": return new DateTime(time.Year, time.Month, time.Day, time.Hour, 0, 0);
                case "daily": return time.Date;
                case "weekly": return time.Date.AddDays(-(int)time.DayOfWeek);
                // Any base not named above, "monthly" included, starts at the first of the month.
                default: return new DateTime(time.Year, time.Month, 1);
            }
        }

        private TimeSpan Period(DateTime start)
        {
            switch (_base.ToLowerInvariant())
            {
                case "byminute": return TimeSpan.FromMinutes(1);
                case "hourly": return TimeSpan.FromHours(1);
                case "daily": return TimeSpan.FromDays(1);
                case "weekly": return TimeSpan.FromDays(7);
                // The month's length is measured from its start, so January gives 31 days and a
                // non-leap February gives 28.
                case "monthly": return start.AddMonths(1) - start;
                default: throw new ArgumentException("Unknown schedule base: " + _base);
            }
        }

        private TimeSpan Offset(DateTime start)
        {
            switch (_base.ToLowerInvariant())
            {
                case "weekly": return TimeSpan.FromDays(_day) + _time;
                // Day 1 means no day offset, and 0 is treated as 1; e.g. ("Monthly", "3, 6:00")
                // runs on the 3rd at 06:00.
                case "monthly": return TimeSpan.FromDays(Math.Max(_day, 1) - 1) + _time;
                default: return _time;
            }
        }
    }
}
