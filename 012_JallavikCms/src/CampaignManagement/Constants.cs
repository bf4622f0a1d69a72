/*
 * Shared ids and strings for campaign management. The folder ids count down from int.MaxValue but
 * are typed long: campaign 2147483647, landing page root 2147483646, shared assets 2147483645,
 * result pages 2147483644, calls to action 2147483643 and form templates 2147483642.
 */
namespace Jallavik.Cms.CampaignManagement
{
    public static class Constants
    {
        public const long CampaignFolderId = int.MaxValue;

        public const long CTAFolderId = int.MaxValue - 4;
        
        public const long LandingPageRootFolderId = int.MaxValue - 1;

        public const long LandingPageSharedAssetsFolderId = int.MaxValue - 2;

        public const long LandingPageResultPagesFolderId = int.MaxValue - 3;

        public const long LandingPageFormTemplatesFolderId = int.MaxValue - 5;

        public const string SocialChannelsFolderPath = "LandingPages/SocialChannels/images/";

        /// <summary>
        /// A format string with five placeholders, filled in order with source, medium, term,
        /// content and campaign.
        /// </summary>
        public const string GoogleAnalyticsUrl = "utm_source={0}&utm_medium={1}&utm_term={2}&utm_content={3}&utm_campaign={4}";

        public const string DefaultImageForPreview = "/ux/applications/campaignmanagement/img/img-preview.PNG";

        public const string DxhConnectionAdapterName = "DxH";
        public const string DxHConnectionName = "Default";
        public const string DxHTcpBinding = "ContextBusNetTcpBinding";
    }
}
