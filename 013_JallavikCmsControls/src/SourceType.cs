namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Source of the events shown.
    /// </summary>
    public enum SourceType
    {
        /// <summary>
        /// Explicit values for the event source.
        /// </summary>
        UserCalendar = 0,
        GroupCalendar = 1,
        SystemCalendar = 2,
        Criteria = 3,
        EventList = 4
    }
}
