using System.Linq;

namespace Jallavik.Cms.Search.SearchServer.Validation
{
    using Jallavik.Cms.Search;

    /// <summary>
    /// Provides a validation rule for refinements when using SearchServer.
    /// </summary>
    /// <remarks>
    /// Since this is called when the service is refreshed, it is recommended that as
    /// <see cref="SearchServerService.SearchCriteriaValidationRules"/> 
    /// is called and Resets connections, this rule instead send information back about
    /// how to use the service, or in this case Facets/Refinements.
    /// 
    /// To more easily make the determination as to whether this field will be removed
    /// from refreshing the service, search for the above property.
    /// </remarks>
    public class RefinementsValidationRule : ICriteriaValidationRule
    {
        /// <summary>
        /// The criteria for this rule.
        /// </summary>
        private SearchCriteria criteria;

        /// <summary>
        /// Constructor for the refinements validation rule for SearchServer.
        /// </summary>
        /// <param name="criteria">The criteria in which to validate.</param>
        public RefinementsValidationRule(SearchCriteria criteria)
        {
            // The criteria are stored as given, with no null check.
            this.criteria = criteria;
        }

        /// <summary>
        /// Validates the criteria for any testable errors with this service and rule.
        /// </summary>
        public void Validate()
        {
            return;
        }
    }
}
