namespace Jallavik.Cms.Framework.Search
{
    /// <summary>
    /// Sort direction to use when sorting results.
    /// </summary>
    public enum OrderByDirection
    {
        /// <summary>
        /// Indicates the results should be sorted in ascending order.
        /// </summary>
        Ascending,

        /// <summary>
        /// Indicates the results should be sorted in descending order.
        /// </summary>
        Descending
    }
}
