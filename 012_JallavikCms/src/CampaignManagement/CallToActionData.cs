namespace Jallavik.Cms.CampaignManagement
{
    using System;
    using System.ServiceModel; 

    /// <summary>
    /// The known types let WCF carry the derived action types through the ActionTypeData property.
    /// </summary>
    [ServiceKnownType(typeof(ButtonCTAData))]
    [ServiceKnownType(typeof(TextLinkCTAData))]
    [ServiceKnownType(typeof(ImageCTAData))]
    [ServiceKnownType(typeof(ActionTypeData))]
    [Serializable]
    public class CallToActionData : ContentData
    {
		/// <summary>
		/// Calls the ContentData constructor with no arguments.
		/// </summary>
		public CallToActionData() : base() { }

        /// <summary>
        /// Destination holds the target as text, next to this id.
        /// </summary>
        public long LandingPageId { get; set; }

        public string Destination { get; set; }

        public bool IsOpenNewWindow { get; set; }

        /// <summary>
        /// Gets or sets the ActionTypeData.
        /// </summary>
        public ActionTypeData ActionTypeData { get; set; }

        /// <summary>
        /// Gets or sets the Notes.
        /// </summary>
        /// <value>The notes.</value>
        public string Notes { get; set; }

        /// <summary>
        /// Gets or sets the Screenshot.
        /// </summary>
        /// <value>The screenshot.</value>
        public string Screenshot { get; set; }        
    }
}
