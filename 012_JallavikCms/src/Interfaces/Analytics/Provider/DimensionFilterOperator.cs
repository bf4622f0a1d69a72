/*
 * Operators for matching a dimension's value, with extra names that reuse the six base values.
 */
namespace Jallavik.Cms.Interfaces.Analytics.Provider {

    public enum DimensionFilterOperator {
        EqualTo,
        NotEqualTo,
        StartsWith,
        EndsWith,
        Contains,
        DoesNotContain,

        // The names the analytics providers of part 005 give these values.
        Equal = EqualTo,
        /// <summary>
        /// Each alias shares its value, so Exact equals EqualTo and a switch cannot list both as
        /// cases.
        /// </summary>
        Exact = EqualTo,
        Is = EqualTo,
        NotEqual = NotEqualTo,
        DoesNotEqual = NotEqualTo,
        BeginsWith = StartsWith,
        BeginWith = StartsWith,
        EndWith = EndsWith,
        ExcludesString = DoesNotContain,
        NotContaining = DoesNotContain
    }
}
