namespace Jallavik.Cms.CampaignManagement
{
    /// <summary>
    /// Defines the properties of an image call to action.
    /// </summary>
    public interface IImageCTA
    {
        /// <summary>
        /// Image fields; AssetId applies to URL images, and File and FileName to uploaded images.
        /// </summary>
        long ImageId { get; set; }

        string ImagePath { get; set; }

        string AssetId { get; set; }

        byte[] File { get; set; }

        string FileName { get; set; }
    }
}
