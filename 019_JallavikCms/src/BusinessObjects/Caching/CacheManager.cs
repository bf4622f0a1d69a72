/*
 * Wraps the configured cache provider so that values normally go in and come out as deep copies,
 * made by a BinaryFormatter round trip; a caller's later changes to its own object do not reach
 * the copy handed to the provider. Put overloads choose between sliding, absolute, priority,
 * dependency and segment-key variants of the provider call, and fall back to the plain variant
 * when the segment array is null or empty. List caching stores each item under its own key, then
 * stores a List<string> of those keys under the list key. Reading a list resolves those keys back
 * and treats any missing item as a miss for the whole list. Types that fail to serialize are
 * remembered in a shared static set and are passed through uncopied from then on.
 */
using Jallavik.Cms.Caching;
using Jallavik.Cms.Caching.Provider;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Web;
using System.Web.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching
{
    public class CacheManager : ICacheManager
    {
        /// <summary>
        /// Holds types whose copy threw SerializationException or InvalidCastException. Only the
        /// presence of a key matters, since the stored bool is always false, and DeepClone skips
        /// copying these types for the life of the process.
        /// </summary>
        private static ConcurrentDictionary<Type, bool> _notSerializable = new ConcurrentDictionary<Type, bool>();

        /// <summary>
        /// Re-reads CacheProviderManager.Provider on each access, so every operation goes to
        /// whatever provider that manager returns at the time of the call.
        /// </summary>
        public static CacheProvider CacheProvider
        {
            get { return CacheProviderManager.Provider; }
        }

        public int Count
        {
            get
            {
                return CacheProvider.Count;
            }
        }

        /// <summary>
        /// Add a key/value pair to the cache.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        public void Add(string key, object value)
        {
            // The value is cloned before storage, so later edits to the caller's object are not
            // seen in the stored copy.
            Object localvalue = DeepClone(value); CacheProvider.Add(key, localvalue);
        }

        /// <summary>
        /// Add a key/value pair to the cache with sliding expiration
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        /// <param name="slidingExpiration"></param>
        public void Add(string key, object value, TimeSpan slidingExpiration)
        {
            Object localvalue = DeepClone(value); CacheProvider.Add(key, localvalue, slidingExpiration);
        }

        public void Put(string key, object value, TimeSpan slidingExpiration, string[] cacheSegmentKeys = null)
        {
            var localvalue = DeepClone(value);

            // A null or empty segment array selects the provider overload without segments, so
            // callers may pass either to mean no segments.
            if (cacheSegmentKeys != null && cacheSegmentKeys.Any())
            {
                CacheProvider.Put(key, localvalue, cacheSegmentKeys, slidingExpiration);
            }
            else
            {
                CacheProvider.Put(key, localvalue, slidingExpiration);
            }
        }

        public void Put(string key, object value, DateTime absoluteExpiration, string[] cacheSegmentKeys = null)
        {
            var localvalue = DeepClone(value);

            if (cacheSegmentKeys != null && cacheSegmentKeys.Any())
            {
                CacheProvider.Put(key, localvalue, cacheSegmentKeys, absoluteExpiration);
            }
            else
            {
                CacheProvider.Put(key, localvalue, absoluteExpiration);
            }
        }

        public void Put(string key, object value, CacheItemPriority priority)
        {
            Object localvalue = DeepClone(value); CacheProvider.Put(key, localvalue, priority);
        }

        public void Put(string key, object value, CacheDependency dependency)
        {
            Object localvalue = DeepClone(value); CacheProvider.Put(key, localvalue, dependency);
        }

        public void Put(string key, object value, CacheDependency dependency, TimeSpan slidingExpiration)
        {
            Object localvalue = DeepClone(value); CacheProvider.Put(key, localvalue, dependency, slidingExpiration);
        }

        [Obsolete("Please use Put(key, value, slidingExpiration, cacheSegmentKeys)")]
        public void Put(string key, object value, string[] cacheSegmentKeys, TimeSpan slidingExpiration)
        {
            // Only reorders the arguments into the current overload; the behaviour is the same.
            Put(key, value, slidingExpiration, cacheSegmentKeys);
        }

        public void Put(string key, object value, string[] cacheSegmentKey = null)
        {
            var localvalue = DeepClone(value);

            if (cacheSegmentKey != null && cacheSegmentKey.Any())
            {
                CacheProvider.Put(key, localvalue, cacheSegmentKey);
            }
            else
            {
                CacheProvider.Put(key, localvalue);
            }
        }

        public object Get(string key)
        {
            return Get(key, true);
        }

        public object Get(string key, bool Clone)
        {
            // With Clone false the provider's object is returned without the BinaryFormatter copy;
            // Get(key) always passes true.
            if (false == Clone)
                return CacheProvider.Get(key);
            else
                return DeepClone(CacheProvider.Get(key));
        }

        public object this[string key]
        {
            // Whatever the provider returns is cloned; a missing key yields null, because
            // DeepClone returns default for null input.
            get { return DeepClone(CacheProvider.Get(key)); }
            set
            {
                // The setter uses the provider's plain Put, with no expiration and no segments.
                Object localvalue = DeepClone(value);
                CacheProvider.Put(key, localvalue);
            }
        }

        public void Remove(string key)
        {
            CacheProvider.Remove(key);
        }

        public void Clear()
        {
            CacheProvider.Clear();
        }
    
        /// <summary>
        /// Items are stored under itemKeyPrefix plus Id with the required segments, and the list
        /// key holds only the List&lt;string&gt; of those item keys with cacheSegmentKeys, which either
        /// GetCachedList reads.
        /// </summary>
        public void CacheList<T>(IEnumerable<T> list, string listKey, string itemKeyPrefix, string[] requiredSegmentKeys, string[] cacheSegmentKeys = null)
        where T : class, ICmsDataObject
        {
            InternalCacheList(list, listKey, itemKeyPrefix, (TimeSpan?)null, requiredSegmentKeys, cacheSegmentKeys);
        }

        public void CacheList<T>(IEnumerable<T> list, string listKey, string itemKeyPrefix, TimeSpan slidingExpiration, string[] requiredSegmentKeys, string[] cacheSegmentKeys = null)
        where T : class, ICmsDataObject
        {
            InternalCacheList(list, listKey, itemKeyPrefix, slidingExpiration, requiredSegmentKeys, cacheSegmentKeys);
        }

        public void CacheList<T>(IEnumerable<T> list, string listKey, string itemKeyPrefix, DateTime absoluteExpiration, string[] requiredSegmentKeys, string[] cacheSegmentKeys = null)
        where T : class, ICmsDataObject
        {
            InternalCacheList(list, listKey, itemKeyPrefix, absoluteExpiration, requiredSegmentKeys, cacheSegmentKeys);
        }

        /// <summary>
        /// The descriptor already holds the final cache keys, so no prefix is added. Items get
        /// RequiredSegmentKeys, the key list gets FullSetCacheSegmentKeys, and the list key is
        /// written last.
        /// </summary>
        public void CacheList<T>(CacheListDescriptor<T> descriptor, TimeSpan? slidingExpiration = null)
         where T : class, ICmsDataObject
        {
            // Keys are collected in the order the dictionary enumerates them, and GetCachedList
            // later returns the items in that order.
            var keys = new List<string>();

            foreach (var pair in descriptor.Items)
            {
                keys.Add(pair.Key);

                InternalPut(pair.Key, pair.Value, slidingExpiration, descriptor.RequiredSegmentKeys);
            }

            InternalPut(descriptor.ListKey, keys, slidingExpiration, descriptor.FullSetCacheSegmentKeys);
        }

        /// <summary>
        /// Both descriptor overloads give their second parameter a default, so a call with only the
        /// descriptor matches both; callers pass a typed null such as (TimeSpan?)null to pick one.
        /// </summary>
        public void CacheList<T>(CacheListDescriptor<T> descriptor, DateTime? absoluteExpiration = null)
            where T : class, ICmsDataObject
        {
            var keys = new List<string>();

            foreach (var pair in descriptor.Items)
            {
                keys.Add(pair.Key);

                InternalPut(pair.Key, pair.Value, absoluteExpiration, descriptor.RequiredSegmentKeys);
            }

            InternalPut(descriptor.ListKey, keys, absoluteExpiration, descriptor.FullSetCacheSegmentKeys);
        }

        
        /// <summary>
        /// Trace: a list key holding ["art:1","art:2"] with both items present returns two cloned
        /// items. If "art:2" has expired, the whole call returns null, and a missing list key also
        /// returns null.
        /// </summary>
        public List<T> GetCachedList<T>(string listKey, string itemKeyPrefix)
        where T : class, ICmsDataObject
        {
            List<T> list = null;

            // Reads the item keys written by InternalCacheList (itemKeyPrefix plus id).
            var idList = this[listKey] as List<string>;

            if (idList != null)
            {
                list = new List<T>();

                foreach (var id in idList)
                {
                    // The indexer already clones each item. A stored value of another type also
                    // turns into null through the as cast and aborts the list.
                    var item = this[id] as T;

                    if (item == null)
                    {
                        return null;
                    }

                    list.Add(item);
                }
            }

            // The assembled list is cloned once more as a whole before it is returned; a null list
            // stays null.
            return DeepClone(list) as List<T>;
        }

        
        /// <summary>
        /// Resolves the list the same way as the prefixed overload: each stored key is looked up as
        /// it stands, and one missing item makes the result null.
        /// </summary>
        public List<T> GetCachedList<T>(string listKey)
        where T : class, ICmsDataObject
        {
            List<T> list = null;

            var keyList = this[listKey] as List<string>;

            if (keyList != null)
            {
                list = new List<T>();

                foreach (var key in keyList)
                {
                    var item = this[key] as T;

                    if (item == null)
                    {
                        return null;
                    }

                    list.Add(item);
                }
            }

            return DeepClone(list) as List<T>;
        }

        /// <summary>
        /// Copies the object by serializing it to a MemoryStream with BinaryFormatter and
        /// deserializing it back, so the whole object graph must be serializable. Null returns
        /// default(T). A type already in _notSerializable, or one whose copy throws
        /// SerializationException or InvalidCastException, is returned as the same reference. Other
        /// exceptions propagate to the caller.
        /// </summary>
        public static T DeepClone<T>(T source)
        {
            if (source == null)
            {
                return default(T);
            }

            try
            {
                if (!_notSerializable.ContainsKey(source.GetType()))
                {
                    using (Stream stream = new MemoryStream())
                    {
                        // Setup for serialization...
                        IFormatter formatter = new BinaryFormatter();

                        // Serialize the object...                       
                        formatter.Serialize(stream, source);

                        // Go back to beginning of stream...
                        stream.Seek(0, SeekOrigin.Begin);

                        // De-serialize the stream into a new object...
                        Object resultObject = formatter.Deserialize(stream);

                        return (T)resultObject;
                    }
                }
            }
            // an exception is thrown if the object being serialized is not marked as serizable so that we don't put
            // an object in the cache that the system gave us instead of the requested one.
            catch (SerializationException)
            {
                // Records the type so later calls skip the failing attempt; the method then falls
                // through and returns the original object.
                _notSerializable.AddOrUpdate(source.GetType(), false, (t, i) => { return false; });
            }
            catch (InvalidCastException)
            {
                _notSerializable.AddOrUpdate(source.GetType(), false, (t, i) => { return false; });
            }

            return source;
        }

        public void Invalidate(string key)
        {
            this.Remove(key);
        }

        /// <summary>
        /// A segment is an ordinary cache entry whose value is its own key, stored at high
        /// priority. InvalidateCacheSegment removes it the same way Invalidate removes any key.
        /// </summary>
        public void CreateCacheSegment(string key)
        {
            this.Put(key, key, CacheItemPriority.High);
        }

        public void InvalidateCacheSegment(string key)
        {
            Invalidate(key);
        }

        /// <summary>
        /// Picks the store call for one entry. An expiration takes precedence and carries the
        /// segments along. With no expiration, a non-null segment array goes to the segment Put,
        /// which itself drops to a plain put when the array is empty. With neither, the indexer
        /// stores the value plainly. Every path clones the value.
        /// </summary>
        private void InternalPut<T>(string key, T item, TimeSpan? slidingExpiration, string[] cacheSegmentKeys)
        {
            if (slidingExpiration.HasValue)
            {
                Put(key, item, slidingExpiration.Value, cacheSegmentKeys);
            }
            else if (cacheSegmentKeys != null)
            {
                this.Put(key, item, cacheSegmentKeys);
            }
            else
            {
                this[key] = item;
            }
        }

        /// <summary>
        /// Example: prefix "art:" and Id 15 give the key "art:15". Duplicate Ids overwrite the same
        /// entry and appear twice in the key list. All items are written before the list key.
        /// </summary>
        private void InternalCacheList<T>(IEnumerable<T> list, string listKey, string itemKeyPrefix, TimeSpan? slidingExpiration, string[] requiredSegmentKeys, string[] cacheSegmentKeys)
        where T : class, ICmsDataObject
        {
            var idList = new List<string>();

            foreach (var item in list)
            {
                idList.Add(itemKeyPrefix + item.Id);

                var detailKey = itemKeyPrefix + item.Id;

                InternalPut(detailKey, item, slidingExpiration, requiredSegmentKeys);
            }

            InternalPut(listKey, idList, slidingExpiration, cacheSegmentKeys);
        }

        /// <summary>
        /// Makes the same choice as the sliding-time overload, with an absolute expiration in place
        /// of the sliding one.
        /// </summary>
        private void InternalPut<T>(string key, T item, DateTime? absoluteExpiration, string[] cacheSegmentKeys)
        {
            if (absoluteExpiration.HasValue)
            {
                Put(key, item, absoluteExpiration.Value, cacheSegmentKeys);
            }
            else if (cacheSegmentKeys != null)
            {
                this.Put(key, item, cacheSegmentKeys);
            }
            else
            {
                this[key] = item;
            }
        }

        /// <summary>
        /// Same flow as the sliding-time overload, using absolute expiration for both the items and
        /// the key list.
        /// </summary>
        private void InternalCacheList<T>(IEnumerable<T> list, string listKey, string itemKeyPrefix, DateTime? absoluteExpiration, string[] requiredSegmentKeys, string[] cacheSegmentKeys)
        where T : class, ICmsDataObject
        {
            var idList = new List<string>();

            foreach (var item in list)
            {
                idList.Add(itemKeyPrefix + item.Id);

                var detailKey = itemKeyPrefix + item.Id;

                InternalPut(detailKey, item, absoluteExpiration, requiredSegmentKeys);
            }

            InternalPut(listKey, idList, absoluteExpiration, cacheSegmentKeys);
        }
    }
}
