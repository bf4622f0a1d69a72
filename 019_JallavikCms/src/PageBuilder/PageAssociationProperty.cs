namespace Jallavik.Cms.PageBuilder
{
    /// <summary>
    /// Enumeration of different Page Association fields
    /// </summary>
    public enum PageAssociationProperty
    {
        /// <summary>
        /// ID of the associated Page
        /// </summary>
        PageId,

        /// <summary>
        /// Language of the page
        /// </summary>
        PageLanguage,

        /// <summary>
        /// Id of the associated object
        /// </summary>
        ObjectId,

        /// <summary>
        /// Type of the associated object
        /// </summary>
        ObjectType,

        /// <summary>
        /// Language of the associated object
        /// </summary>
        ObjectLanguage
    }
}
