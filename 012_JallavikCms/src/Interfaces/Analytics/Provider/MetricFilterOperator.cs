namespace Jallavik.Cms.Interfaces.Analytics.Provider {

    /// <summary>
    /// Numeric comparisons for metric filters; the bounds are inclusive only for the OrEqualTo
    /// members.
    /// </summary>
    public enum MetricFilterOperator {
        EqualTo,
        NotEqualTo,
        GreaterThan,
        LessThan,
        GreaterThanOrEqualTo,
        LessThanOrEqualTo,

        // The names the analytics providers of part 005 give these values.
        Equal = EqualTo,
        NotEqual = NotEqualTo,
        GreaterThanOrEqual = GreaterThanOrEqualTo,
        LessThanOrEqual = LessThanOrEqualTo
    }
}
