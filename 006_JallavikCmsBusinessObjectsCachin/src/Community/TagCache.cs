using System.Collections.Generic;

using Jallavik.Cms.Community;
using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    /// <summary>
    /// Implements the ITagManager which will act as an extra layer of caching between
    /// a service interface and the storage layer.
    /// </summary>
    public class TagCache : CacheService<ITagManager>, ITagManager
    {
        #region Constructors

        #region TagCache()

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        public TagCache() { }

        #endregion

        #region TagCache(cacheSeconds)

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">the cache life</param>
        public TagCache(int cacheSeconds) : base(cacheSeconds) { }

        #endregion

        #region TagCache(cacheSeconds, expirationType)

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">cacheSeconds the cache life</param>
        /// <param name="expirationType">expirationType the type of cache expiration</param>
        public TagCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #endregion

        #region Properties

        #region KeyPrefix

        /// <summary>
        /// Prefix for the key in the CMSCache
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "tag:"; }
        }

        #endregion 

        #endregion

        #region ITagManager Members

        #region Add

        /// <summary>
        /// Add a Tag
        /// </summary>
        /// <param name="tagData"></param>
        /// <returns></returns>
        public TagData Add(TagData tagData)
        {
            // Add, Update and Delete pass straight to the service; no cached key is cleared in
            // this class.
            return Service.Add(tagData);
        }

        #endregion

        #region Update

        /// <summary>
        /// Update an existing Tag
        /// </summary>
        /// <param name="tagData"></param>
        /// <returns></returns>
        public TagData Update(TagData tagData)
        {
            return Service.Update(tagData);
        }

        #endregion

        #region Delete

        /// <summary>
        /// Delete an existing tag
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
            Service.Delete(id);
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Fetch a Tag by its ID, return null if not found
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public TagData GetItem(long id)
        {
            string key = GetCacheKey(id);
            TagData data = this[key] as TagData;

            if (data == null)
            {
                // A null from the service gives another service call on the next lookup.
                data = Service.GetItem(id);
                this.CacheItem(key, data);
            }
            return data;
        }

        #endregion

        #region GetList

        /// <summary>
        /// Fetch the list of Tags matching criteria, an empty list or null if not found
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<TagData> GetList(TagCriteria criteria)
        {
            // The list is keyed by the whole criteria. Its record total is kept under a separate
            // key, because a cache hit never calls the service that fills the total.
            string key = GetCacheKey(criteria);
            var cachedList = this.GetCachedList<TagData>(key);
            // Taken before the service call, so changes the service makes to criteria do not alter
            // this key.
            string recordCountKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedList == null)
            {
                cachedList = Service.GetList(criteria);
                this.CacheList(cachedList, key, KeyPrefix);

                // A total is stored only when positive. After a zero-total load, later hits leave
                // the caller's total as passed in.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(recordCountKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo info = GetCachedPagingInfo(recordCountKey);

                // The cached total can only raise the caller's total, never lower it. Example:
                // cached 57, caller 0 gives 57; caller 60 stays 60.
                if (info != null
                    && info.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = info.TotalRecords;
                }
            }

            return cachedList;
        }

        /// <summary>
        /// Fetch the list of Tags matching criteria, an empty list or null if not found; thus updating criteria value with latest records totals
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<TagData> ITagManager.GetListRef(ref TagCriteria criteria)
        {
            // The ref parameter is never reassigned. Totals reach the caller through the
            // PagingInfo of the same criteria object.
            return GetList(criteria);
        }

        #endregion

        #region TagObject

        /// <summary>
        /// Tag an object with the specified tag. Tag is either created or taken from existing.
        /// </summary>
        /// <param name="tag">Term to tag with</param>
        /// <param name="ObjectId">Object to tag</param>
        /// <param name="objectType"></param>
        public long TagObject(string tag, long ObjectId, EkEnumeration.CMSObjectTypes objectType)
        {
            return Service.TagObject(tag, ObjectId, objectType);
        }

        #endregion

        #region GetTagCloud

        /// <summary>
        /// Retrieves a list of tags constructed from the specified parameters.
        /// </summary>
        /// <param name="request">All parameters for consuming the service, i.e., source criteria, depth of levels using taxonomy, method
        ///                       of result calculation, etc.
        /// </param>
        /// <param name="totalRecords">Number of total records(tags) returned.</param>
        /// <returns>
        /// A list of tags with a property that allows one to create
        /// a hierarchical collection of TagDataCollection.</returns>
        public TagCloud GetTagCloud(TagCloudRequestData request, out int totalRecords)
        {
            TagCloud ret = null;
            // Not cached; the out total comes from the service on every call.
            ret = Service.GetTagCloud(request, out totalRecords);
            return ret;
        }

        #endregion

        #region GetTags

        /// <summary>
        /// Returns a list of tags based on objectId and CMSObjectType
        /// </summary>
        /// <param name="objectId">Object's Id</param>
        /// <param name="objectType"></param>
        /// <returns>A list of tags based on objectId and CMSObjectType</returns>
        public List<TagData> GetTags(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            // The object type joins the object id in the key, so one id under two types gets two
            // entries.
            string key = GetCacheKey(objectId, objectType.GetHashCode());
            List<TagData> data = this[key] as List<TagData>;

            if (data == null)
            {
                data = Service.GetTags(objectId, objectType);
                this.CacheItem(key, data);
            }
            return data;
        }

        #endregion 

        #endregion
    }
}
