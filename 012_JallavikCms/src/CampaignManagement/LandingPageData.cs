/*
 * Serializable landing page record extending ContentData with notes, metadata strings, a
 * screenshot value and nested social channel, form template and result page objects.
 */
namespace Jallavik.Cms.CampaignManagement
{
    #region Using Directives

    using System;


    #endregion

    /// <summary>
    /// Represents landing page data.
    /// </summary>
    [Serializable]
    public class LandingPageData : ContentData
    {

        /// <summary>
        /// This properties holds landing page internal notes.
        /// </summary>
        public string InternalNotes { get; set; }
        /// <summary>
        /// Guid is a value type, so an unset id reads as Guid.Empty, not null.
        /// </summary>
        public Guid ManifestId { get; set; }
        public string SuccessCriteria { get; set; }
        public string TitleMetadata { get; set; }
        public string DescriptionMetadata { get; set; }
        public string KeywordsMetadata { get; set; }
        public string Screenshot { get; set; }
        /// <summary>
        /// These nested objects stay null until assigned, since nothing here creates them.
        /// </summary>
        public SocialChannels SocialChannels { get; set; }
        public FormTemplateData FormTemplateData { get; set; }
        public ResultLandingPageData ResultLandingPageData { get; set; }
    }
}
