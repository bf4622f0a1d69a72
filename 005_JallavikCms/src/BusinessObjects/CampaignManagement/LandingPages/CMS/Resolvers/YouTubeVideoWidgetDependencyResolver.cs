/*
 * Resolver for widgets whose control is YouTubeVideo.ascx; it passes that name to the
 * GenericWidgetDependencyResolver constructor.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPages.CMS.Resolvers
{
    using Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers;

    public class YoutubeVideoWidgetDependencyResolver : GenericWidgetDependencyResolver
    {
        public YoutubeVideoWidgetDependencyResolver()
            : base("YouTubeVideo.ascx")
        {

        }
    }
}
