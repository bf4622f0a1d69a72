/*
 * Satisfies the query statistics interface without recording anything: each method writes the same
 * info log entry and returns an empty string or a newly constructed object.
 */
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.QueryStatistics;

namespace Jallavik.Cms.Search.Solr
{
    public class SolrRecordQueryStatisticsHelperService : IRecordQueryStatisticsHelperService
    {
        public SearchUserInfo GetSearchUserInfo()
        {
            Log.WriteInfo("Recording QueryStatistics is not supported by the Search Provider of your CMS site");
            return new SearchUserInfo();
        }

        public ContentSourceData GetContentSourceData()
        {
            Log.WriteInfo("Recording QueryStatistics is not supported by the Search Provider of your CMS site");
            return new ContentSourceData();
        }

        /// <summary>
        /// The arguments are ignored and the result is always empty.
        /// </summary>
        public string GetRelativeQuickLink(string quicklink, long siteId)
        {
            Log.WriteInfo("Recording QueryStatistics is not supported by the Search Provider of your CMS site");
            return string.Empty;
        }

        public CultureInfo GetSearchCultureInfo()
        {
            Log.WriteInfo("Recording QueryStatistics is not supported by the Search Provider of your CMS site");
            return new CultureInfo();
        }

        public string GetSearchCulture(int languageId)
        {
            Log.WriteInfo("Recording QueryStatistics is not supported by the Search Provider of your CMS site");
            return string.Empty;
        }

        /// <summary>
        /// Nothing is published; callers receive a default-constructed status response.
        /// </summary>
        public PublishStatusResponse PublishStatistics(SearchStatistics statistics)
        {
            Log.WriteInfo("Recording QueryStatistics is not supported by the Search Provider of your CMS site");
            return new PublishStatusResponse();
        }
    }
}
