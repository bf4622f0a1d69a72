namespace Jallavik.Cms.Search.SS2010.Validation
{
    /// <summary>
    /// Represents a validation rule for Refinements
    /// in Search.
    /// </summary>
    public class RefinementsValidationRule : ICriteriaValidationRule
    {
        /// <summary>
        /// A <see cref="SearchCriteria"/> instance
        /// to use for validation.
        /// </summary>
        private SearchCriteria criteria;

        /// <summary>
        /// Initializes a new instance of the 
        /// <see cref="RefinementsValidationRule"/> class.
        /// </summary>
        /// <param name="criteria">
        /// A search criteria object that this class
        /// can use for validation.
        /// </param>
        public RefinementsValidationRule(SearchCriteria criteria)
        {
            // The criteria is stored as given; null is accepted.
            this.criteria = criteria;
        }

        /// <summary>
        /// Invokes this instance of the Refinements validation
        /// rule.
        /// </summary>
        public void Validate()
        {
        }
    }
}
