/*
 * Names the two event taxonomy fields, id and path, for criteria.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common
{
    public enum EventTaxonomyProperty
    {
        Id,
        Path
    }
}
