using System.Linq;

namespace Jallavik.Cms.Search.SearchServer.Validation
{
    using Jallavik.Cms.Search;

    /// <summary>
    /// Provides a validation rule for similarity search
    /// when using SearchServer.
    /// </summary>
    /// <remarks>
    /// Since this is called when the service is refreshed, it is recommended that as
    /// <see cref="SearchServerService.SearchCriteriaValidationRules"/>
    /// is called and Resets connections, this rule instead send information back about
    /// how to use the service, or in this case Similarity Search.
    /// 
    /// To more easily make the determination as to whether this field will be removed
    /// from refreshing the service, search for the above property.
    /// </remarks>
    public class SimilaritySearchValidationRule : ICriteriaValidationRule
    {
        /// <summary>
        /// The criteria for this rule.
        /// </summary>
        private SearchCriteria criteria;

        /// <summary>
        /// Constructor for the Similarity Search validation rule for SearchServer.
        /// </summary>
        /// <param name="criteria">The criteria in which to validate.</param>
        public SimilaritySearchValidationRule(SearchCriteria criteria)
        {
            this.criteria = criteria;
        }

        /// <summary>
        /// Validates the criteria for any testable errors with this service and rule.
        /// </summary>
        public void Validate()
        {
            // Null criteria or null Similarity data means there is nothing to report, and the rule
            // passes.
            if (this.criteria != null
                && this.criteria.Similarity != null
                && this.criteria.Similarity.IsEnabled)
            {
                // This only writes an info-level log entry and returns. The query is not blocked
                // and no exception is thrown, so callers see no failure.
                Jallavik.Cms.Instrumentation.Log.WriteInfo("Similarity search is not supported for Search Server 2010."
                    + " Please clear the similarity data from your criteria and try your query again."
                    );
                return;
            }

            return;
        }
    }
}
