// Stand-in for the recurrence types of the Telerik.Web.UI control suite (no package registry
// serves it): a pattern and a range as the advanced form fills them, and the rule built from both,
// written as iCalendar lines (DTSTART, DTEND, RRULE).
namespace Telerik.Web.UI
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;

    public enum RecurrenceFrequency { None, Hourly, Daily, Weekly, Monthly, Yearly }

    /// <summary>
    /// Only None and the seven single days are named here; Telerik's enum also names the combined
    /// sets for every day, weekdays and weekend days.
    /// </summary>
    [Flags]
    public enum RecurrenceDay { None = 0, Sunday = 1, Monday = 2, Tuesday = 4, Wednesday = 8, Thursday = 16, Friday = 32, Saturday = 64 }

    public class RecurrencePattern
    {
        public RecurrenceFrequency Frequency { get; set; }
        public int Interval { get; set; } = 1;
        public RecurrenceDay DaysOfWeekMask { get; set; }
        public int DayOfMonth { get; set; }
        public int Month { get; set; }
    }

    public class RecurrenceRange
    {
        public DateTime Start { get; set; }
        public TimeSpan EventDuration { get; set; }
        public DateTime RecursUntil { get; set; } = DateTime.MaxValue;
        public int MaxOccurrences { get; set; } = int.MaxValue;
    }

    public class RecurrenceRule
    {
        public RecurrencePattern Pattern { get; private set; }
        public RecurrenceRange Range { get; private set; }

        /// <summary>The rule of a pattern and range; null when the pattern does not recur.</summary>
        public static RecurrenceRule FromPatternAndRange(RecurrencePattern pattern, RecurrenceRange range)
        {
            if (pattern == null || range == null || pattern.Frequency == RecurrenceFrequency.None) return null;
            return new RecurrenceRule { Pattern = pattern, Range = range };
        }

        public override string ToString()
        {
            const string f = "yyyyMMdd'T'HHmmss'Z'";
            List<string> parts = new List<string>();
            parts.Add("FREQ=" + Pattern.Frequency.ToString().ToUpperInvariant());
            parts.Add("INTERVAL=" + Pattern.Interval.ToString(CultureInfo.InvariantCulture));
            if (Range.RecursUntil != DateTime.MaxValue) parts.Add("UNTIL=" + Range.RecursUntil.ToString(f, CultureInfo.InvariantCulture));
            if (Range.MaxOccurrences != int.MaxValue) parts.Add("COUNT=" + Range.MaxOccurrences.ToString(CultureInfo.InvariantCulture));
            if (Pattern.DaysOfWeekMask != RecurrenceDay.None)
            {
                List<string> days = new List<string>();
                foreach (RecurrenceDay d in Enum.GetValues(typeof(RecurrenceDay)))
                {
                    if (d != RecurrenceDay.None && (Pattern.DaysOfWeekMask & d) == d) days.Add(d.ToString().Substring(0, 2).ToUpperInvariant());
                }
                parts.Add("BYDAY=" + string.Join(",", days.ToArray()));
            }
            if (Pattern.DayOfMonth > 0) parts.Add("BYMONTHDAY=" + Pattern.DayOfMonth.ToString(CultureInfo.InvariantCulture));
            if (Pattern.Month > 0) parts.Add("BYMONTH=" + Pattern.Month.ToString(CultureInfo.InvariantCulture));
            return "DTSTART:" + Range.Start.ToString(f, CultureInfo.InvariantCulture) + "\r\n"
                + "DTEND:" + Range.Start.Add(Range.EventDuration).ToString(f, CultureInfo.InvariantCulture) + "\r\n"
                + "RRULE:" + string.Join(";", parts.ToArray()) + "\r\n";
        }
    }
}
