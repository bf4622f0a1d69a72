namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Topic sort order by creation date or reply date.
    /// </summary>
    public enum DefaultTopicSortOrder
    {
        /// <summary>
        /// Sort by topic creation date.
        /// </summary>
        TopicCreationDate = 0,
        /// <summary>
        /// Sort by topic reply date.
        /// </summary>
        TopicReplyDate = 1
    }
}
