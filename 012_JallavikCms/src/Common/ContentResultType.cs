/*
 * Selects whether content results come from the published or the staged version.
 */
namespace Jallavik.Cms.Common
{
    public enum ContentResultType
    {
        Published,
        Staged
    }
}
