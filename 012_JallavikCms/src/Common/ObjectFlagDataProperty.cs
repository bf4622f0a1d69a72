namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum ObjectFlagDataProperty
    {
        /// <summary>
        /// Property names for filtering and sorting flags. Values follow declaration order, so add
        /// new members at the end.
        /// </summary>
        Id,
        FlagDefinitionId,
        ObjectId,
        ObjectLanguageId,
        ObjectType,
        UserId,
        VisitorId,
        FlagOptionId,
        Date,
        Comment,

        // The names part 009 (community) gives these properties.
        FlagEntryId = Id
    }
}
