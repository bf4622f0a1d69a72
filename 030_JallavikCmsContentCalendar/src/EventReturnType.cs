namespace Jallavik.Cms.Content.Calendar
{
    /// <summary>
    /// Specifies different calendar component types.
    /// </summary>
    public enum EventReturnType
    {
        /// <summary>
        /// Calendar Event
        /// </summary>
        EventDefinitions = 1,

        /// <summary>
        /// Calendar Event Variance instance
        /// </summary>
        Variances,

        /// <summary>
        /// All Calendar Component Types.
        /// </summary>
        Both
    }
}
