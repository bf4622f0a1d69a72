namespace Jallavik.Cms.Marketing
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// Represents campaign.
    /// </summary>
    public interface ICampaign : IBaseCMSAPI<CampaignData, CampaignProperty>, ICmsObject
    {
        /// <summary>
        /// Gets campaign 
        /// </summary>
        /// <param name="code">Campaign code</param>
        /// <returns>Campaign data</returns>
        CampaignData GetItemByCode(string code);
        /// <summary>
        /// Gets campaign matching the supplied search terms and search provider type.
        /// </summary>
        /// <param name="searchTerm">Search terms</param>
        /// <param name="searchEngine">Search provider type</param>
        /// <returns>Campaign data</returns>
        CampaignData GetItemBySearchTerm(string searchTerm, Jallavik.Cms.Common.EkEnumeration.SearchEngineType searchEngine);

    }
}
