namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System;

    /// <summary>
    /// Defines a content workflow definition.
    /// </summary>
    [Serializable]
    public class ContentWorkflowDefinitionData : CmsData<ContentWorkflowDefinitionData>
    {
        /// <summary>
        /// Gets or sets the version map.
        /// </summary>
        /// <value>The version map.</value>
        public string VersionMap { get; set; }

        /// <summary>
        /// Gets or sets the content ID that this workflow is assigned to.
        /// </summary>
        /// <value>The content ID.</value>
        public long ContentId { get; set; }

        /// <summary>
        /// Gets or sets the folder ID that this workflow is assigned to.
        /// </summary>
        /// <value>The folder ID.</value>
        public long FolderId { get; set; }

        /// <summary>
        /// Gets or sets the language id of the content.
        /// </summary>
        /// <value>The content language ID</value>
        public int LanguageId { get; set; }

        /// <summary>
        /// Gets or sets if this workflow is active
        /// </summary>
        /// <value>if this workflow is active</value>
        public bool IsActive { get; set; }
    }
}
