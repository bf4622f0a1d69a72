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
        IsNull,
        /// <summary>
        /// The value is a LIKE pattern, wildcards included.
        /// </summary>
        Like,
        /// <summary>
        /// StoredProcedure and SubClause take a sub-select, as InSubClause does.
        /// </summary>
        StoredProcedure,
        SubClause,
        /// <summary>
        /// EqualToList and NotEqualToList take a list of values, as In and NotIn do.
        /// </summary>
        EqualToList,
        NotEqualToList,
        /// <summary>
        /// The same test as NotEqualTo.
        /// </summary>
        IsNotEqualTo
    }
}
