using System;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// CriteriaFilterOperator is an enumeration holding the set
    /// of operators that may be applied when constructing a criteria query.
    /// </summary>
    public enum CriteriaFilterOperator
    {
        EqualTo,
        NotEqualTo,
        GreaterThan,
        LessThan,
        GreaterThanOrEqualTo,
        LessThanOrEqualTo,
        StartsWith,
        EndsWith,
        Contains,
        /// <summary>
        /// In and NotIn take a list of values.
        /// </summary>
        In,
        InSubClause,
        NotIn,
        DoesNotContain,
        /// <summary>
        /// Obsolete and kept in place so IsNull keeps its numeric value.
        /// </summary>
        [Obsolete("Please use IsNull, which expects a boolean value.")]
        IsNotNull,
        IsNull
    }
}
