using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms;
using Jallavik.Cms.Community;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.BusinessObjects.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    /// <summary>
    /// Defines a flag cache class, inherits from the cache service class.
    /// Includes methods to retrieve, save and delete cached flags.
    /// </summary>
    public class FlagCache : CacheService<IFlagManager>, IFlagManager
    {
        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.Community.FlagCache class.
        /// </summary>
        public FlagCache()
            : base()
        { }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.Community.FlagCache class with a specified cache lifetime.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        public FlagCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.Community.FlagCache class with specified cache
        /// lifetime and expiration methodology.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        /// <param name="expirationType">Specifies the expiration methodology.</param>
        public FlagCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        { }

        /// <summary>
        /// Gets the prefix which indentifies entries pertaining to the Flag module.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                // This prefix is also passed to CacheList for every cached flag list.
                return "flag:";
            }
        }

        /// <summary>
        /// Adds a given flag.
        /// </summary>
        /// <param name="ObjectFlagData">Specifies the flag to add.</param>
        /// <returns>Flag information if the operation is successful.</returns>
        public ObjectFlagData Add(ObjectFlagData ObjectFlagData)
        {
            // Add, Update and Delete go straight to the service and clear no cached flags or
            // lists.
            return Service.Add(ObjectFlagData);
        }

        /// <summary>
        /// Updates a flag with the provided information.
        /// </summary>
        /// <param name="ObjectFlagData">The information to update.</param>
        /// <returns>Updated flag information if the operation is successful.</returns>
        public ObjectFlagData Update(ObjectFlagData ObjectFlagData)
        {
            return Service.Update(ObjectFlagData);
        }

        /// <summary>
        /// Deletes the flag with the given identifier.
        /// </summary>
        /// <param name="id">Specifies the flag identifier.</param>
        public void Delete(long id)
        {
            Service.Delete(id);
        }

        /// <summary>
        /// Retrieves the flag with the given identifier.
        /// </summary>
        /// <param name="id">Specifies the required flag identifier.</param>
        /// <returns>The specified flag information if the operation is successful.</returns>
        public ObjectFlagData GetItem(long id)
        {
            string cacheKey = GetCacheKey(id);
            // A miss, or a key holding another type, gives null and falls through to the service.
            ObjectFlagData returnvalue = this[cacheKey] as ObjectFlagData;
            if (returnvalue == null)
            {
                returnvalue = Service.GetItem(id);
                this.CacheItem(cacheKey, returnvalue);
            }

            return returnvalue;
        }

        /// <summary>
        /// Retrieves a list of flags that a user has marked with the given criteria.
        /// </summary>
        /// <param name="criteria">Specifies a criteria object with which to filter the results.</param>
        /// <returns>A list of flags matching the given criteria if the operation is successful.</returns>
        public List<ObjectFlagData> GetList(FlagCriteria criteria)
        {
            string listKey = GetCacheKey(criteria);
            List<ObjectFlagData> returnVal = GetCachedList<ObjectFlagData>(listKey);
            // The total is stored apart from the list because a cache hit skips the service call
            // that would set it on the criteria.
            string totalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria);
            if (returnVal == null)
            {
                returnVal = Service.GetList(criteria);
                CacheList(returnVal, listKey, KeyPrefix);
                // Zero totals are not stored, so an empty result leaves no paging entry.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(totalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // if there is a cached record for paging info, use it:
                PagingInfo cachedPagingInfo = GetCachedPagingInfo(totalRecordsCacheKey);
                // The larger total wins. Example: the caller passes 0 and the cached total is 9,
                // so the caller receives 9; a caller already holding 12 keeps 12.
                if (cachedPagingInfo != null && cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return returnVal;
        }

        /// <summary>
        /// The ref argument is never reassigned; this only forwards to GetList.
        /// </summary>
        List<ObjectFlagData> IFlagManager.GetListRef(ref FlagCriteria criteria)
        {
            return GetList(criteria);
        }
    }
}
