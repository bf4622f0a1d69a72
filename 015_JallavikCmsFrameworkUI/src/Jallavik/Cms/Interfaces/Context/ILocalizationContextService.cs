/*
 * Exposes the current client culture as a read-only property.
 */
namespace Jallavik.Cms.Interfaces.Context
{
    public interface ILocalizationContextService
    {
        CurrentClientCulture CurrentClientCulture { get; }
    }
}
