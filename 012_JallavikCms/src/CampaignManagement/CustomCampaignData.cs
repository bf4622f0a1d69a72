namespace Jallavik.Cms.CampaignManagement
{
    using System;

    /// <summary>
    /// Campaign tracking values tied to one call to action.
    /// </summary>
    [Serializable]
    public class CustomCampaignData
    {
        /// <summary>
        /// The call to action these tracking values belong to.
        /// </summary>
        public long CallToActionId { get; set; }

        /// <summary>
        /// To include the referrer site. For example, google-organic, newsletter, etc...
        /// </summary>
        public string Source { get; set; }

        /// <summary>
        /// An attribute used to describe the link. For example, email, paid search, organic, or twitter.
        /// </summary>
        public string Medium { get; set; }

        /// <summary>
        /// To identify paid search keywords. For example, cameras, cms-fullfeatured, etc...
        /// </summary>
        public string Term { get; set; }

        /// <summary>
        /// To identify different links pointing to the same site, or similar cannibalizing links.
        /// </summary>
        public string Content { get; set; }

        /// <summary>
        /// Campaign name. For example, holiday-2012, fall-2012, email-newsletter-2012-september, etc...
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// To capture referrer site.
        /// </summary>
        public string CTAUrlReferrer { get; set; }
    }
}
