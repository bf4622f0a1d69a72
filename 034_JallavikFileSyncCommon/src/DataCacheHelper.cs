using System;
using System.Collections.Generic;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// This is a single cache with one shared timestamp. Any add refreshes the age of every entry,
    /// so none of them expires on its own.
    /// </summary>
    public class DataCacheHelper<K, V> where V : new()
    {
        private Dictionary<K, V> _cacheLookUp = new Dictionary<K, V>();
        private object _cacheLookUpSyncLock = new object();
        /// <summary>
        /// When both limits are set, an entry is returned if either one has not yet run out. When
        /// neither is set, a lookup never returns a hit.
        /// </summary>
        private int? _cacheExpirySeconds = null;
        private int? _cacheExpiryMins = null;
        private DateTime? _lastCacheUpdateTime = null;

        public DataCacheHelper(int? cacheExpiryMins = null, int? cacheExpirySecs = null)
        {
            if (cacheExpiryMins != null)
            {
                _cacheExpiryMins = cacheExpiryMins;
            }

            if (cacheExpirySecs != null)
            {
                _cacheExpirySeconds = cacheExpirySecs;
            }
        }

        public void ClearCache()
        {
            //thread protect against multiple access
            lock (_cacheLookUpSyncLock)
            {
                if (_cacheLookUp != null)
                {
                    _cacheLookUp.Clear();
                    // Setting the time to MinValue makes every later age check fail until the next
                    // add.
                    _lastCacheUpdateTime = DateTime.MinValue;
                }
            }
        }

        public void AddToCache(K key, V value)
        {
            //thread protect against multiple access
            lock (_cacheLookUpSyncLock)
            {
                if (!_cacheLookUp.ContainsKey(key))
                {
                    _cacheLookUp.Add(key, value);
                }
                else
                {
                    _cacheLookUp[key] = value;
                }
            }

            // The timestamp is written outside the lock.
            _lastCacheUpdateTime = DateTime.UtcNow;
        }

        public bool GetCachedItem(K key, ref V value)
        {
             //thread protect against multiple access
            lock (_cacheLookUpSyncLock)
            {
                //check if in cache and if the cache has items 
                //and the cache has been populated
                if (_cacheLookUp.ContainsKey(key) && _lastCacheUpdateTime != null)
                {
                    //is the cache based on minutes aging
                    if (_cacheExpiryMins != null)
                    {
                        //check if the cache has expired
                        TimeSpan timeSinceLastCacheUpdate = DateTime.UtcNow - _lastCacheUpdateTime.Value;
                        // For example, with a limit of 5 minutes, an age of 4.9 minutes is a hit
                        // and an age of exactly 5 minutes is a miss.
                        if (timeSinceLastCacheUpdate.TotalMinutes < _cacheExpiryMins.Value)
                        {
                            //return the cached item
                            value = _cacheLookUp[key];
                            return true;
                        }
                    }

                    if (_cacheExpirySeconds != null)
                    {
                        //check if the cache has expired
                        if ((DateTime.UtcNow - _lastCacheUpdateTime.Value).TotalSeconds < _cacheExpirySeconds.Value)
                        {
                            //return the cached item
                            value = _cacheLookUp[key];
                            return true;
                        }
                    }
                }
            }

            // On a miss, the value passed in by ref is left unchanged.
            return false;
        }
    }
}
