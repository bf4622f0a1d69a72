namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Interface for running a validation on a SearchQueryCriteria
    /// </summary>
    public interface ICriteriaValidationRule
    {
        /// <summary>
        /// Reports a failed validation through the implementation rather than a return value; there
        /// is no bool result.
        /// </summary>
        void Validate();
    }

    /// <summary>
    /// Interface for running a validation on a SearchQueryCriteria
    /// </summary>
    public interface ICriteriaValidator : ICriteriaValidationRule
    {
        /// <summary>
        /// The validator is itself a rule, so validators can be nested. Validate is expected to run
        /// the added rules.
        /// </summary>
        void AddRule(ICriteriaValidationRule rule);
    }

    /// <summary>
    /// Interface for converting a query string to a QueryExpression
    /// </summary>
    public interface IQueryCompiler
    {
        /// <summary>
        /// Converts a query string to a QueryExpression
        /// </summary>
        /// <param name="queryText">The query string to parse</param>
        /// <returns>The query expression object</returns>
        Expressions.Expression Compile(string queryText);
    }
}
