namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Defines a list of types for recurring events.
    /// </summary>
    public enum RecurrenceType
    {
        /// <summary>
        /// Zero is the default for an unset field and means no recurrence type has been chosen.
        /// </summary>
        None = 0, // default / illegal. No type is selected.

        /// <summary>
        /// Explicit values pin each type to a fixed number, so existing values stay stable if
        /// members are reordered.
        /// </summary>
        Daily = 1, // Daily recurring

        /// <summary>
        /// Weekly Recurrence
        /// The calendar will recur weekly on the selected days of the week
        /// and recur every user specified week.
        /// </summary>
        Weekly = 2, // Weekly Recurrence: An a specific instance of Weekly Recurrences

        /// <summary>
        /// Monthly recurrence - by day of month.
        /// The calendar will recur on a specific date of every month.
        /// </summary>
        MonthlyByDate = 3,

        /// <summary>
        /// Monthly recurrence - by day.
        /// The calendar will occur on a specific second Monday or any other day-of-week on an
        /// arbitrary month.
        /// </summary>
        MonthlyByDay = 4,

        /// <summary>
        /// Value 5 lies between the monthly types and Quarterly; keep the numbers fixed because
        /// they may already be stored.
        /// </summary>
        Yearly = 5, // Yearly reccurrence

        /// <summary>
        /// Quarterly occurrence.
        /// The calendar will recur every quarter by day-of-month only.
        /// </summary>
        Quarterly = 6,

        /// <summary>
        /// Daily on the chosen days of the week only (commerce recurrences store it with their day-of-week mask).
        /// </summary>
        DailyByWeekday = 7,

        /// <summary>
        /// The calendar's name for <see cref="None"/>: an event that happens once.
        /// </summary>
        NonRecurring = None
    }
}
