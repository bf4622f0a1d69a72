using System;
using System.Collections;
using System.Web;
using Jallavik.Cms.Caching;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The UI cache. Request items live in the request's items (outside a request, in the thread's);
    /// application items, and those set or read without a lifetime, in the ObjectFactory's cache
    /// manager (the jallavik.cacheProvider section's provider), which also keeps the segment keys of
    /// Put.
    /// </summary>
    public class CacheService : ICacheService
    {
        [ThreadStatic]
        private static Hashtable threadItems;

        private static IDictionary RequestItems
        {
            get { return HttpContext.Current != null ? HttpContext.Current.Items : (threadItems ?? (threadItems = new Hashtable())); }
        }

        private static ICacheManager ApplicationCache
        {
            get { return ObjectFactory.GetCacheManager(); }
        }

        public void Set<V>(string key, V item)
        {
            this.Set(key, item, CacheLifetime.Application);
        }

        public void Set<V>(string key, V item, CacheLifetime lifetime)
        {
            if (lifetime == CacheLifetime.Request)
            {
                RequestItems[key] = item;
            }
            else
            {
                ApplicationCache.Put(key, item);
            }
        }

        public V Get<V>(string key)
        {
            return this.Get<V>(key, CacheLifetime.Application);
        }

        public V Get<V>(string key, CacheLifetime lifetime)
        {
            object item = lifetime == CacheLifetime.Request ? RequestItems[key] : ApplicationCache.Get(key);
            return item is V ? (V)item : default(V);
        }

        public void Put(string key, object value, string[] cacheSegmentKeys = null)
        {
            ApplicationCache.Put(key, value, cacheSegmentKeys);
        }

        public void Remove(string key)
        {
            this.Remove(key, CacheLifetime.Application);
        }

        public void Remove(string key, CacheLifetime lifetime)
        {
            if (lifetime == CacheLifetime.Request)
            {
                RequestItems.Remove(key);
            }
            else
            {
                ApplicationCache.Remove(key);
            }
        }
    }
}
