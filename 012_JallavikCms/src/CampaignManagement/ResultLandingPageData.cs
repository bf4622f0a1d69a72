namespace Jallavik.Cms.CampaignManagement
{
    using System;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Represents result landing page data.
    /// </summary>
    [Serializable]
    public class ResultLandingPageData
    {
        /// <summary>
        /// Initializes a new instance of the ResultLandingPageData class.
        /// </summary>
        public ResultLandingPageData()
        {
            // Sets the id to zero. This matches the default for long, so removing the line leaves
            // a new instance unchanged. ResultPageUrl and ManifestId keep their defaults of null
            // and Guid.Empty.
            this.ResultPageId = 0;

        }

        /// <summary>
        /// This property used to hold result Page Id.
        /// </summary>
        public long ResultPageId { get; set; }

        /// <summary>
        /// This property used to hold result page url.
        /// </summary>
        public string ResultPageUrl { get; set; }

        /// <summary>
        /// This property used to hold landing page manifest id.
        /// </summary>
        public Guid ManifestId { get; set; }
    }

}
