namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum TaskCommentProperty
    {
        /// <summary>
        /// Members are numbered by position, so reordering them breaks stored values.
        /// </summary>
        Id,
        TaskId,
        Comments,
        UserId,
        CommentedDate,
        CommentUpdatedDate
    }
}
