namespace Jallavik.Cms.CampaignManagement
{
    public enum CTAVersion
    {
        /// <summary>
        /// The only version, and the default for GetRawHtml.
        /// </summary>
        Version1
    }
}
