namespace Jallavik.Cms.Common
{
    using System;

    /// <summary>
    /// Defines the nth day of the month where the event will occur.
    /// For example: The 'second' monday of the month; in which case nth day 
    /// would be second.
    /// And events can occur on the 'first' day of the month, however, there is no 
    /// guarantee that the day chosen exists for each month. If so, that particular 
    /// month would be skipped.
    /// Alternatively, 'last' means the last day of the month.
    /// The referenced day based on this enum is used in conjunction with 
    /// RecurrenceDaysOfWeek entry.
    /// </summary>
    public enum RecurrenceDayOfMonth
    {
        /// <summary>
        /// Explicit values keep First through Fourth equal to their ordinal number, so the number
        /// can be used directly.
        /// </summary>
        First = 1, // Lazy way to make sure arguments are valid
        Second = 2,
        Third = 3,
        Fourth = 4,
        /// <summary>
        /// -1 selects the last matching day of the month rather than a fixed position, so it lies
        /// outside the 1..4 range.
        /// </summary>
        Last = -1
    }
}
