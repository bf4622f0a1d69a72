namespace Jallavik.Cms.Search
{
    using Jallavik.Cms.Interfaces.Search.SearchProfiles;

    /// <summary>
    /// Defines methods that are used to assist with the creation of promoting documents.
    /// </summary>
    public interface IDocumentPromotionManager
    {
        /// <summary>
        /// Use this method to create a new search profile. Once created, the search profile
        /// can be used by continuous crawl to embed promotion metadata for search.
        /// </summary>
        /// <param name="profile">
        /// The search profile to persisting to storage.
        /// </param>
        /// <remarks>While it is possible to create multiple search profiles there is generally one primary profile that should be considered as your default.</remarks>
        void AddDocumentPromotion(SearchProfile profile);

        /// <summary>
        /// Use this method to add document level promotions targeted to queries that contain a specific keyword.
        /// </summary>
        /// <param name="name">
        /// Name of the search profile to which this document promotion should be applied.
        /// </param>
        /// <param name="keyword">
        /// The keyword to which this document promotion applies.
        /// </param>
        /// <param name="promotion">
        /// The document promotion to persist to storage.
        /// </param>
        void AddKeywordDocumentPromotion( string name, string keyword, IPromotion promotion );
    }
}
