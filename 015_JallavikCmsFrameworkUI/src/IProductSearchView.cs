/*
 * View updated with a ProductSearchModel after product searches.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface IProductSearchView : IView
    {
        void Update(ProductSearchModel model);
    }
}
