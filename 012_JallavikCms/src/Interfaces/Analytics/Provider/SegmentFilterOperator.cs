namespace Jallavik.Cms.Interfaces.Analytics.Provider {

    /// <summary>
    /// Only equality is offered for segment filters; richer comparisons exist in the dimension and
    /// metric filter operators.
    /// </summary>
    public enum SegmentFilterOperator {
        EqualTo,

        // The names the analytics providers of part 005 give these values.
        Equal = EqualTo
    }
}
