using System;

using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Analytics;
using SearchAnalyticsApi = Jallavik.Cms.Framework.Analytics.SearchAnalytics;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Records each non-blank keyword search for search analytics; it does not touch the search
    /// index or the response.
    /// </summary>
    public class SearchAnalyticsQueryStrategy : QueryStrategy
    {
        /// <summary>
        /// Called after a keyword search.
        /// </summary>
        /// <param name="criteria">the criteria of the search call</param>
        /// <param name="response">the results of the search call</param>
        public override void OnAfterKeywordQuery(KeywordSearchCriteria criteria, SearchResponseData response, CmsEventArgs eventArgs)
        {
            // Null criteria and blank or whitespace-only query text are never tracked.
            if (criteria != null && !String.IsNullOrWhiteSpace(criteria.QueryText))
            {
                // Stays 0 when the event carries no request information, so such searches are
                // tracked under language 0.
                int languageId = 0;
                if (eventArgs != null && eventArgs.RequestInformation != null)
                {
                    languageId = eventArgs.RequestInformation.ContentLanguage;
                }
                SearchAnalyticsApi.TrackSearch(criteria.QueryText, languageId, false);
            }
        }
    }
}
