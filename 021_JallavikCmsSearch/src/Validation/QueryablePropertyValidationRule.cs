/*
 * Rejects search criteria whose expression tree filters on a property that can only be returned,
 * not queried: the highlighted summary or the rank.
 */
using System.Collections.Generic;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Validation
{
    public class QueryablePropertyValidationRule : ICriteriaValidationRule
    {
        /// <summary>
        /// The values are the display names used in the error message; lookup relies on
        /// PropertyExpression equality.
        /// </summary>
        private static readonly Dictionary<PropertyExpression, string> queryPropertyBlacklist = new Dictionary<PropertyExpression, string>
        {
            { SearchContentProperty.HighlightedSummary, "HighlightedSummary" },
            { SearchContentProperty.Rank, "Rank" },
        };

        private SearchCriteria criteria;

        public QueryablePropertyValidationRule(SearchCriteria criteria)
        {
            this.criteria = criteria;
        }

        public void Validate()
        {
            // Null criteria or a missing expression tree pass without error.
            if (this.criteria != null && this.criteria.ExpressionTree != null)
            {
                PropertyVisitor searchPropertyVisitor = new PropertyVisitor();
                foreach (var property in searchPropertyVisitor.GetProperties(criteria.ExpressionTree))
                {
                    // The first listed property found stops validation with
                    // InvalidPropertyException.
                    if (queryPropertyBlacklist.ContainsKey(property))
                    {
                        throw new InvalidPropertyException(string.Format("The property '{0}' cannot be applied to an expression tree. It can only be returned.", queryPropertyBlacklist[property]));
                    }
                }
            }
        }
    }
}
