namespace Jallavik.Cms.Search.SS2010.Validation
{
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Represents a validation rule for similar content search.
    /// </summary>
    public class SimilaritySearchValidationRule : ICriteriaValidationRule
    {
        /// <summary>
        /// A <see cref="SearchCriteria"/> instance
        /// to use for validation.
        /// </summary>
        private SearchCriteria criteria;

        /// <summary>
        /// Initializes a new instance of the 
        /// <see cref="SimilaritySearchValidationRule"/> class.
        /// </summary>
        /// <param name="criteria">
        /// A search criteria object that this class
        /// can use for validation.
        /// </param>
        public SimilaritySearchValidationRule(SearchCriteria criteria)
        {
            this.criteria = criteria;
        }

        /// <summary>
        /// Invokes this instance of the 
        /// <see cref="SimilaritySearchValidationRule"/> class.
        /// </summary>
        public void Validate()
        {
            // Each link of the chain is null-checked, so a missing criteria or similarity setting
            // passes without any entry.
            if (this.criteria != null && this.criteria.Similarity != null && this.criteria.Similarity.IsEnabled)
            {
                // Only an info entry is written; nothing is thrown and the call returns normally.
                Log.WriteInfo("Similarity search is not supported for Search Server 2010. Please clear the similarity data from your criteria and try your query again.");
            }
        }
    }
}
