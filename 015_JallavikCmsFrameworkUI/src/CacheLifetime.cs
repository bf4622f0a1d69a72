/*
 * Cache scopes for ICacheService, where AppLevel is an alias equal to Application.
 */
namespace Jallavik.Cms.Framework.UI
{
    public enum CacheLifetime
    {
        Request = 0,
        Application = 1,
        AppLevel = Application
    }
}
