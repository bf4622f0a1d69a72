namespace Jallavik.Cms.CampaignManagement
{
    using System.Collections.Generic;
    using System;

    /// <summary>
    /// Serializers that bypass constructors, such as BinaryFormatter, leave the media list and
    /// prefix as stored rather than applying the defaults below.
    /// </summary>
    [Serializable]
    public class CampaignManagementSettingsData
    {
        /// <summary>
        /// A new instance lists the website and email media and uses the prefix lp. DateModified
        /// stays DateTime.MinValue, UserId stays 0, and ProvisionInfo and SocialChannels stay null
        /// until set.
        /// </summary>
        public CampaignManagementSettingsData()
        {
            CampaignMediaList = new List<string> { "website", "email" };
            LandingPageAliasPrefix = "lp";
        }

        /// <summary>
        /// Gets or sets the CampaignMedia.
        /// </summary>
        /// <value>The CampaignMedia.</value>
        public List<string> CampaignMediaList { get; set; }

        /// <summary>
        /// Gets or sets the DateModified.
        /// </summary>
        /// <value>The DateModified.</value>
        public DateTime DateModified { get; set; }

        /// <summary>
        /// Gets or sets the UserId.
        /// </summary>
        /// <value>The UserId.</value>
        public long UserId { get; set; }

        /// <summary>
        /// Gets or sets the landing page alias prefix.
        /// </summary>
        /// <value>The landing page alias prefix.</value>
        public string LandingPageAliasPrefix { get; set; }

        /// <summary>
        /// Gets or sets the ProvisionInfo.
        /// </summary>
        /// <value>The ProvisionInfo.</value>
        public string ProvisionInfo { get; set; }

        /// <summary>
        /// Gets or sets the social channel data.
        /// </summary>
        /// <value>The social channel data.</value>
        public SocialChannels SocialChannels { get; set; }
    }
}
