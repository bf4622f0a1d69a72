/*
 * Hooks that get the model and keyword criteria before a product search, and the model and
 * response after it.
 */
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Framework.UI
{
    public interface IProductSearchServiceStrategy
    {
        void BeforeSearch(ProductSearchModel model, KeywordSearchCriteria criteria);
        void AfterSearch(ProductSearchModel model, SearchResponseData response);
    }
}
