/*
 * Binds the generic pass-through dependency resolver to the Heading.ascx widget type.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers
{
    public class HeadingWidgetDependencyResolver : GenericWidgetDependencyResolver
    {
        public HeadingWidgetDependencyResolver() : base("Heading.ascx")
        {
        }
    }
}
