/*
 * Caches collections for a collection manager service and tags each cached entry with segment
 * keys, so invalidating one key can evict many entries. Single collections are cached under their
 * id key with the Jallavik and collection segments. Lists are cached with those segments plus
 * every member's id key, so invalidating a collection's key also drops each list that holds it.
 * Writes call Service and then invalidate the affected key, except Update, which invalidates
 * first, and Add, which clears the whole collection segment.
 */
#region

using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;
using static Jallavik.Cms.ObjectFactory;
using Jallavik.Cms.Organization;

#endregion

namespace Jallavik.Cms.BusinessObjects.Caching.Organization
{
    public class CollectionCache : CacheService<ICollectionManager>, ICollectionManager
    {
        #region Constructor

        public CollectionCache()
        {
        }

        public CollectionCache(int cacheSeconds) : base(cacheSeconds)
        {
        }

        public CollectionCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType)
        {
        }

        #endregion

        protected override string KeyPrefix
        {
            // Equals the second entry of CreateSegmentKeys, so invalidating this prefix, as Add
            // does, evicts every item and list tagged with the collection segment.
            get { return "Segment:Jallavik:Collection:"; }
        }

        #region ICollectionManager

        public ContentCollectionData Add(ContentCollectionData collectionData)
        {
            // The general collection segment is cleared after the service call, so all cached
            // lists are dropped and reload with the new collection.
            var result = Service.Add(collectionData);
            InvalidateCacheSegment(KeyPrefix);
            return result;
        }

        public ContentCollectionData Update(ContentCollectionData collectionData)
        {
            // Invalidation runs before the service update, dropping the cached item and every
            // cached list whose segment keys include this collection's key.
            InvalidateCacheSegment(GetCacheKey(collectionData.Id));
            return Service.Update(collectionData);
        }

        public void Delete(long folderId)
        {
            Service.Delete(folderId);
            var cacheKey = GetCacheKey(folderId);
            InvalidateCacheSegment(cacheKey);
        }

        public ContentCollectionData GetItem(long collectionId)
        {
            var cacheKey = GetCacheKey(collectionId);
            var item = this[cacheKey] as ContentCollectionData;

            if (null == item)
            {
                item = Service.GetItem(collectionId);
                var cacheKeyList = CreateSegmentKeys();
                // Tagging the item with the two segment keys lets a Jallavik-wide or
                // collection-wide invalidation evict it, as well as an invalidation of its own
                // key.
                CacheItem(cacheKey, item, cacheKeyList);
            }

            return item;
        }

        public List<ContentCollectionData> GetList(CollectionCriteria criteria)
        {
            var cacheKey = GetCacheKey(criteria);
            var collections = GetCachedList<ContentCollectionData>(cacheKey);
            var pagingInfoTotalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (null == collections)
            {
                collections =  Service.GetList(criteria);
                CacheList(cacheKey, collections);

                // A total is cached only when the service reported more than zero records; on a
                // later hit the cached total can only raise the caller's count, never lower it.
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

                if ((null != pagingInfo) && (pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return collections;
        }

        // Override the BaseService implementation to return List of T
        List<ContentCollectionData> ICollectionManager.GetListRef(ref CollectionCriteria criteria)
        {
            return GetList(criteria);
        }

        #endregion

        #region Helpers
        protected override List<string> CreateSegmentKeys()
        {
            return new List<string> { "Segment:Jallavik", "Segment:Jallavik:Collection:" };
        }

		/// <summary>
		/// Puts a list of collections into cache
		/// </summary>
		/// <param name="listKey">Key to assign to the list</param>
		/// <param name="data">List of collections to cache</param>
		private void CacheList(string listKey, List<ContentCollectionData> data)
        {
            var cacheDescriptor = new CacheListDescriptor<ContentCollectionData>();
            var segmentKeys = CreateSegmentKeys();

            foreach (var content in data)
            {
                // If this key has already been added, don't add it again.
                var key = GetCacheKey(content.Id);
                // The check runs against the growing segment list, so a collection that appears
                // twice in data is added to Items only once.
                var keyExists = segmentKeys.Exists(x => x == key);

                if (!keyExists)
                {
                    segmentKeys.Add(key);
                    cacheDescriptor.Items.Add(key, content);
                }
            }

            cacheDescriptor.ListKey = listKey;
            // Required keys are a fresh copy of the two segments, while the full set adds each
            // member's id key. Collections 3 and 8 give both segments plus the keys for ids 3 and
            // 8.
            cacheDescriptor.RequiredSegmentKeys = CreateSegmentKeys().ToArray();
            cacheDescriptor.FullSetCacheSegmentKeys = segmentKeys.ToArray();
            base.CacheList(cacheDescriptor);
        }

        #endregion

		public void AddContent(long collectionId, long contentId)
		{
			try
			{
				Service.AddContent(collectionId, contentId);
				// Runs only when the service call returns; if the call throws, the cache is left
				// as it is, and the exception is logged and rethrown with its stack.
				InvalidateCacheSegment(GetCacheKey(collectionId));
			}
			catch (Exception e)
			{
				EkException.LogException(e);
				throw;
			}
		}

	    public void DeleteContent(long collectionId, long contentId)
		{
		    try
			{
				Service.DeleteContent(collectionId, contentId);
                InvalidateCacheSegment(GetCacheKey(collectionId));
		    }
		    catch (Exception e)
			{
				EkException.LogException(e);
				throw;
			}
		}

		public void UpdateItemOrder(long collectionId, IEnumerable<long> contentIdlist)
		{
			try
			{
				Service.UpdateItemOrder(collectionId, contentIdlist);
                // Dropping the collection key also evicts the cached lists tagged with it, so they
                // reload in the new order.
                InvalidateCacheSegment(GetCacheKey(collectionId));
		    }
		    catch (Exception e)
			{
				EkException.LogException(e);
				throw;
			}
		}
    }
}
