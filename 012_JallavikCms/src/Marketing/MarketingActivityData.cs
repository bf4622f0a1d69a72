namespace Jallavik.Cms.Marketing
{
    using System;
    using Jallavik.Cms.Activity;

    /// <summary>
    /// A Marketing specific activity.
    /// </summary>
    [Serializable]
    public class MarketingActivityData : ActivityData
    {
        /// <summary>
        /// The localized title of the activity.
        /// </summary>
        private string title;

        /// <summary>
        /// Gets or sets the activity title.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the Campaign (Project) id associated with this activity.
        /// </summary>
        public long CampaignId { get; set; }

        /// <summary>
        /// Gets or sets an identifier for the action type.
        /// </summary>                                        
        public string ActionType { get; set; }
    }
}
