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

        public string DaylightName
        {
            get { return this.zone.DaylightName; }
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
        /// The zone as an iCalendar VTIMEZONE component (TZID is the display name), with its
        /// standard time and, when it has one, its yearly daylight time rule.
        /// </summary>
        public string GetICalTimeZoneSection()
        {
            StringBuilder text = new StringBuilder();
            text.Append("BEGIN:VTIMEZONE\r\n");
            text.Append("TZID:").Append(this.DisplayName).Append("\r\n");
            System.TimeZoneInfo.AdjustmentRule rule = this.zone.GetAdjustmentRules()
                .FirstOrDefault(r => r.DateStart <= DateTime.UtcNow && r.DateEnd >= DateTime.UtcNow);
            TimeSpan standard = this.zone.BaseUtcOffset;
            if (rule == null || rule.DaylightDelta == TimeSpan.Zero)
            {
                AppendPart(text, "STANDARD", standard, standard, null);
            }
            else
            {
                TimeSpan daylight = standard + rule.DaylightDelta;
                AppendPart(text, "STANDARD", daylight, standard, rule.DaylightTransitionEnd);
                AppendPart(text, "DAYLIGHT", standard, daylight, rule.DaylightTransitionStart);
            }
            text.Append("END:VTIMEZONE\r\n");
            return text.ToString();
        }

        public override string ToString()
        {
            return this.DisplayName;
        }

        private static void AppendPart(StringBuilder text, string name, TimeSpan offsetFrom, TimeSpan offsetTo, System.TimeZoneInfo.TransitionTime? transition)
        {
            text.Append("BEGIN:").Append(name).Append("\r\n");
            DateTime start = new DateTime(1970, 1, 1);
            if (transition.HasValue)
            {
                System.TimeZoneInfo.TransitionTime t = transition.Value;
                start = new DateTime(1970, t.Month, t.IsFixedDateRule ? t.Day : 1).Add(t.TimeOfDay.TimeOfDay);
            }
            text.Append("DTSTART:").Append(start.ToString("yyyyMMdd'T'HHmmss", CultureInfo.InvariantCulture)).Append("\r\n");
            text.Append("TZOFFSETFROM:").Append(FormatOffset(offsetFrom)).Append("\r\n");
            text.Append("TZOFFSETTO:").Append(FormatOffset(offsetTo)).Append("\r\n");
            if (transition.HasValue)
            {
                System.TimeZoneInfo.TransitionTime t = transition.Value;
                text.Append("RRULE:FREQ=YEARLY;BYMONTH=").Append(t.Month);
                if (t.IsFixedDateRule)
                {
                    text.Append(";BYMONTHDAY=").Append(t.Day);
                }
                else
                {
                    text.Append(";BYDAY=").Append(t.Week == 5 ? -1 : t.Week).Append(t.DayOfWeek.ToString().Substring(0, 2).ToUpperInvariant());
                }
                text.Append("\r\n");
            }
            text.Append("END:").Append(name).Append("\r\n");
        }

        private static string FormatOffset(TimeSpan offset)
        {
            return (offset < TimeSpan.Zero ? "-" : "+") + Math.Abs(offset.Hours).ToString("00") + Math.Abs(offset.Minutes).ToString("00");
        }
    }
}
