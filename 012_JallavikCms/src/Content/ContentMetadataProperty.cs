/*
 * Three content metadata properties, numbered 0, 1 and 2 by declaration order.
 */
namespace Jallavik.Cms.Content
{
    public enum ContentMetadataProperty
    {
        Id,
        Name,
        Value
    }
}
