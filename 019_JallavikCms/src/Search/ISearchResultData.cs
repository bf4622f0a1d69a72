namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Interface for SearchResultData
    /// </summary>
    public interface ISearchResultData
    {
        /// <summary>
        /// Indicates weather the property is null or not.
        /// </summary>
        /// <returns>Bool</returns>
        bool IsNull(string propertyName);

        /// <summary>
        /// Returns true if the specified property is in the result set otherwise false.
        /// </summary>
        /// <returns>Bool</returns>
        bool HasProperty(string propertyName);

        /// <summary>
        /// Returns the value for the specified property otherwise null.
        /// </summary>
        /// <returns>Object</returns>
        object GetValue(string propertyName);
    }
}
