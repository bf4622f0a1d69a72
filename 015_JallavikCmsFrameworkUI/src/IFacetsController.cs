/*
 * Controller for facet views that is initialized and then selects or deselects facets.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface IFacetsController : IController<IFacetsView>
    {
        void Initialize();
        void Select(Facet facet);
        void Deselect(Facet facet);
    }
}
