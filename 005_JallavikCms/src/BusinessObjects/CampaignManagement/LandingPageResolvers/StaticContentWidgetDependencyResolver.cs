/*
 * Binds the generic pass-through dependency resolver to the StaticContentBlock.ascx widget type.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers
{
    public class StaticContentWidgetDependencyResolver : GenericWidgetDependencyResolver
    {
        public StaticContentWidgetDependencyResolver() : base("StaticContentBlock.ascx")
        {
        }
    }
}
