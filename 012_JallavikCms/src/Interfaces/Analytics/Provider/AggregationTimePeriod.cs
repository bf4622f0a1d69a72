namespace Jallavik.Cms.Interfaces.Analytics.Provider
{
    /// <summary>
    /// The time period over which analytics data is aggregated.
    /// </summary>
    public enum AggregationTimePeriod
    {
        /// <summary>
        /// Aggregated over the entire date range
        /// </summary>
        EntireDateRange = 0,

        /// <summary>
        /// Aggregated by day
        /// </summary>
        ByDay = 1,

        // The names the analytics providers of part 005 give these values.
        None = EntireDateRange,
        All = EntireDateRange,
        Unrefined = EntireDateRange,
        Daily = ByDay
    }
}
