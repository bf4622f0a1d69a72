/*
 * After the base defaults, a null Color or Style becomes an empty string; declared new, so it runs
 * only through this type.
 */
namespace Jallavik.Cms.CampaignManagement
{
    public partial class TextLinkCTAData : CallToActionData
    {
        public new void ApplyDefaults()
        {
            base.ApplyDefaults();

            if (string.IsNullOrEmpty(this.Color))
            {
                this.Color = string.Empty;
            }

            if (string.IsNullOrEmpty(this.Style))
            {
                this.Style = string.Empty;
            }
        }
    }
}
