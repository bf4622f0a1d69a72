/*
 * Activity record fields, the keys for the Criteria argument of IMarketingActivity.GetList. Values
 * run from Id at zero up to CampaignId at fifteen.
 */
namespace Jallavik.Cms.Marketing
{
    public enum MarketingActivityProperty
    {
        Id,
        ActivityTypeId,
        ObjectType,
        ObjectId,
        ActionUserId,
        ActionUserDisplayName,
        ActionType,
        ScopeObjectType,
        ScopeObjectId,
        Message,
        LanguageId,
        Date,
        SiteId,
        CommentCount,
        Title,
        CampaignId
    }
}
