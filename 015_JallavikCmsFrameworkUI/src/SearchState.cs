/*
 * Search outcome; Initialized is also the zero default of a newly built SearchModel.
 */
namespace Jallavik.Cms.Framework.UI
{
    public enum SearchState
    {
        Initialized,
        SearchResults,
        NoResults
    }
}
