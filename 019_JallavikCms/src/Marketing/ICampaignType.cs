namespace Jallavik.Cms.Marketing
{
    /// <summary>
    /// The campaign type API.
    /// </summary>
    public interface ICampaignType : IBaseCMSAPI<CampaignTypeData, CampaignTypeProperty>, ICmsObject
    {
    }
}
