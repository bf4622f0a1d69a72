/*
 * Wraps the platform context cache, placing every key under an "ApplicationCache" component so
 * that these entries stay apart from others. When there is no HTTP context, every call does
 * nothing. Each Insert first calls Invalidate on the same key and then stores the item, so any
 * stale entry is removed before the new one is put. Each public method catches exceptions and logs
 * them with the key, and Get falls back to default(T).
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Web;
using System.Web.Caching;
using Jallavik.Cms.Common.Cache;
using Jallavik.Cms;

namespace Jallavik.Cms.Common.Cache
{
    public static class ApplicationCache
    {
        /// <summary>
        /// Only the timed Insert overload takes this lock; the other methods run without it.
        /// </summary>
        private static Object _padLock = new Object();

        private const string APPLICATION_CACHE_COMPONENT = "ApplicationCache";

        /// <summary>
        /// Calls made with no current HttpContext store nothing and read back default values.
        /// </summary>
        public static bool ContextIsValid
        {
            get
            {
                return (null != HttpContext.Current);
            }
        }
     
        public static void Insert(string key, Object item)
        {
            try
            {
                if (!ContextIsValid)
                {
                    return;
                }

                // Because removal comes before Put, a Put that throws leaves no entry behind
                // rather than the old one.
                Invalidate(key);
                // CacheHelper.MakeUniqueKey builds the key, so "Site_List" becomes
                // "urn:Jallavik:ApplicationCache:Site:List". A null key throws there and is caught
                // below.
                Jallavik.Cms.Context.Cache.Put(CacheHelper.MakeUniqueKey(key, APPLICATION_CACHE_COMPONENT), item, (string[])null);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
                Jallavik.Cms.EkException.LogException("ApplicationCache.Insert::CacheKey-->>" + key);
            }
        }

        public static void Insert(string key, Object item, string dependency)
        {
            try
            {   
                if(!ContextIsValid)
                {
                    return;
                }

                Invalidate(key);
                // The string goes to CacheDependency as a file path, which ties the entry to that
                // file.
                Jallavik.Cms.Context.Cache.Put(CacheHelper.MakeUniqueKey(key, APPLICATION_CACHE_COMPONENT), item, new CacheDependency(dependency));
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
                Jallavik.Cms.EkException.LogException("ApplicationCache.Insert::CacheKey-->>" + key + "_Dependency-->>" + dependency);
            }
        }
        
        public static void Insert(string key, Object item, double seconds)
        {
            try
            {
                lock (_padLock)
                {
                    if (!ContextIsValid)
                    {
                        return;
                    }

                    // With seconds zero or negative nothing happens: the old entry is neither
                    // removed nor replaced.
                    if (seconds > 0)
                    {
                        Invalidate(key);
                        // The expiry passed is an absolute UTC time, so 300 seconds requested at
                        // 12:00:00 UTC gives 12:05:00 UTC.
                        Jallavik.Cms.Context.Cache.Put(CacheHelper.MakeUniqueKey(key, APPLICATION_CACHE_COMPONENT), item, DateTime.UtcNow.AddSeconds(seconds), (string[])null);
                    }
                }
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
                Jallavik.Cms.EkException.LogException("ApplicationCache.Insert::CacheKey->>" + key + "_CacheInterval-->>" + seconds.ToString());
            }
        }

        public static void Invalidate(string key)
        {
            try
            {
                if (ContextIsValid)
                {
                    Jallavik.Cms.Context.Cache.Remove(CacheHelper.MakeUniqueKey(key, APPLICATION_CACHE_COMPONENT));
                }
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
                Jallavik.Cms.EkException.LogException("ApplicationCache.Invalidate::CacheKey->>" + key);
            }
        }

        public static T Get<T>(string key)
        {
            try
            {
                if(ContextIsValid)
                {
                    // Lookups use the same namespaced key as Insert, so a raw key that was never
                    // stored here is not found.
                    object item = Jallavik.Cms.Context.Cache.Get(CacheHelper.MakeUniqueKey(key, APPLICATION_CACHE_COMPONENT));
                    if(item != null)
                    {
                        // If the stored value has another type, this cast throws and the catch
                        // turns it into a logged default(T).
                        return (T)item;
                    }
                }
                // This line is reached when there is no context or the key holds nothing, so
                // Get<int> on a missing key returns 0.
                return default(T);
            }
            catch(Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
                Jallavik.Cms.EkException.LogException("ApplicationCache.Get::CacheKey->>" + key);
                return default(T);
            }
        }

    }

}
