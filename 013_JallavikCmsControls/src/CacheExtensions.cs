namespace Jallavik.Cms.Controls
{
    using System;
    using System.Web.Caching;

    /// <summary>
    /// The short forms of Cache.Add the search controls call: an item kept until it is removed,
    /// or until its time runs out.
    /// </summary>
    internal static class CacheExtensions
    {
        public static object Add(this System.Web.Caching.Cache cache, string key, object value)
        {
            return cache.Add(key, value, null, System.Web.Caching.Cache.NoAbsoluteExpiration, System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.Normal, null);
        }

        public static object Add(this System.Web.Caching.Cache cache, string key, object value, TimeSpan lifetime)
        {
            return cache.Add(key, value, null, DateTime.UtcNow.Add(lifetime), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.Normal, null);
        }
    }
}
