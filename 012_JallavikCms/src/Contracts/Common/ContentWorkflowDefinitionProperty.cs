namespace Jallavik.Cms.Contracts.Common
{
    /// <summary>
    /// The properties of a ContentWorkflowDefinition that can be evaluated or sorted against.
    /// </summary>
    public enum ContentWorkflowDefinitionProperty
    {
        /// <summary>
        /// Definition Id
        /// </summary>
        Id,
        /// <summary>
        /// Version Map
        /// </summary>
        VersionMap,
        /// <summary>
        /// The Content Id
        /// </summary>
        ContentId,
        /// <summary>
        /// The Content Folder Id
        /// </summary>
        FolderId,
        /// <summary>
        /// Language Id
        /// </summary>
        LanguageId,
        /// <summary>
        /// Indicates Content is Active or not
        /// </summary>
        IsActive
    }
}
