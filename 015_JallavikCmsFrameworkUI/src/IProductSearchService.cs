/*
 * Runs basic or advanced product searches against a ProductSearchModel for the given PageInfo.
 */
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Framework.UI
{
    public interface IProductSearchService
    {
        void BasicSearch(ProductSearchModel model, PageInfo pageInfo);
        void AdvancedSearch(ProductSearchModel model, PageInfo pageInfo);
    }
}
