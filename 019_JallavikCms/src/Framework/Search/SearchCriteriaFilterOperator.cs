namespace Jallavik.Cms.Framework.Search
{
    /// <summary>
    /// Comparison operators that can be applied to filters.
    /// </summary>
    public enum SearchCriteriaFilterOperator
    {
        /// <summary>
        /// Operators from EqualTo to EndsWith compare values; FormsOf through Contains are
        /// full-text matching operators.
        /// </summary>
        EqualTo,

        NotEqualTo,

        GreaterThan,

        GreaterThanOrEqualTo,

        LessThan,

        LessThanOrEqualTo,

        StartsWith,

        EndsWith,

        FormsOf,

        IsAbout,

        Near,

        Contains
    }
}
