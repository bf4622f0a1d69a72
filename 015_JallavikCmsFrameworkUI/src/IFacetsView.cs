/*
 * View updated from any IFacetModel, which SearchModel implements.
 */
using Jallavik.Cms.Framework.UI.Search.Models;

namespace Jallavik.Cms.Framework.UI
{
    public interface IFacetsView : IView
    {
        void Update(IFacetModel model);
    }
}
