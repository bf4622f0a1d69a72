/*
 * Caches values for the length of one HTTP request in HttpContext.Current.Items, grouped by
 * component name. A counter for each component caps its group at 100 entries. Insert checks that
 * counter, invalidates any existing entry, adds the item and increments the counter. Invalidate
 * removes the entry and decrements, so replacing a key leaves the count unchanged. The counter is
 * itself stored in Items under a key built from the component name, and the overloads that take no
 * component use one shared generic component. Failures are logged and swallowed, and reads fall
 * back to default(T).
 */
using Jallavik.Cms;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Web;


namespace Jallavik.Cms.Common.Cache
{
    /// <summary>
    /// T only types the stored and returned value. Neither item keys nor counter keys include T, so
    /// RequestCache&lt;string&gt; and RequestCache&lt;int&gt; share entries and counts for the same
    /// component.
    /// </summary>
    public class RequestCache<T>
    {
        /// <summary>
        /// The constructor is private because every member is static.
        /// </summary>
        private RequestCache()
        {
            ;
        }

        #region private

        private const string REQUEST_CACHE_GENERIC_COMPONENT = "RequestCacheGenericComponent";
        private const string REQUEST_CACHE_COMPONENT_COUNT_ID = "RequestCacheComponentCount";
        /// <summary>
        /// This is an inclusive upper bound on the entries each component may hold within one
        /// request.
        /// </summary>
        private const Int32 REQUEST_CACHE_COMPONENT_MAXCOUNT = 100;

        protected static bool ContextIsValid
        {
            get
            {
                return (null != HttpContext.Current);
            }
        }

        protected static Int32 GetComponentCacheCount(string componentName)
        {
            Int32 retCount = 0;
            try
            {
                // The arguments are swapped relative to item keys, so component "News" gives the
                // key "urn:Jallavik:RequestCacheComponentCount:News".
                string countId = CacheHelper.MakeUniqueKey(componentName, REQUEST_CACHE_COMPONENT_COUNT_ID);
                if(ContextIsValid && 
                        HttpContext.Current.Items.Contains(countId))
                {
                    retCount = (Int32)(HttpContext.Current.Items[countId]);
                }
            }
            catch (Exception ex)
            {
                // A stored value that is not an Int32 makes the cast fail, so the count reads as
                // 0.
                retCount = 0;
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
            }
            return retCount;
        }

        protected static bool AllowedCacheCount(Int32 count)
        {
            // Callers pass the count as it would be after the insert, so 99 existing entries allow
            // one more and 100 block it.
            return (count <= REQUEST_CACHE_COMPONENT_MAXCOUNT);
        }

        protected static void IncrementComponentCacheCount(string componentName)
        {
            try
            {
                if(!ContextIsValid)
                {
                    return;
                }

                Int32 currentCount = GetComponentCacheCount(componentName);
                string countId = CacheHelper.MakeUniqueKey(componentName, REQUEST_CACHE_COMPONENT_COUNT_ID);
                // Items.Add throws on an existing key, so the old count is removed before the new
                // one is added.
                if(HttpContext.Current.Items.Contains(countId))
                {
                    HttpContext.Current.Items.Remove(countId);
                }
                HttpContext.Current.Items.Add(countId, ++currentCount);
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
            }
        }

        protected static void DecrementComponentCacheCount(string componentName)
        {
            try
            {
                if(!ContextIsValid)
                {
                    return;
                }

                Int32 currentCount = GetComponentCacheCount(componentName);
                // At zero the decrement gives -1 and nothing is written, so the count never drops
                // below 0.
                if(--currentCount >= 0)
                {
                    string countId = CacheHelper.MakeUniqueKey(componentName, REQUEST_CACHE_COMPONENT_COUNT_ID);
                    if(HttpContext.Current.Items.Contains(countId))
                    {
                        HttpContext.Current.Items.Remove(countId);
                    }
                    HttpContext.Current.Items.Add(countId, currentCount);
                }                
            }
            catch (Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
            }
        }
        #endregion

        public static void Insert(string key, T item)
        {
            // This overload uses the shared generic component, so all entries stored without a
            // component count against one limit of 100.
            RequestCache<T>.Insert(key, REQUEST_CACHE_GENERIC_COMPONENT, item);
        }

        public static void Insert(string key, string componentName, T item)
        {
            try
            {
                if(!ContextIsValid)
                {
                    return;
                }

                // The limit is checked before Invalidate runs. With 100 entries, even re-inserting
                // an existing key is skipped and the old value stays.
                if(AllowedCacheCount((GetComponentCacheCount(componentName) + 1)))
                {
                    Invalidate(key, componentName);
                    // Items.Add would throw on a duplicate key; the Invalidate call above has
                    // already removed any previous entry.
                    HttpContext.Current.Items.Add(CacheHelper.MakeUniqueKey(key, componentName), item);
                    // Together with the decrement in Invalidate, replacing a key leaves the count
                    // where it was.
                    IncrementComponentCacheCount(componentName);
                }
            }
            catch(Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
            }
        }


        public static void Invalidate(string key)
        {
            RequestCache<T>.Invalidate(key, REQUEST_CACHE_GENERIC_COMPONENT);
        }

        public static void Invalidate(string key, string componentName)
        {
            try
            {
                if(!ContextIsValid)
                {
                    return;
                }
                string fullKey = CacheHelper.MakeUniqueKey(key, componentName);
                if(HttpContext.Current.Items.Contains(fullKey))
                {
                    HttpContext.Current.Items.Remove(fullKey);
                    // Only entries actually found are counted down, so invalidating a key that is
                    // absent leaves the count alone.
                    RequestCache<T>.DecrementComponentCacheCount(componentName);
                }
            }
            catch(Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
            }

        }

        public static T Get(string key)
        {
            return RequestCache<T>.Get(key, REQUEST_CACHE_GENERIC_COMPONENT);
        }

        public static T Get(string key, string componentName)
        {
            try
            {
                String fullKey = CacheHelper.MakeUniqueKey(key, componentName);
                // A null key or component makes MakeUniqueKey throw before the context check runs,
                // and a value of another type fails the cast; in both cases the catch returns
                // default(T).
                if(ContextIsValid && HttpContext.Current.Items.Contains(fullKey))
                {
                    return (T)HttpContext.Current.Items[fullKey];
                }
                // A missing key or no context returns default(T), which is null for reference
                // types and 0 for int.
                return default(T);
            }
            catch(Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex, EventLogEntryType.Error);
                return default(T);
            }
        }

    }

}
