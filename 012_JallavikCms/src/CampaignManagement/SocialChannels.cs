namespace Jallavik.Cms.CampaignManagement
{
    using System.Collections.Generic;

    /// <summary>
    /// Holds one sharing channel in a landing page's channel list. SharedUrl and SocialUrl are
    /// separate values, and IsEnable and IscustomChannel are independent flags. SocialChannelsList
    /// is null until assigned and can hold duplicate names, because the list does not enforce
    /// uniqueness.
    /// </summary>
    public class SocialChannelData
    {
        /// <summary>
        /// This property used to hold social channel icon path.
        /// </summary>
        public string IconPath { get; set; }
        /// <summary>
        /// This property used to hold social channel name.
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// This property used to hold social channel enable/disable flag.
        /// </summary>
        public bool IsEnable { get; set; }
        /// <summary>
        /// This property used to hold social channel shared URL.
        /// </summary>
        public string SharedUrl { get; set; }
        /// <summary>
        /// This property used to hold social channel URL.
        /// </summary>
        public string SocialUrl { get; set; }
        /// <summary>
        /// This property used to hold social channel is custom channel flag.
        /// </summary>
        public bool IscustomChannel { get; set; }
    }

    /// <summary>
    /// Represents social channel.
    /// </summary>
    public class SocialChannels
    {
        /// <summary>
        /// This property used to hold social channel list.
        /// </summary>
        public List<SocialChannelData> SocialChannelsList { get; set; }
    }
}
