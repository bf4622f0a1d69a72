/*
 * Lists the task properties a caller can retrieve by. The members after the comment are aliases:
 * they reuse an earlier value and add no new one.
 */
namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum TaskProperty
    {
        Id,
        Title,
        Priority,
        Description,
        AssignedToUserId,
        AssignedByUserId,
        AssignedToGroupId,
        DueDate,
        ContentId,
        CreatedByUserID,
        ContentLanguage,
        LanguageId,
        StartDate,
        DateCreated,
        DateModified,
        State,
        TaskTypeID,
        CommentDisplayName,
        CommentEmail,
        CommentURI,
        ParentId,
        FolderId,
        CreatedByUser,
        AssignedByUser,
        AssignedToUser,
        AssignedToUserGroup,
        ContentTitle,
        Language,
        LastComment,
        LastCommentUserID,
        // Other names callers use for the same properties.
        AssignedToId = AssignedToUserId,
        CreatedById = CreatedByUserID,
        TaskId = Id,
        AssignToUserGroupId = AssignedToGroupId,
        /// <summary>
        /// AssignedByUserID differs from AssignedByUserId only in case, and both equal 5. Aliased
        /// members share one value, so Enum.ToString on that value may return either name.
        /// </summary>
        AssignedByUserID = AssignedByUserId,
        DateId = DateCreated,
        TaskIdParent = ParentId,
        DescriptionDecoded = Description
    }
}
