/*
 * Fills image call-to-action fields with empty values after the base defaults, depending on
 * CTAType.
 */
namespace Jallavik.Cms.CampaignManagement
{
    using Jallavik.Cms.Common;

    public partial class ImageCTAData : CallToActionData
    {
        public new void ApplyDefaults()
        {
            base.ApplyDefaults();

            if (string.IsNullOrEmpty(this.ImagePath))
            {
                this.ImagePath = string.Empty;
            }

            // AssetId gets a default only for URLImage, while File and FileName below get defaults
            // only for ServerUploadedImage; a null File becomes an empty byte array.
            if (this.CTAType == CTAType.URLImage && string.IsNullOrEmpty(this.AssetId))
            {
                this.AssetId = string.Empty;
            }

            if (this.CTAType == CTAType.ServerUploadedImage && this.File == null)
            {
                this.File = new byte[] {};
            }

            if(this.CTAType == CTAType.ServerUploadedImage && string.IsNullOrEmpty(this.FileName))
            {
                this.FileName = string.Empty;
            }
        }
    }
}
