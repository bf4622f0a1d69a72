/*
 * Renders a call to action as embed code or raw HTML; GetRawHtml assumes Version1 and no custom
 * campaign data when those arguments are omitted.
 */
#region Using Directives

using System.ServiceModel;


#endregion

namespace Jallavik.Cms.CampaignManagement
{
    public interface ICTAEmbedManager
    {
        string GetEmbedCode(CallToActionData callToActionData);
        string GetEmbedCode(CallToActionData callToActionData, CustomCampaignData customCampaignData);
        string GetRawHtml(CallToActionData callToActionData, CTAVersion ctaVersion = CTAVersion.Version1, CustomCampaignData customCampaignData = null);
    }
}
