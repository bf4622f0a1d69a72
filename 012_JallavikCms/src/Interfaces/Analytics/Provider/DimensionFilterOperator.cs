namespace Jallavik.Cms.Interfaces.Analytics.Provider {

    /// <summary>
    /// Text comparisons for dimension filters, applied to the dimension value as a string.
    /// </summary>
    public enum DimensionFilterOperator {
        EqualTo,
        NotEqualTo,
        StartsWith,
        EndsWith,
        Contains,
        DoesNotContain
    }
}
