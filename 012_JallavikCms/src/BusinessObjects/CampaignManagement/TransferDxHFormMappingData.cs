namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System;

    /// <summary>
    /// Class that holds mapping between Source DxH Form ID -> Target Form ID
    /// </summary>
    [Serializable]
    public class TransferDxHFormMappingData
    {
        /// <summary>
        /// Gets or sets Source DxH form ID that is being transferred
        /// </summary>
        public long SourceFormId { get; set; }

        /// <summary>
        /// Gets or sets Language of the Source DxH form being transferred
        /// </summary>
        public int SourceFormLanguageId { get; set; }

        /// <summary>
        /// Gets or sets Target Form ID that is being transferred. If the DxH form is getting created
        /// as a part of CTA creation, then this will be 0.
        /// </summary>
        public long TargetFormId { get; set; }

        /// <summary>
        /// Gets or sets Language id for Target CTA -> DxH Form. ContentLanguage would be in context of
        /// the CTA if this transfer is happening while CTA is in Add/Create mode.
        /// </summary>
        public int TargetFormLanguageId { get; set; }
    }
}
