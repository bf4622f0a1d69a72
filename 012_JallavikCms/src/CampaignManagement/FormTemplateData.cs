namespace Jallavik.Cms.CampaignManagement
{
    /// <summary>
    /// Represents form template data.
    /// </summary>
    [System.Serializable]
    public class FormTemplateData
    {
        /// <summary>
        /// Initializes a new instance of the FormTemplateData class.
        /// </summary>
        public FormTemplateData()
        {
            // Sets the id to zero, the same as the default value of a long. FormTitle,
            // FormSubmitButtonText, CampaignId and CustomCampaignData are left null, so a new
            // template has no text or campaign until they are set.
            this.FormTemplateId = 0;
           
        }
        /// <summary>
        /// This property used to hold form Template Id.
        /// </summary>
        public long FormTemplateId { get; set; }

        /// <summary>
        /// This property used to hold form title.
        /// </summary>
        public string FormTitle { get; set; }

        /// <summary>
        /// This property used to hold form submit button text.
        /// </summary>
        public string FormSubmitButtonText { get; set; }

        /// <summary>
        /// This property used to hold campaign Id.
        /// </summary>
        public string CampaignId { get; set; }

        /// <summary>
        /// This property used to hold custom campaign data.
        /// </summary>
        public CustomCampaignData CustomCampaignData { get; set; }
    }
}
