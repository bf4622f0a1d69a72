/*
 * Caches user custom properties for a custom property manager service. GetItem and GetList read
 * through the cache and fill it from Service on a miss, while Add, Update and Delete pass straight
 * to Service. GetList stores the paging total under a separate key so later cache hits can still
 * report it.
 */
#region

using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;
using static Jallavik.Cms.ObjectFactory;
using Jallavik.Cms.Settings;
using Jallavik.Cms.User;

#endregion

namespace Jallavik.Cms.BusinessObjects.Caching.Settings
{
    public class UserCustomPropertyCache : CacheService<ICustomPropertyManager>, ICustomPropertyManager
    {
        #region Constructor

        public UserCustomPropertyCache()
        {
        }

        public UserCustomPropertyCache(int cacheSeconds) : base(cacheSeconds)
        {
        }

        public UserCustomPropertyCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType)
        {
        }

        #endregion

        #region Helpers

        protected override string KeyPrefix
        {
            get { return "userCustomProperty:"; }
        }

        #endregion

        #region ICustomPropertyManager Members

        public UserCustomPropertyData Add(UserCustomPropertyData userData)
        {
            return Service.Add(userData);
        }

        public UserCustomPropertyData Update(UserCustomPropertyData userData)
        {
            return Service.Update(userData);
        }

        public void Delete(long id)
        {
            Service.Delete(id);
        }

        public UserCustomPropertyData GetItem(long id)
        {
            var cacheKey = GetCacheKey(id);
            // A miss, or an entry of another type, leaves item null and falls through to the
            // service.
            var item = this[cacheKey] as UserCustomPropertyData;

            if (null == item)
            {
                item = Service.GetItem(id);
                CacheItem(cacheKey, item);
            }
            return item;
        }

        public List<UserCustomPropertyData> GetList(Jallavik.Cms.User.CustomPropertyCriteria criteria)
        {
            var cacheKeyList = GetCacheKey(criteria);
            var customProperties = GetCachedList<UserCustomPropertyData>(cacheKeyList);

            var pagingInfoTotalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (null == customProperties)
            {
                customProperties = Service.GetList(criteria);
                // The list is cached under the criteria key with the userCustomProperty: prefix,
                // and its total is stored only when the service reported more than zero records.
                CacheList(customProperties, cacheKeyList, KeyPrefix);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingInfoTotalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // NOTE: Since we share totals with the user cache service, total records may be off if we're caching a 
                // small subset of records. 
                var pagingInfo = GetCachedPagingInfo(pagingInfoTotalRecordsCacheKey);

                // The cached total can only raise the caller's count: with 40 cached and 0 on the
                // criteria, TotalRecords becomes 40.
                if ((null != pagingInfo) && (pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return customProperties;
        }

        #endregion

        // Override the BaseService implementation to return List of T
        List<UserCustomPropertyData> ICustomPropertyManager.GetListRef(ref Jallavik.Cms.User.CustomPropertyCriteria criteria)
        {
            // The ref variable itself is never reassigned; GetList works on the same criteria.
            return GetList(criteria);
        }
    }
}
