/*
 * Builds the campaign cloud dashboard settings from the campaign management settings. Three values
 * are copied across, and two icon URLs are chosen for the current content language.
 */
namespace Jallavik.Cms.CampaignManagement
{
    /// <summary>
    /// The class containing data defining the campaign cloud
    /// </summary>
    public partial class CloudDashboardSettings
    {
        public CloudDashboardSettings(CampaignManagementSettingsData campaignSettings)
        {
            // Read once and used for both icon lookups below, so both icons match the same
            // language.
            var currentContentLanguage = new Jallavik.Cms.Common.EkContent().GetContentLanguage();

            this.UseExactTarget = campaignSettings.UseExactTarget;
            this.CampaignClientsVisible = campaignSettings.CampaignClientsVisible;
            this.MarketingCloudSubdomain = campaignSettings.MarketingCloudSubdomain;
            this.ExactTargetIconUrl = JallavikCloudNavigation.JallavikCloudNavigation.Icons.GetExactTargetIcon(currentContentLanguage);
            this.TwilioIconUrl = JallavikCloudNavigation.JallavikCloudNavigation.Icons.GetTwilioIcon(currentContentLanguage);
        }
    }
}
