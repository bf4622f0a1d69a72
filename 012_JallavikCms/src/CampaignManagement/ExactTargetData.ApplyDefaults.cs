/*
 * Turns a null client id, client secret or subdomain into an empty string; declared new, so it
 * runs only when called through this type.
 */
namespace Jallavik.Cms.CampaignManagement
{
    public partial class ExactTargetData
    {
        public new void ApplyDefaults()
        {
            if (string.IsNullOrEmpty(this.ClientID))
            {
                this.ClientID = string.Empty;
            }

            if (string.IsNullOrEmpty(this.ClientSecret))
            {
                this.ClientSecret = string.Empty;
            }

            if (string.IsNullOrEmpty(this.MarketingCloudSubdomain))
            {
                this.MarketingCloudSubdomain = string.Empty;
            }
        }
    }
}
