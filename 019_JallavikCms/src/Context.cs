namespace Jallavik.Cms
{
    using Jallavik.Cms.BusinessObjects.Caching;
    using Jallavik.Cms.Caching;

    /// <summary>
    /// The CMS context: the cache shared by the whole application, over the configured cache
    /// provider (the jallavik.cacheProvider section).
    /// </summary>
    public static class Context
    {
        private static readonly ICacheManager cache = new CacheManager();

        /// <summary>
        /// The application's cache.
        /// </summary>
        public static ICacheManager Cache
        {
            get { return cache; }
        }
    }
}
