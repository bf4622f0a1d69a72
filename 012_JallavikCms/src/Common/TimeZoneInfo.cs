namespace Jallavik.Cms.Common
{
    using System;
    using System.Globalization;
    using System.Linq;
    using System.Text;

    /// <summary>
    /// A time zone as the CMS stores it (by name, such as a user's time zone): conversions between
    /// UTC and the zone's time, and its iCalendar VTIMEZONE text. Stands over the system's time zones.
    /// </summary>
    [Serializable]
    public class TimeZoneInfo
    {
        private readonly System.TimeZoneInfo zone;

        private TimeZoneInfo(System.TimeZoneInfo zone)
        {
            this.zone = zone;
        }

        public string DisplayName
        {
            get { return this.zone.DisplayName; }
        }

        public string StandardName
        {
            get { return this.zone.StandardName; }
        }

        /// <summary>The zone this machine runs in.</summary>
        public static TimeZoneInfo GetSystemTimeZone()
        {
            return new TimeZoneInfo(System.TimeZoneInfo.Local);
        }

        /// <summary>
        /// The zone named <paramref name="name"/> (its id, standard name or display name); the
        /// machine's zone when the name is empty or no zone has it.
        /// </summary>
        public static TimeZoneInfo GetTimeZoneInfo(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                return GetSystemTimeZone();
            }
            System.TimeZoneInfo found = System.TimeZoneInfo.GetSystemTimeZones().FirstOrDefault(z =>
                string.Equals(z.Id, name, StringComparison.OrdinalIgnoreCase)
                || string.Equals(z.StandardName, name, StringComparison.OrdinalIgnoreCase)
                || string.Equals(z.DisplayName, name, StringComparison.OrdinalIgnoreCase));
            if (found == null)
            {
                try
                {
                    found = System.TimeZoneInfo.FindSystemTimeZoneById(name);
                }
                catch (TimeZoneNotFoundException)
                {
                    found = System.TimeZoneInfo.Local;
                }
                catch (InvalidTimeZoneException)
                {
                    found = System.TimeZoneInfo.Local;
                }
            }
            return new TimeZoneInfo(found);
        }

        /// <summary>The time in <paramref name="timeZone"/> at the UTC time <paramref name="utcTime"/>.</summary>
        public static DateTime ConvertUtcToTimeZone(DateTime utcTime, TimeZoneInfo timeZone)
        {
            return timeZone.ConvertUtcToTimeZone(utcTime);
        }

        /// <summary>The time in this zone at the UTC time <paramref name="utcTime"/>.</summary>
        public DateTime ConvertUtcToTimeZone(DateTime utcTime)
        {
            return System.TimeZoneInfo.ConvertTimeFromUtc(DateTime.SpecifyKind(utcTime, DateTimeKind.Unspecified), this.zone);
        }

        /// <summary>The UTC time at the time <paramref name="zoneTime"/> of this zone.</summary>
        public DateTime ConvertToUtc(DateTime zoneTime)
        {
            DateTime local = DateTime.SpecifyKind(zoneTime, DateTimeKind.Unspecified);
            if (this.zone.IsInvalidTime(local))
            {
                // A time skipped by the change to daylight time is taken an hour later.
                local = local.AddHours(1);
            }
            return System.TimeZoneInfo.ConvertTimeToUtc(local, this.zone);
        }

        /// <summary>
        /// The zone as an iCalendar VTIMEZONE component (TZID is the display name): its standard
        /// time and, when it changes to daylight time this year, both yearly changes, each as
        /// "the n-th (or last) weekday of the month".
        /// </summary>
        public string GetICalTimeZoneSection()
        {
            StringBuilder text = new StringBuilder();
            text.Append("BEGIN:VTIMEZONE\r\n");
            text.Append("TZID:").Append(this.DisplayName).Append("\r\n");
            int year = DateTime.UtcNow.Year;
            System.TimeZoneInfo.AdjustmentRule rule = this.zone.GetAdjustmentRules().FirstOrDefault(r =>
                r.DaylightDelta != TimeSpan.Zero && r.DateStart.Year <= year && r.DateEnd.Year >= year);
            TimeSpan standard = this.zone.BaseUtcOffset;
            if (rule == null)
            {
                AppendPart(text, "STANDARD", new DateTime(1970, 1, 1), standard, standard, false);
            }
            else
            {
                // A rule that spans years holds floating dates; one per period (as some systems
                // give) holds the dates of its own year.
                int ruleYear = rule.DateStart.Year == rule.DateEnd.Year ? rule.DateStart.Year : year;
                TimeSpan daylight = standard + rule.DaylightDelta;
                AppendPart(text, "STANDARD", TransitionDate(rule.DaylightTransitionEnd, ruleYear), daylight, standard, true);
                AppendPart(text, "DAYLIGHT", TransitionDate(rule.DaylightTransitionStart, ruleYear), standard, daylight, true);
            }
            text.Append("END:VTIMEZONE\r\n");
            return text.ToString();
        }

        public override string ToString()
        {
            return this.DisplayName;
        }

        private static void AppendPart(StringBuilder text, string name, DateTime start, TimeSpan offsetFrom, TimeSpan offsetTo, bool yearly)
        {
            text.Append("BEGIN:").Append(name).Append("\r\n");
            text.Append("DTSTART:").Append(start.ToString("yyyyMMdd'T'HHmmss", CultureInfo.InvariantCulture)).Append("\r\n");
            text.Append("TZOFFSETFROM:").Append(FormatOffset(offsetFrom)).Append("\r\n");
            text.Append("TZOFFSETTO:").Append(FormatOffset(offsetTo)).Append("\r\n");
            if (yearly)
            {
                int week = (int)Calendar.CalendarFunctions.GetRecurrenceDayOfWeek(start);
                text.Append("RRULE:FREQ=YEARLY;BYMONTH=").Append(start.Month)
                    .Append(";BYDAY=").Append(week).Append(start.DayOfWeek.ToString().Substring(0, 2).ToUpperInvariant())
                    .Append("\r\n");
            }
            text.Append("END:").Append(name).Append("\r\n");
        }

        /// <summary>When the change happens in <paramref name="year"/>, in the local time before it.</summary>
        private static DateTime TransitionDate(System.TimeZoneInfo.TransitionTime transition, int year)
        {
            DateTime day;
            if (transition.IsFixedDateRule)
            {
                day = new DateTime(year, transition.Month, Math.Min(transition.Day, DateTime.DaysInMonth(year, transition.Month)));
            }
            else
            {
                DateTime first = new DateTime(year, transition.Month, 1);
                day = first.AddDays(((int)transition.DayOfWeek - (int)first.DayOfWeek + 7) % 7 + 7 * (transition.Week - 1));
                while (day.Month != transition.Month)
                {
                    day = day.AddDays(-7);
                }
            }
            TimeSpan time = transition.TimeOfDay.TimeOfDay;
            if (time.Seconds == 59)
            {
                // A change given as the last second before it (01:59:59) happens on the minute.
                time = time.Add(TimeSpan.FromSeconds(1));
            }
            return day.Add(time);
        }

        private static string FormatOffset(TimeSpan offset)
        {
            return (offset < TimeSpan.Zero ? "-" : "+") + Math.Abs(offset.Hours).ToString("00") + Math.Abs(offset.Minutes).ToString("00");
        }
    }
}
