namespace Jallavik.Cms.Content.Targeting
{
    /// <summary>
    /// The FacebookCategory properties that can be evaluated or sorted against.
    /// </summary>
    public enum FacebookCategoryProperty
    {
        /// <summary>
        /// The FacebookCategory identifier
        /// </summary>
        Id,

        /// <summary>
        /// The FacebookCategory name
        /// </summary>
        Name,

        /// <summary>
        /// The unique FacebookCategory code
        /// </summary>
        Code,

        /// <summary>
        /// The site identifier for the FacebookCategory
        /// </summary>
        SiteId,

        /// <summary>
        /// Indicates whether the FacebookCategory is active for the site
        /// </summary>
        IsEnabled
    }
}
