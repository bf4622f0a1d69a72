namespace Jallavik.Cms.Search.SearchServer
{
    using Jallavik.Cms.Search.SS2010;

    /// <summary>
    /// Builds the response of a Search Server query: its results, paging, spelling suggestion, terms
    /// and suggested results come as SharePoint 2010's do.
    /// </summary>
    internal class SearchServerQueryResponseBuilder : SS2010QueryResponseBuilder
    {
        public SearchServerQueryResponseBuilder(ISuggestedResults suggestedResultsManager)
            : base(suggestedResultsManager)
        {
        }
    }
}
