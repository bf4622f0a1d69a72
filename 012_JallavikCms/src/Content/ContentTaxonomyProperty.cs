/*
 * Two content taxonomy properties, Id and Path, numbered 0 and 1 by default.
 */
namespace Jallavik.Cms.Content
{
    public enum ContentTaxonomyProperty
    {
        Id,
        Path
    }
}
