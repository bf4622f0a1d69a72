namespace Jallavik.Cms.Search
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// The site's search manager (ObjectFactory.GetSearchManager): runs a search through the
    /// search provider that the site's container maps ISearchProvider to.
    /// </summary>
    public class CmsSearchManager : ISearchManager
    {
        public EkRequestInformation RequestInformation { get; set; }

        public SearchResponseData Search(AdvancedSearchCriteria criteria)
        {
            return ObjectFactory.Get<ISearchProvider>().Search(criteria);
        }

        public SearchResponseData Search(KeywordSearchCriteria criteria)
        {
            return ObjectFactory.Get<ISearchProvider>().Search(criteria);
        }
    }
}
