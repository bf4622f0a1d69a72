namespace Jallavik.Cms.Analytics.Providers
{
    /// <summary>
    /// Defines the properties of a segment.
    /// </summary>
    public enum SegmentProperty
    {
        /// <summary>
        /// The numbers are explicit and not in declared order, so a value is bound to its number
        /// rather than its position; keep existing numbers when adding members.
        /// </summary>
        Id = 0,
        UserId = 1,
        SubscriberId = 4,
        CampaignId = 5,
        VisitorId = 2,
        Member = 3,
    }
}
