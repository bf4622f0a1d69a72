namespace Jallavik.Cms.Common
{
    using System;

    /// <summary>
    /// Defines the literal types of days of the week.
    /// </summary>
    [Flags]
    public enum RecurrenceDaysOfWeek
    {
        /// <summary>
        /// Zero means no day is selected. Flag values are powers of two so days combine with
        /// bitwise OR.
        /// </summary>
        None = 0, // Illegal

        Sunday = 1,
        Monday = 2,
        Tuesday = 4,
        Wednesday = 8,
        Thursday = 16,
        Friday = 32,
        Saturday = 64,

        /// <summary>
        /// Monday through Friday ORed: 2+4+8+16+32 = 62.
        /// </summary>
        Weekdays = Monday | Tuesday | Wednesday | Thursday | Friday,
        /// <summary>
        /// Sunday and Saturday: 1+64 = 65.
        /// </summary>
        Weekends = Sunday | Saturday,

        /// <summary>
        /// All seven bits set: 127.
        /// </summary>
        EveryDay = Sunday | Monday | Tuesday | Wednesday | Thursday | Friday | Saturday,

        /// <summary>
        /// The calendar's names for <see cref="None"/> and <see cref="EveryDay"/>.
        /// </summary>
        NoDays = None,
        All = EveryDay
    }
}
