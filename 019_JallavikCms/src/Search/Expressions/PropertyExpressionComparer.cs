/*
 * Equality comparer for property expressions that compares the resolved Name, ignoring case,
 * exposed as a single shared Default instance.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Compares property expressions based on the Name property only, which is case insensitive.
    /// </summary>
    internal class PropertyExpressionComparer : IEqualityComparer<PropertyExpression>
    {
        static readonly PropertyExpressionComparer comparer = new PropertyExpressionComparer();

        public static PropertyExpressionComparer Default
        {
            get { return comparer; }
        }

        public bool Equals(PropertyExpression lhs, PropertyExpression rhs)
        {
            // Null arguments or blank names are never equal, not even two nulls or a property
            // compared with itself.
            if (lhs == null ||
                rhs == null ||
                string.IsNullOrWhiteSpace(lhs.Name) ||
                string.IsNullOrWhiteSpace(rhs.Name))
            {
                return false;
            }

            return string.Compare(lhs.Name, rhs.Name, true) == 0;
        }

        public int GetHashCode(PropertyExpression pe)
        {
            if(pe == null ||
                string.IsNullOrWhiteSpace(pe.Name))
            {
                return 0;
            }

            // Uses the current culture ignoring case, matching the ignore-case string.Compare in
            // Equals. Null and blank names hash to 0.
            return StringComparer.CurrentCultureIgnoreCase.GetHashCode(pe.Name);
        }
    }
}
