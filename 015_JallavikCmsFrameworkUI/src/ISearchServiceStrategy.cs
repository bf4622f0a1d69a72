/*
 * Hooks that get the model and keyword criteria before a site search, and the model and response
 * after it.
 */
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Framework.UI
{
    public interface ISearchServiceStrategy
    {
        void BeforeSearch(SearchModel model, KeywordSearchCriteria criteria);
        void AfterSearch(SearchModel model, SearchResponseData response);
    }
}
