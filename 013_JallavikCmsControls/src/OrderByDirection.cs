namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Sort by ascending or descending flag.
    /// </summary>
    public enum OrderByDirection
    {
        /// <summary>
        /// Sort by ascending order.
        /// </summary>
        Ascending = 1,
        /// <summary>
        /// Sort by descending order.
        /// </summary>
        Descending = 0
    }
}
