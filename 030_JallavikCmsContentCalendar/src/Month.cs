namespace Jallavik.Cms.Content.Calendar
{
    /// <summary>
    /// Provides enumeration to define different month.
    /// </summary>
    public enum Month
    {
        /// <summary>
        /// Indicates January month.
        /// </summary>
        January = 1,

        /// <summary>
        /// Indicates February month.
        /// </summary>
        February = 2,

        /// <summary>
        /// Indicates March month.
        /// </summary>
        March = 3,

        /// <summary>
        /// Indicates April month.
        /// </summary>
        April = 4,

        /// <summary>
        /// Indicates May month.
        /// </summary>
        May = 5,

        /// <summary>
        /// Indicates June month.
        /// </summary>
        June = 6,

        /// <summary>
        /// Indicates July month.
        /// </summary>
        July = 7,

        /// <summary>
        /// Indicates August month.
        /// </summary>
        August = 8,

        /// <summary>
        /// Indicates September month.
        /// </summary>
        September = 9,

        /// <summary>
        /// Indicates October month.
        /// </summary>
        October = 10,

        /// <summary>
        /// Indicates November month.
        /// </summary>
        November = 11,

        /// <summary>
        /// Indicates December month.
        /// </summary>
        December = 12
    }
}
