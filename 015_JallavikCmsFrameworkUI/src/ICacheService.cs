/*
 * Defines a keyed cache with generic Get and Set. Overloads that take no CacheLifetime leave the
 * scope to the implementation, and Put stores a plain object with optional segment keys.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface ICacheService
    {
        #region Set
        void Set<V>(string key, V item);
        void Set<V>(string key, V item, CacheLifetime lifetime);
        #endregion

        #region Get
        V Get<V>(string key);
        V Get<V>(string key, CacheLifetime lifetime);
        #endregion

        void Put(string key, object value, string[] cacheSegmentKeys = null);

        #region Remove
        void Remove(string key);
        void Remove(string key, CacheLifetime lifetime);
        #endregion
    }
}
