namespace Jallavik.Cms.Controls.WebCalendarForms
{
    internal static class DataKeys
    {
        /// <summary>
        /// The DataKeys value for the event "Subject" (a.k.a. event title).
        /// </summary>
        public const string Subject = "Subject";

        /// <summary>
        /// The DataKeys value for the event "Start" (a.k.a. start date/time).
        /// </summary>
        public const string Start = "Start";

        /// <summary>
        /// The DataKeys value for the event "End" (a.k.a. end date/time).
        /// </summary>
        public const string End = "End";

        /// <summary>
        /// The DataKeys value for the event "RecurrenceRule".
        /// </summary>
        public const string RecurrenceRule = "RecurrenceRule";
        /// <summary>
        /// Value used as the key for the recurrence parent event's ID.
        /// </summary>
        public const string RecurrenceParentKey = "RecurrenceParentID";
    }
}
