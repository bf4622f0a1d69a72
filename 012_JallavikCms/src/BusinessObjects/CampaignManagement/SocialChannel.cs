/*
 * Display names of social networks as string constants, for example "Google+" under GooglePlus.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    public static class SocialChannel
    {
        public const string Facebook = "Facebook";
        public const string GooglePlus = "Google+";
        public const string LinkedIn = "LinkedIn";
        public const string Pinterest = "Pinterest";
        public const string Twitter = "Twitter";
    }
}
