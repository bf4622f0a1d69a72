/*
 * Defines two call-to-action kinds built on ActionTypeData: an image variant that also carries an
 * image id, path, asset id and optional uploaded file bytes with a name, and a text-link variant.
 * Each passes its text, empty by default, to the base constructor and reports a fixed type through
 * its overridden property.
 */
namespace Jallavik.Cms.CampaignManagement
{
	using System;

	[Serializable]
	public class ImageCTAData : ActionTypeData, IImageCTA
	{
		public ImageCTAData()
			: base(string.Empty)
		{
			this.CallToActionType = Common.CallToActionType.Image;
		}

		public ImageCTAData(string text)
            : base(text)
        {
			this.CallToActionType = Common.CallToActionType.Image;
        }

		/// <summary>
		/// The getter returns a constant, so every ImageCTAData reports Image as its type.
		/// </summary>
		public override Common.CallToActionType CallToActionType { get { return Common.CallToActionType.Image; } }

		public long ImageId{ get; set; }

		public string ImagePath { get; set; }

		public string AssetId { get; set; }

		#region Upload or Link
		public byte[] File { get; set; }

		public string FileName { get; set; }
		#endregion
	}

    [Serializable]
    public class TextLinkCTAData : ActionTypeData
    {
        public TextLinkCTAData()
            : base(string.Empty)
        {
            this.CallToActionType = Common.CallToActionType.Link;
        }
        
        public TextLinkCTAData(string text)
            : base(text)
        {
            this.CallToActionType = Common.CallToActionType.Link;
        }

        public override Common.CallToActionType CallToActionType { get { return Common.CallToActionType.Link; } }
    }        
}
