namespace Jallavik.Cms.Analytics.Reporting
{
    /// <summary>
    /// Defines a criteria that determines the trend.
    /// </summary>
    public enum Trend
    {
        /// <summary>
        /// Values are numbered by position, so add new trend periods only at the end.
        /// </summary>
        Sixty_min,
        DaysofWeek,
        DaysofMonth,
        Hours,
        Week,
        Month,
        Year,
        Days
        

    }
}
