/*
 * Resolver for widgets whose control is BrightcoveVideo.ascx; it passes that name to the
 * GenericWidgetDependencyResolver constructor.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPages.CMS.Resolvers
{
    using Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers;

    class BrightCoveWidgetDependencyResolver : GenericWidgetDependencyResolver
    {
        public BrightCoveWidgetDependencyResolver()
            : base("BrightcoveVideo.ascx")
        {

        }
    }
}
