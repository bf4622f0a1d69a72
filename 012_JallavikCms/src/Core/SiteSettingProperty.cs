namespace Jallavik.Cms.Core
{
    /// <summary>
    /// The properties of a site setting that can be evaluated or sorted against.
    /// </summary>
    public enum SiteSettingProperty
    {
        /// <summary>
        /// The site setting Id
        /// </summary>
        Id,

        /// <summary>
        /// The site id
        /// </summary>
        SiteId,

        /// <summary>
        /// The site setting value
        /// </summary>
        Value
    }
}
