/*
 * Wraps a smart form configuration service with a read-through cache: reads look up a key, call
 * base.Service on a miss and store the result, while writes go to the service first and then
 * invalidate. Single items and lists are tagged with the two segment keys from CreateSegmentKeys,
 * and lists also carry the key of each item they hold, so invalidating one item's key as a segment
 * reaches every cached list that contains it. GetList also stores the paging total beside the list
 * so that a cached page can still report it.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Content
{
    using Jallavik.Cms;
	using Jallavik.Cms.Common;
	using Jallavik.Cms.Content;
	using Microsoft.Practices.EnterpriseLibrary.Validation;
	using System.Collections.Generic;
    using System.Linq;

    public class SmartFormConfigurationCache
		: CacheService<ISmartFormConfigurationManager>, ISmartFormConfigurationManager
	{
		/// <summary>
		/// cacheSeconds and expirationType go unchanged to CacheService; the parameterless
		/// constructor leaves them to the base.
		/// </summary>
		public SmartFormConfigurationCache()
		{
		}
		
		public SmartFormConfigurationCache(int cacheSeconds)
			: base(cacheSeconds)
		{
		}
		
		public SmartFormConfigurationCache(int cacheSeconds, int expirationType)
			: base(cacheSeconds, expirationType)
		{
		}
		
        protected override string KeyPrefix
        {
            get
            {
                return "Segment:Jallavik:SmartformConfiguration";
            }
        }

        /// <summary>
        /// Creates the segment keys.
        /// </summary>
        /// <returns>Generic List of created segment cache keys to be used when saving cached objects.</returns>
        protected override List<string> CreateSegmentKeys()
        {
            // The broad segment for all cached CMS data comes first, then the one for smart form
            // configurations; each call builds a new list, so callers may append to it.
            return new List<string>()
            {
                "Segment:Jallavik",
                 "Segment:Jallavik:SmartformConfiguration"
            };
        }
		
		public SmartFormConfigurationData Add(SmartFormConfigurationData smartFormCongigurationData)
		{
			return base.Service.Add(smartFormCongigurationData);
		}
		
		public SmartFormConfigurationData Update(SmartFormConfigurationData smartFormCongigurationData)
		{
			SmartFormConfigurationData retVal = base.Service.Update(smartFormCongigurationData);
			
			// The item's key is used as a segment, which drops the lists that CacheList tagged
			// with it; this runs after the service call, so an update that throws leaves the cache
			// as it was.
			InvalidateCacheSegment(this.GetCacheKey(smartFormCongigurationData.Id));
			
			return retVal;
		}
		
		public void Delete(long id)
		{
			base.Service.Delete(id);
			
			InvalidateCacheSegment(this.GetCacheKey(id));
		}
		
		public SmartFormConfigurationData GetItem(long id)
		{
			string key = this.GetCacheKey(id);

			SmartFormConfigurationData cachedObject = this[key] as SmartFormConfigurationData;
			if (null == cachedObject)
			{
				cachedObject = base.Service.GetItem(id);

				CacheItem(key, cachedObject, this.CreateSegmentKeys());
			}

			return cachedObject;
		}

		public List<SmartFormConfigurationData> GetList(SmartFormConfigurationCriteria criteria)
		{
			string key = this.GetCacheKey(criteria);
			List<SmartFormConfigurationData> cachedList = this.GetCachedList<SmartFormConfigurationData>(key);

			string totalRecKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);
			if (null == cachedList)
			{
				cachedList = base.Service.GetList(criteria);
				this.CacheList(key, cachedList);

				// A total of zero is not stored, so a later hit finds no paging entry and leaves
				// the caller's total as it is.
				if (criteria.PagingInfo.TotalRecords > 0)
				{
					this.CacheItem(totalRecKey, criteria.PagingInfo);
				}
			}
			else
			{
				PagingInfo pagingInfo = this.GetCachedPagingInfo(totalRecKey);
				// Only a larger cached total is copied in; for example, a cached 42 against the
				// caller's 0 sets the caller's TotalRecords to 42.
				if ((null != pagingInfo) && (pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
				{
					criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
				}
			}

			return cachedList;
		}

		List<SmartFormConfigurationData> ISmartFormConfigurationManager.GetListRef(ref SmartFormConfigurationCriteria criteria)
		{
			return this.GetList(criteria);
		}

		public List<SmartFormIndexFieldData> GetXmlSearchFieldData(long id)
		{
			string key = this.GetCacheKey(id);
			List<SmartFormIndexFieldData> cachedList = this.GetCachedList<SmartFormIndexFieldData>(key);
			if (null == cachedList)
			{
				cachedList = base.Service.GetXmlSearchFieldData(id);
				this.CacheList(key, cachedList);
			}

			return cachedList;
		}		

		protected virtual void CacheList(string listKey, List<SmartFormIndexFieldData> list)
		{
			List<string> segmentKeys = CreateSegmentKeys();
			// A list holding items 5 and 9 gets the two base segments plus the cache keys for 5
			// and 9.
			segmentKeys.AddRange(list.Select(data => this.GetCacheKey(data.Id)));
			
			this.CacheList(list, listKey, this.KeyPrefix, segmentKeys.ToArray());
		}
		
		protected virtual void CacheList(string listKey, List<SmartFormConfigurationData> list)
		{
			List<string> segmentKeys = CreateSegmentKeys();
			segmentKeys.AddRange(list.Select(data => this.GetCacheKey(data.Id)));
			
			this.CacheList(list, listKey, this.KeyPrefix, segmentKeys.ToArray());
        }
    }
}
