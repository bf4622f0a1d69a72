/*
 * Rejects orderings in search criteria that cannot be sorted: the highlighted summary in any
 * direction and the rank in ascending direction.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Validation
{
    public class SortablePropertyValidationRule : ICriteriaValidationRule
    {
        /// <summary>
        /// Properties listed here are refused for every sort direction.
        /// </summary>
        private static readonly List<PropertyExpression> sortPropertyBlacklist = new List<PropertyExpression>
        {
            SearchContentProperty.HighlightedSummary,
        };

        // Blacklisting Rank for ascending sorts only because descending is the default
        private static readonly List<PropertyExpression> sortPropertyAscendingBlacklist = new List<PropertyExpression>
        {
            SearchContentProperty.Rank,
        };

        private SearchCriteria criteria;

        public SortablePropertyValidationRule(SearchCriteria criteria)
        {
            this.criteria = criteria;
        }

        public void Validate()
        {
            // Null criteria or a null OrderBy list pass; entries are checked in order and the
            // first invalid one throws InvalidOrderByException.
            if (this.criteria != null && this.criteria.OrderBy != null)
            {
                foreach (var orderData in this.criteria.OrderBy)
                {
                    if (sortPropertyBlacklist.Contains(orderData.Property))
                    {
                        throw new InvalidOrderByException(string.Format("The property '{0}' is not supported for sorting.", orderData.Property.Name));
                    }

                    // Example: Rank descending passes while Rank ascending throws;
                    // HighlightedSummary already fails the check above whatever its direction.
                    if (orderData.Direction == OrderDirection.Ascending
                        && sortPropertyAscendingBlacklist.Contains(orderData.Property))
                    {
                        throw new InvalidOrderByException(string.Format("The property '{0}' is not supported for ascending sorting.", orderData.Property.Name));
                    }
                }
            }
        }
    }
}
