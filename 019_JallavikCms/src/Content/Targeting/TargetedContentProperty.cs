namespace Jallavik.Cms.Content.Targeting
{
    /// <summary>
    /// The properties available to filter on for Targeted Content
    /// </summary>
    public enum TargetedContentProperty
    {
        /// <summary>
        /// The targeted Content Id
        /// </summary>
        Id,
        /// <summary>
        /// The targeted content friendly name
        /// </summary>
        Name,
        /// <summary>
        /// Flag to determine if this targeted content is tied to a specific page.
        /// </summary>
        IsGlobal,
        /// <summary>
        /// The page layout of the targeted content, stored as XML.
        /// </summary>
        PageData
    }
}
