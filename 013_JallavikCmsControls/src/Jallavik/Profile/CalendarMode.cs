namespace Jallavik.Profile
{
    /// <summary>
    /// Calendar mode type.
    /// </summary>
    public enum CalendarMode
    {
        /// <summary>
        /// Event mode.
        /// </summary>
        Event,
        /// <summary>
        /// Calendar mode.
        /// </summary>
        Calendar
    }
}
