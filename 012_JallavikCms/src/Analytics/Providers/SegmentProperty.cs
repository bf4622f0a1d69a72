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

        // The names the analytics providers and their Google requestors give these properties
        // (the requestors send UserId ... CampaignId as custom variables 1 to 5).
        AnalyticsSegment = Id,
        Segment = Id,
        Dynamic = Id,
        ContentId = Id,
        VisitorGAIdValue = Id,
        User = UserId,
        CustomVariable1 = UserId,
        VisitorType = UserId,
        Visitor = VisitorId,
        CustomVariable2 = VisitorId,
        VisitorIPAddress = VisitorId,
        MemberId = Member,
        CustomVariable3 = Member,
        VisitorIsLoggedIn = Member,
        Subscriber = SubscriberId,
        CustomVariable4 = SubscriberId,
        VisitorUserName = SubscriberId,
        Campaign = CampaignId,
        CustomVariable5 = CampaignId,
        VisitorUserId = CampaignId,
    }
}
