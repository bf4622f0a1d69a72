namespace Jallavik.Cms.Common
{
    /// <summary>
    /// ContentRatingProperty is an object that the Content Entity
    /// field names are referenced.  Class properties that types Critieria,
    /// use these values for determining which fields to sort by or apply
    /// a filter to.
    /// </summary>
    public enum ContentRatingProperty
    {
        /// <summary>
        /// Sort and filter fields for content ratings.
        /// </summary>
        Id,
        ContentId,
        RatingDate,
        UserId,
        VisitorId,
        RatingState,
        ContentLanguageId,
        ContentReviewState
    }

}
