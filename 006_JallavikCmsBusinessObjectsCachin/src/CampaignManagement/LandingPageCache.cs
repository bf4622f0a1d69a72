using System;
using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.CampaignManagement;
using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts.CampaignManagement;

namespace Jallavik.Cms.BusinessObjects.Caching.CampaignManagement
{
    /// <summary>
    /// Class that provides access to all LandingPage functionality.
    /// </summary>
    /// <excludeForJallavikDocs />
    public class LandingPageCache : CacheService<ILandingPageManager>, ILandingPageManager
    {
        #region Constructors
        /// <summary>
        /// default constructor
        /// </summary>
        public LandingPageCache()
        {
        }

        /// <summary>
        /// One parameter constructor that initializes the cache lifetime for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        public LandingPageCache(Int32 cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Two parameter constructor that initializes the cache lifetime and expiration method for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        /// <param name="expirationType">
        /// Should object's expiration period be extended only when it's been accessed, or regardless?
        /// </param>
        public LandingPageCache(Int32 cacheSeconds, Int32 expirationType)
            : base(cacheSeconds, expirationType)
        {
        }
        #endregion Constructors

        #region ILandingPageManager implementation

        #region Add
        /// <summary>
        /// Add
        /// </summary>
        /// <param name="landingPageData">New LandingPageData</param>
        /// <returns>LandingPageData object with new ID</returns>
        public LandingPageData Add(LandingPageData landingPageData)
        {
            // Cleared before the write, so a failed Add still leaves the entry cleared. The key
            // uses data.Id and data.LanguageId. An Id of 0 gives "…LP:Id::LangId:1033", the same
            // leading text as list keys for language 1033.
            InvalidateCache(landingPageData);
            return Service.Add(landingPageData);
        }
        #endregion Add

        #region Update
        /// <summary>
        /// Update
        /// </summary>
        /// <param name="landingPageData">LandingPageData with value changes</param>
        /// <returns>Updated LandingPageData</returns>
        public LandingPageData Update(LandingPageData landingPageData)
        {
            // Cleared before the write, keyed by the page's own Id and LanguageId.
            InvalidateCache(landingPageData);
            return Service.Update(landingPageData);
        }
        #endregion Update

        #region UpdateBaseObject
        /// <summary>
        /// UpdateBaseObject
        /// </summary>
        /// <param name="landingPageData">LandingPageData with value changes</param>
        /// <returns>Updated LandingPageData</returns>
        public LandingPageData UpdateBaseObject(LandingPageData landingPageData)
        {
            // Same clearing as Update, by the page's own Id and LanguageId.
            InvalidateCache(landingPageData);
            return Service.UpdateBaseObject(landingPageData);
        }
        #endregion UpdateBaseObject

        #region Save
        /// <summary>
        /// Save
        /// </summary>
        /// <param name="landingPageData">LandingPageData</param>
        /// <returns>Saved LandingPageData</returns>
        public LandingPageData Save(LandingPageData landingPageData)
        {
            // Same clearing as Update, by the page's own Id and LanguageId.
            InvalidateCache(landingPageData);
            return Service.Save(landingPageData);
        }
        #endregion Save

        #region Clone
        /// <summary>
        /// Clone
        /// </summary>
        /// <param name="landingPageId">LandingPage id</param>
        /// <returns>Clone LandingPageData</returns>
        public LandingPageData Clone(long landingPageId)
        {
            // Clone clears nothing. Cached lists stay as they were until cleared by another write
            // or expiry.
            return Service.Clone(landingPageId);
        }
        #endregion Clone

        #region Delete
        /// <summary>
        /// Delete a LandingPage by id
        /// </summary>
        /// <param name="id">LandingPage id</param>
        public void Delete(long id)
        {
            // GetCacheKey(id) uses the current request's content language, not the page's. Only
            // that language's entry is named here.
            InvalidateCacheSegment(GetCacheKey(id));
            Service.Delete(id);
        }
        #endregion Delete

        #region GetItem
        /// <summary>
        /// Get LandingPageData by id
        /// </summary>
        /// <param name="id">LandingPage id</param>
        /// <returns>LandingPage data</returns>
        public LandingPageData GetItem(long id)
        {
            string key = GetCacheKey(id);
            LandingPageData landingPageData = this[key] as LandingPageData;

            if (null == landingPageData)
            {
                landingPageData = Service.GetItem(id);

                // Private pages and nulls are never cached. Each read of a private page goes to
                // the service.
                if (landingPageData != null && !landingPageData.IsPrivate)
                {
                    List<string> keys = CreateSegmentKeys();
                    CacheItem(key, landingPageData, keys);
                }
            }

            return landingPageData;
        }
        #endregion GetItem

        #region GetList
        /// <summary>
        /// Get landing pageDatas collection
        /// </summary>
        /// <param name="criteria">Criteria</param>
        /// <returns>List of LandingPageData</returns>
        public List<LandingPageData> GetList(LandingPageCriteria criteria)
        {
            string key = GetCacheKey<LandingPageProperty>(criteria);
            // List entries are stored through the private CacheList below, which adds the segment
            // and item keys.
            List<LandingPageData> list = GetCachedList(key);

            string pagingKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            // Calculate the number of pages and carry this info to required items in case we need
            // to requery.
            if (list == null)
            {
                // if not a cache, request from db
                list = Service.GetList(criteria);

                // A list holding any private page is not cached at all.
                CacheList(key, list);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    // Zero totals are not stored. A later hit then leaves the caller's
                    // TotalRecords unchanged.
                    CacheItem(pagingKey, criteria.PagingInfo);
                }
            }
            else
            {
                var cachedPaging = GetCachedPagingInfo(pagingKey);
                // The caller's total is only raised from the stored one.
                if (cachedPaging != null && cachedPaging.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPaging.TotalRecords;
                }
            }
            return list;
        }
        #endregion GetList

        #region GetManifestList

        /// <summary>
        /// Get the manifest list from cache, or from the provider if needed.
        /// </summary>
        /// <returns>List of ManifestData</returns>
        /// <exclude />
        public List<ManifestData> GetManifestList()
        {
            // Id 0 leaves the id part empty, and the ":manifest" suffix sets the entry apart.
            // There is one manifest entry per content language.
            var key = GetCacheKey(0L, RequestInformation.ContentLanguage, ":manifest");
            var list = this[key] as List<ManifestData>;

            if (list == null)
            {
                list = Service.GetManifestList();

                // A null list is not cached, so the service is asked again next time.
                if (list != null)
                {
                    var keys = CreateSegmentKeys();
                    CacheItem(key, list, keys);
                }
            }
            return list;
        }

        #endregion GetManifestList

        public List<Jallavik.Cms.CampaignManagement.SocialChannelData> GetAllSocialChannelsList()
        {
            // Id 0 with the ":allsocialchannels" suffix gives one entry per content language.
            var key = GetCacheKey(0L, RequestInformation.ContentLanguage, ":allsocialchannels");
            var list = this[key] as List<Jallavik.Cms.CampaignManagement.SocialChannelData>;

            if (list == null)
            {
                list = Service.GetAllSocialChannelsList();

                if (list != null)
                {
                    var keys = CreateSegmentKeys();
                    CacheItem(key, list, keys);
                }
            }
            return list;
        }


        #region GetSocialChannelsByLandingPageId
        /// <summary>
        /// Get list of social channels by LandingPageId
        /// </summary>
        /// <param name="landingPageId">LandingPage id</param>
        /// <returns>List of SocialChannelData</returns>
        /// <exclude />
        public List<Jallavik.Cms.CampaignManagement.SocialChannelData> GetSocialChannelsByLandingPageId(long landingPageId)
        {
            // Keyed by page id, content language and the ":socialchannels" suffix.
            var key = GetCacheKey(landingPageId, RequestInformation.ContentLanguage, ":socialchannels");
            var list = this[key] as List<Jallavik.Cms.CampaignManagement.SocialChannelData>;

            if (list == null)
            {
                list = Service.GetSocialChannelsByLandingPageId(landingPageId);

                // A null list is not cached.
                if (list != null)
                {
                    var keys = CreateSegmentKeys();
                    CacheItem(key, list, keys);
                }
            }
            return list;
        }
        #endregion GetSocialChannelsByLandingPageId

        #region GetCampaignManagementSettings
        /// <summary>
        /// Get campaign management settings
        /// </summary>
        /// <returns>CampaignManagementSettings data</returns>
        public CampaignManagementSettingsData GetCampaignManagementSettings()
        {
            // Settings are not cached; every call reaches the service.
            return Service.GetCampaignManagementSettings();
        }
        #endregion GetCampaignManagementSettings

        #endregion ILandingPageManager implementation

        #region Helpers

        /// <exclude />>
        protected List<LandingPageData> GetCachedList(string listKey)
        {
            return base.GetCachedList<LandingPageData>(listKey);
        }

        List<LandingPageData> ILandingPageManager.GetListRef(ref LandingPageCriteria criteria)
        {
            // The ref is not reassigned. Paging totals reach the caller through the same criteria
            // object.
            return GetList(criteria);
        }

        protected override string KeyPrefix
        {
            // Placeholders are filled with id and language. For example, "…LP:Id:42:LangId:1033".
            get { return "Segment:Jallavik:CampaignManagement:LP:Id:{0}:LangId:{1}"; }
        }

        #region GetCacheKey
        protected override List<string> CreateSegmentKeys()
        {
            // A new list each call is required because CacheList adds item keys to the list it
            // receives.
            return new List<string>
            {
                "Segment:Jallavik",
                "Segment:Jallavik:CampaignManagement"
            };
        }

        protected override string GetCacheKey<T>(Criteria<T> criteria)
        {
            // GetCacheKey(0) yields "…LP:Id::LangId:{language}". List keys therefore share leading
            // text with the id-0 key that InvalidateCache builds.
            return GetCacheKey(0) + criteria.ToCacheKey();
        }

        protected override string GetCacheKey(long id)
        {
            // The language comes from the current request. The same id yields different keys under
            // different content languages.
            return GetCacheKey(id, RequestInformation.ContentLanguage);
        }

        protected string GetCacheKey(long id, int language, string item="")
        {
            // Zero maps to an empty id so that list and per-language keys have no id. For example,
            // id 0 with language 1033 gives "…LP:Id::LangId:1033".
            string sId = id == 0 ? string.Empty : id.ToString();
            return string.Format(KeyPrefix, sId, language) + item;
        }
        #endregion GetCacheKey

        private void CacheList(string listKey, IEnumerable<LandingPageData> list)
        {
            var descriptor = new CacheListDescriptor<LandingPageData>();
            var keys = CreateSegmentKeys();
            // Holds the segment keys first, then one key per cached page.
            bool hasPrivateItems = false;

            foreach (LandingPageData item in list)
            {
                // One private page stops the scan. The whole list is then left uncached, including
                // pages already gathered.
                if (item.IsPrivate)
                {
                    hasPrivateItems = true;
                    break;
                }

                string key = GetCacheKey(item.Id, item.LanguageId);

                // Checking keys first keeps a repeated Id and LanguageId pair from being added to
                // Items twice.
                if (!keys.Exists(x => x == key))
                {
                    keys.Add(key);
                    descriptor.Items.Add(key, item);    
                }
            }
            
            if (hasPrivateItems)
            {
                return;
            }

            descriptor.ListKey = listKey;
            // A fresh call is needed because keys now also holds item keys. Required keys must
            // stay the two segment names only.
            descriptor.RequiredSegmentKeys = CreateSegmentKeys().ToArray();
            // The full set is the segment names plus every item key, so clearing any one page's
            // key can reach this list.
            descriptor.FullSetCacheSegmentKeys = keys.ToArray();
            CacheList(descriptor);
        }

        private void InvalidateCache(LandingPageData data)
        {
            // Uses the page's own LanguageId, not the request language that GetItem and Delete
            // use.
            string key = GetCacheKey(data.Id, data.LanguageId);
            InvalidateCacheSegment(key);
        }

        #endregion Helpers
    }
}
