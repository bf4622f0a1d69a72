namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used to specify a property to retreive by.
    /// </summary>
    public enum MessageboardProperty
    {
        /// <summary>
        /// Members take their values from their position, so reordering changes what a stored or
        /// sent value means.
        /// </summary>
        ObjectId,
        ObjectType,
        UserId,
        LanguageId,
        DateCreated,
        DateModified,
        Status,
        DisplayName,
        HasPendingReplies,
        HasReplies,
        IsModerated,
        MessageId,
        ReplyCount,
        UserName,

        // The names the business objects of part 005 give these properties.
        CreatedDate = DateCreated,

        // The names part 009 (community) gives these properties.
        PendingReplies = HasPendingReplies,
        MessageText = UserName + 1,
        UserFirstName,
        UserLastname,
        UserAvatar,
        UserEmailAddress,
        SiteId
    }
}
