/*
 * Defines one filter condition as a field of type T, an operator and a string value.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI
{
    public interface ICriteriaFilter<T>
    {
        T Field { get; set; }

        CriteriaFilterOperator Operator { get; set; }

        string Value { get; set; }
    }
}
