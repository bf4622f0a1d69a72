namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum RatingProperty
    {
        /// <summary>
        /// Values are positional, so inserting a member shifts every member after it.
        /// </summary>
        Id,
        ObjectId,
        ObjectType,
        RatingDate,
        UserId,
        VisitorId,
        RatingState,
        LanguageId,
        UserRating,
        UserComments
    }
}
