/*
 * Supplies a widget dependency resolver, keyed by a widget type name, that carries dependency data
 * through packing and unpacking unchanged. Both methods return a new DependencyResolverData that
 * copies only DependencyState and CurrentWidget from the input. They ignore the page being packed
 * and the target folder id. Subclasses differ only in the widget type name they pass to the
 * constructor.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.PageBuilder.DependencyResolvers;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageResolvers
{
    public class GenericWidgetDependencyResolver : CmsBusinessObject,
                                                   IDependencyResolver
    {
        private readonly string _widgetTypename = string.Empty;

        public GenericWidgetDependencyResolver(string widgetTypeName)
        {
            _widgetTypename = widgetTypeName;
        }

        public string WidgetTypeName
        {
            get { return _widgetTypename; }
        }

        public DependencyResolverData PackWidgetDependencies(
            ContentBase pageBeingPacked,
            DependencyResolverData dependencyData)
        {
            return new DependencyResolverData
            {
                DependencyState = dependencyData.DependencyState,
                CurrentWidget = dependencyData.CurrentWidget
            };
        }

        public DependencyResolverData UnpackWidgetDependencies(
            long containerFolderId,
            DependencyResolverData dependencyData)
        {
            return new DependencyResolverData
            {
                DependencyState = dependencyData.DependencyState,
                CurrentWidget = dependencyData.CurrentWidget
            };
        }
}
}
