namespace Jallavik.Cms.BusinessObjects.Caching.Settings
{
    using System;
    using Jallavik.Cms;
    using Jallavik.Cms.BusinessObjects.Settings.Registration;

    /// <summary>
    /// Caches registration service data.
    /// </summary>
    public class RegistrationServiceCache : CacheService<IRegistrationServiceDal>, IRegistrationServiceDal, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the RegistrationServiceCache class.
        /// </summary>
        public RegistrationServiceCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the RegistrationServiceCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        public RegistrationServiceCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the RegistrationServiceCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        /// <param name="expirationType">The expiration type.</param>
        public RegistrationServiceCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        #region IRegistrationServiceDal Members

        /// <summary>
        /// Gets the cache key prefix.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                return "IRegistrationServiceDal:";
            }
        }

        /// <summary>
        /// Add
        /// </summary>
        /// <param name="data">data</param>
        public void Add(RegistrationData data)
        {
            // The key is the URN of the lowercased FileId, so ids that differ only in letter case
            // share one entry.
            string key = this.getCacheName(data.FileId).AbsoluteUri;

            if (!string.IsNullOrEmpty(key))
            {
                RegistrationData cachedObject = this[key] as RegistrationData;

                if (cachedObject != null)
                {
                    // If an entry is already cached for this file id, Add returns without calling
                    // the service.
                    return;
                }
            }

            this.Service.Add(data);

            // The entry is written only after the service add returns. If the add throws, nothing
            // is cached.
            this.CacheItem(key, data);
        }

        /// <summary>
        /// Retrieve an item
        /// </summary>
        /// <param name="fileId">id unique to a particular service</param>
        /// <returns>data</returns>
        public RegistrationData GetItem(string fileId)
        {
            // Reads skip the cache. Entries written by Add are only used to skip repeat adds.
            return this.Service.GetItem(fileId);
        }

        #endregion

        private Uri getCacheName(string FileID)
        {
            try
            {
                // ToLower uses the current culture.
                return new Uri("urn:Jallavik:SqlRegistrationServiceDalItems:" + FileID.ToLower());
            }
            catch (Exception)
            {
                // Any failure while building the URI returns null instead of throwing.
                return null;
            }
        }
    }
}
