namespace Jallavik.Cms.BusinessObjects.Caching
{
    using Jallavik.Cms;
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Search;

    /// <summary>
    /// Caches the search settings.
    /// </summary>
    public class SearchSettingsCache : CacheService<ISearchSettings>, ISearchSettings, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the SearchSettingsCache class.
        /// </summary>
        public SearchSettingsCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the SearchSettingsCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        public SearchSettingsCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the SearchSettingsCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        /// <param name="expirationType">The expiration type.</param>
        public SearchSettingsCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        /// <summary>
        /// Gets the cache key.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                return "searchSettings:";
            }
        }

        #region ISearchSettings Members
        /// <summary>
        /// Gets the search settings.
        /// </summary>
        /// <returns>The search settings data.</returns>
        public SearchSettingsData GetItem()
        {
            // There is a single settings object, so the key is always built from the fixed id 0.
            string key = this.GetCacheKey(0);

            SearchSettingsData cachedItem = this[key] as SearchSettingsData;

            if (cachedItem == null)
            {
                // The settings are fetched from the service only when nothing is cached under that
                // key.
                cachedItem = this.Service.GetItem();
                // The settings are cached with no segment keys.
                this.CacheItem(key, cachedItem);
            }

            return cachedItem;
        }
        #endregion
    }
}
