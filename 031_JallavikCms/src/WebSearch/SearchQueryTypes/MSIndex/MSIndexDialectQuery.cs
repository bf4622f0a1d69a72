namespace Jallavik.Cms.WebSearch.SearchQueryTypes.MSIndex
{
    using Jallavik.Cms.WebSearch.SearchData;

    /// <summary>
    /// The query of MSIndexDialectProvider: a CiQuery over a request, whose columns the caller
    /// sets (SearchManager.SearchTable, Provider.SearchForCategories).
    /// </summary>
    public class MSIndexDialectQuery : CiQuery
    {
        public MSIndexDialectQuery(SearchRequestData requestData)
            : base(requestData)
        {
        }

        public MSIndexDialectQuery(ProviderSearchData searchReqData)
            : base(searchReqData)
        {
        }
    }
}
