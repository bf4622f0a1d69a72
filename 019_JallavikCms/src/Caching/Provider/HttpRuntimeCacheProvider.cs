/*
 * Keeps items in the one application-wide HttpRuntime.Cache, so every instance of this provider
 * shares the same items under the same constant prefix. Each public method prefixes the caller's
 * key before touching the cache, while Count and Clear scan the whole cache for that prefix. Add
 * overloads keep an existing item, and Put overloads overwrite it. Segment keys are prefixed the
 * same way, so Remove with a segment's name drops that segment's marker and, through the
 * dependency, every item put with it.
 */
namespace Jallavik.Cms.Caching.Provider
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Web;
    using System.Web.Caching;

    /// <summary>
    /// A cache provider over the ASP.NET application cache (HttpRuntime.Cache). Keys are kept apart
    /// from other users of that cache by a prefix. A cache segment is a key of its own: removing it
    /// removes every item that was put with it.
    /// </summary>
    public class HttpRuntimeCacheProvider : CacheProvider
    {
        private const string KeyPrefix = "jallavik.cacheProvider:";

        private static Cache Cache
        {
            get { return HttpRuntime.Cache; }
        }

        /// <summary>
        /// Items put without an expiration of their own expire after CacheSeconds when it is set.
        /// </summary>
        private DateTime DefaultExpiration
        {
            // CacheSeconds of zero or less means no absolute expiry; for example, with 60 the item
            // expires one minute after it is put.
            get { return CacheSeconds > 0 ? DateTime.UtcNow.AddSeconds(CacheSeconds) : Cache.NoAbsoluteExpiration; }
        }

        public override int Count
        {
            // Walks the whole application cache on each call, and segment marker entries are
            // counted too, since they carry the same prefix.
            get { return OwnKeys().Count; }
        }

        public override void Add(string key, object value)
        {
            // Cache.Add leaves an item already stored under the key in place, unlike Insert in the
            // Put overloads.
            Cache.Add(KeyPrefix + key, value, null, DefaultExpiration, Cache.NoSlidingExpiration, CacheItemPriority.Normal, null);
        }

        public override void Add(string key, object value, TimeSpan slidingExpiration)
        {
            // The sliding overloads pass NoAbsoluteExpiration because the ASP.NET cache rejects an
            // item with both an absolute and a sliding expiration.
            Cache.Add(KeyPrefix + key, value, null, Cache.NoAbsoluteExpiration, slidingExpiration, CacheItemPriority.Normal, null);
        }

        public override void Put(string key, object value)
        {
            Cache.Insert(KeyPrefix + key, value, null, DefaultExpiration, Cache.NoSlidingExpiration);
        }

        public override void Put(string key, object value, TimeSpan slidingExpiration)
        {
            Cache.Insert(KeyPrefix + key, value, null, Cache.NoAbsoluteExpiration, slidingExpiration);
        }

        public override void Put(string key, object value, DateTime absoluteExpiration)
        {
            Cache.Insert(KeyPrefix + key, value, null, absoluteExpiration, Cache.NoSlidingExpiration);
        }

        public override void Put(string key, object value, CacheItemPriority priority)
        {
            Cache.Insert(KeyPrefix + key, value, null, DefaultExpiration, Cache.NoSlidingExpiration, priority, null);
        }

        public override void Put(string key, object value, string[] cacheSegmentKeys)
        {
            Cache.Insert(KeyPrefix + key, value, SegmentDependency(cacheSegmentKeys), DefaultExpiration, Cache.NoSlidingExpiration);
        }

        public override void Put(string key, object value, string[] cacheSegmentKeys, TimeSpan slidingExpiration)
        {
            Cache.Insert(KeyPrefix + key, value, SegmentDependency(cacheSegmentKeys), Cache.NoAbsoluteExpiration, slidingExpiration);
        }

        public override void Put(string key, object value, string[] cacheSegmentKeys, DateTime absoluteExpiration)
        {
            Cache.Insert(KeyPrefix + key, value, SegmentDependency(cacheSegmentKeys), absoluteExpiration, Cache.NoSlidingExpiration);
        }

        public override void Put(string key, object value, CacheDependency dependency)
        {
            Cache.Insert(KeyPrefix + key, value, dependency, DefaultExpiration, Cache.NoSlidingExpiration);
        }

        public override void Put(string key, object value, CacheDependency dependency, TimeSpan slidingExpiration)
        {
            Cache.Insert(KeyPrefix + key, value, dependency, Cache.NoAbsoluteExpiration, slidingExpiration);
        }

        public override object Get(string key)
        {
            return Cache.Get(KeyPrefix + key);
        }

        public override void Remove(string key)
        {
            Cache.Remove(KeyPrefix + key);
        }

        public override void Clear()
        {
            // OwnKeys returns keys that already carry the prefix, so they go to Cache.Remove
            // unchanged; the list is collected before any removal starts.
            foreach (string key in OwnKeys())
            {
                Cache.Remove(key);
            }
        }

        /// <summary>
        /// A dependency on the segment keys; a segment that is not in the cache yet is added first,
        /// since a dependency on a missing key would drop the item at once.
        /// </summary>
        private CacheDependency SegmentDependency(string[] cacheSegmentKeys)
        {
            var keys = new List<string>();
            foreach (string segment in cacheSegmentKeys)
            {
                // For example, Put("a", v, new[] { "news" }) depends on
                // "jallavik.cacheProvider:news", so Remove("news") evicts "a".
                string segmentKey = KeyPrefix + segment;
                if (Cache.Get(segmentKey) == null)
                {
                    // The marker's value is only a placeholder; its presence is what the
                    // dependency watches.
                    Cache.Insert(segmentKey, DateTime.UtcNow);
                }
                keys.Add(segmentKey);
            }
            return new CacheDependency(null, keys.ToArray());
        }

        private static List<string> OwnKeys()
        {
            var keys = new List<string>();
            IDictionaryEnumerator entries = Cache.GetEnumerator();
            while (entries.MoveNext())
            {
                string key = entries.Key as string;
                // An ordinal comparison matches the prefix exactly, whatever the current culture.
                if (key != null && key.StartsWith(KeyPrefix, StringComparison.Ordinal))
                {
                    keys.Add(key);
                }
            }
            return keys;
        }
    }
}
