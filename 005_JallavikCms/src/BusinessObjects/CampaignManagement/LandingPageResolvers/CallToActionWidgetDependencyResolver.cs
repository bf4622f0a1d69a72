/*
 * Resolves dependencies for the CallToAction.ascx widget using the generic pass-through packing
 * and unpacking.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers
{
    public class CallToActionWidgetDependencyResolver : GenericWidgetDependencyResolver
    {
        public CallToActionWidgetDependencyResolver() : base("CallToAction.ascx")
        {
        }
    }
}
