/*
 * Caches call-to-action reads in front of an ICallToActionManager held as Service, and passes
 * writes through to it. Each read builds a key with GetCTACacheKey from the KeyPrefix template
 * (id, content language, optional suffix). A read returns a cached value when there is one;
 * otherwise it calls Service and caches the result under the segments from CreateSegmentKeys,
 * skipping private items and null or empty values. Add, Update and Save drop the segment named by
 * the item's key before the write, and Delete after it. Lists are stored through CacheList, which
 * registers each item's key as a segment of the list.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.CampaignManagement
{
    using System.Collections.Generic;
    using Jallavik.Cms.CampaignManagement;
    using Jallavik.Cms.Common;

    /// <summary>
    /// This class handles and manages cache data related to CallToAction.
    ///
    /// This class is left unsealed to accomodate Jallavik.Cms.Browsing.API.Commerce.Caching.CampaignManagement.CallToActionCache
    /// </summary>
    public class CallToActionCache : CacheService<ICallToActionManager>, ICallToActionManager
    {
        public CallToActionCache()
        {
        }

        public CallToActionCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public CallToActionCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        /// <summary>
        /// The key comes from the incoming data's Id and LanguageId, so a new item with Id 0 and
        /// LanguageId 0 names the empty-id key in the request's language.
        /// </summary>
        public CallToActionData Add(CallToActionData ctaData)
        {
            this.InvalidateCache(ctaData);
            return this.Service.Add(ctaData);
        }

        public CallToActionData Update(CallToActionData ctaData)
        {
            this.InvalidateCache(ctaData);
            return this.Service.Update(ctaData);
        }

        public CallToActionData Save(CallToActionData ctaData)
        {
            this.InvalidateCache(ctaData);
            return this.Service.Save(ctaData);
        }

        /// <summary>
        /// Only an id is known here, so the key uses the request's content language rather than the
        /// item's own LanguageId.
        /// </summary>
        public void Delete(long id)
        {
            this.Service.Delete(id);
            this.InvalidateCacheSegment(this.GetCTACacheKey(id, RequestInformation.ContentLanguage));
        }

        /// <summary>
        /// A null or private result is returned but not cached, so each later request for it
        /// reaches Service again.
        /// </summary>
        public CallToActionData GetItem(long id)
        {
            var cacheKey = this.GetCTACacheKey(id, RequestInformation.ContentLanguage);
            var cachedValue = this[cacheKey] as CallToActionData;

            if (cachedValue is null)
            {
                cachedValue = this.Service.GetItem(id);

                if (cachedValue != null && !cachedValue.IsPrivate)
                {
                    // add item to each one of the default segments
                    var defaultSegmentKeys = this.CreateSegmentKeys();

                    this.CacheItem(cacheKey, cachedValue, defaultSegmentKeys);
                }
            }

            return cachedValue;
        }

        /// <summary>
        /// On a miss, the list is cached, and the criteria's PagingInfo is cached under its own key
        /// only when TotalRecords is positive. On a hit, a cached total replaces the caller's
        /// TotalRecords only if it is larger: a caller passing 0 gets 120 back when 120 was cached.
        /// </summary>
        public List<CallToActionData> GetList(CallToActionCriteria callToActionCriteria)
        {
            var cacheKey = this.GetCacheKey(callToActionCriteria);

            // fetch from cache
            var list = this.GetCachedList(cacheKey);

            var totalRecordsCacheKey = this.GetPagingInfoTotalRecordsCacheKey(callToActionCriteria);

            // if no items found in the cache, fetch from web service and cache the result
            if (list is null)
            {
                list = this.Service.GetList(callToActionCriteria);

                // cache item for each content
                this.CacheList(cacheKey, list);

                if (callToActionCriteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsCacheKey, callToActionCriteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo cachedPagingInfo = this.GetCachedPagingInfo(totalRecordsCacheKey);
                if (!(cachedPagingInfo is null) && cachedPagingInfo.TotalRecords > callToActionCriteria.PagingInfo.TotalRecords)
                {
                    callToActionCriteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return list;
        }

        protected List<CallToActionData> GetCachedList(string listKey)
        {
            return this.GetCachedList<CallToActionData>(listKey);
        }

        /// <summary>
        /// The ref parameter is never reassigned; the caller sees only the TotalRecords change that
        /// GetList makes on the shared PagingInfo object.
        /// </summary>
        List<CallToActionData> ICallToActionManager.GetListRef(ref CallToActionCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// The landing page id fills the id slot, and the suffix landingPageAsso keeps this key
        /// apart from a call-to-action item with the same number. Any non-null list, even an empty
        /// one, is cached.
        /// </summary>
        public List<CallToActionData> GetAllAssociatedCTAByLandingPageId(long landingPageId)
        {
            string cacheKey = GetCTACacheKey(landingPageId, RequestInformation.ContentLanguage, "landingPageAsso");
            var cachedValue = this[cacheKey] as List<CallToActionData>;

            if (cachedValue == null)
            {
                cachedValue = Service.GetAllAssociatedCTAByLandingPageId(landingPageId);

                if (cachedValue != null)
                {
                    // add item to each one of the default segments
                    var defaultSegmentKeys = CreateSegmentKeys();

                    this.CacheItem(cacheKey, cachedValue, defaultSegmentKeys);
                }
            }
            return cachedValue;
        }

        /// <summary>
        /// The suffix embed separates this entry from the item key for the same id. A null or empty
        /// embed code is not cached, so it is fetched again on each call.
        /// </summary>
        public string GetEmbedCode(long id)
        {
            string cacheKey = GetCTACacheKey(id, RequestInformation.ContentLanguage, "embed");
            var cachedValue = this[cacheKey] as string;

            if (cachedValue == null)
            {
                cachedValue = Service.GetEmbedCode(id);

                if (!string.IsNullOrEmpty(cachedValue))
                {
                    // add item to each one of the default segments
                    var defaultSegmentKeys = CreateSegmentKeys();

                    this.CacheItem(cacheKey, cachedValue, defaultSegmentKeys);
                }
            }

            return cachedValue;
        }

        /// <summary>
        /// The key depends only on the campaign values and CallToActionId after spaces are removed
        /// and letters lower-cased, so campaigns that differ only in spacing or case share one
        /// entry.
        /// </summary>
        public string GetEmbedCode(CustomCampaignData customCampaignData)
        {
            string cacheKey = this.CacheKeyByCustomCampaign(customCampaignData, "embedcustom");
            string cachedValue = this[cacheKey] as string;

            if (cachedValue is null)
            {
                cachedValue = this.Service.GetEmbedCode(customCampaignData);

                if (!string.IsNullOrEmpty(cachedValue))
                {
                    // add item to each one of the default segments
                    var segmentKeys = this.CreateSegmentKeys();

                    this.CacheItem(cacheKey, cachedValue, segmentKeys);
                }
            }

            return cachedValue;
        }

        public string GetRawHtml(long id, string lang = null, bool preview = false, CTAVersion ctaVersion = CTAVersion.Latest, CustomCampaignData customCampaignData = null)
        {
            // Example: preview false and a version whose value is 2 give "rawHtml:False2:lang:"
            // followed by the lang argument, since an int's hash code is its own value. A full
            // campaign key is appended even when the campaign is null.
            var cacheKey = this.GetCTACacheKey(id, RequestInformation.ContentLanguage, "rawHtml:" + preview + ((int)ctaVersion).GetHashCode() + ":lang:" + lang) + this.CacheKeyByCustomCampaign(customCampaignData, "embedcustom");
            var cachedValue = this[cacheKey] as string;

            if (cachedValue is null)
            {
                cachedValue = this.Service.GetRawHtml(id, lang, preview, ctaVersion, customCampaignData);

                if (!string.IsNullOrEmpty(cachedValue))
                {
                    // add item to each one of the default segments
                    var segmentKeys = this.CreateSegmentKeys();

                    this.CacheItem(cacheKey, cachedValue, segmentKeys);
                }
            }

            return cachedValue;
        }

        /// <summary>
        /// A new list is built on each call because CacheList adds item keys to the list it
        /// receives; a shared list would keep growing.
        /// </summary>
        protected override List<string> CreateSegmentKeys()
        {
            return new List<string>
            {
                "Segment:Jallavik", 
                "Segment:Jallavik:CampaignManagement"
            };
        }

        protected override string GetCacheKey<T>(Criteria<T> criteria)
        {
            // Id 0 and language 0 give an empty id and the request language, for example
            // "Segment:Jallavik:CampaignManagement:Id::LangID:5:", followed by the criteria part.
            return GetCTACacheKey(0, 0) + criteria.ToCacheKey();
        }

        /// <summary>
        /// Language 0 makes GetCTACacheKey use the request's content language, so this gives the
        /// same key that GetItem builds for the same id.
        /// </summary>
        protected override string GetCacheKey(long id)
        {
            return this.GetCTACacheKey(id, 0);
        }

        protected override string KeyPrefix
        {
            get
            {
                // The placeholders are id, language id and an optional suffix. Id 42, language 5
                // and suffix "embed" give
                // "Segment:Jallavik:CampaignManagement:Id:42:LangID:5:embed".
                return "Segment:Jallavik:CampaignManagement:Id:{0}:LangID:{1}:{2}";
            }
        }

        /// <summary>
        /// Builds one key per item from its own Id and LanguageId. If any item is private, the loop
        /// stops and nothing is cached, although GetList still returns the list.
        /// RequiredSegmentKeys gets a fresh copy of the two default segments, while
        /// FullSetCacheSegmentKeys gets those plus every item key.
        /// </summary>
        private void CacheList(string listKey, IEnumerable<CallToActionData> list)
        {
            var listDescriptor = new CacheListDescriptor<CallToActionData>();

            var defaultSegmentKeys = this.CreateSegmentKeys();

            var containsPrivateItem = false;
            foreach (var ctaData in list)
            {
                if (ctaData.IsPrivate)
                {
                    containsPrivateItem = true;
                    break;
                }

                var itemKey = this.GetCTACacheKey(ctaData.Id, ctaData.LanguageId);

                // defaultSegmentKeys already holds the earlier item keys, so a second item with
                // the same id and language is left out of Items.
                var containsDup = defaultSegmentKeys.Exists(x => x == itemKey);
                if (!containsDup)
                {
                    defaultSegmentKeys.Add(itemKey);
                    listDescriptor.Items.Add(itemKey, ctaData);
                }
            }

            if (containsPrivateItem)
            {
                return;
            }

            listDescriptor.ListKey = listKey;
            listDescriptor.RequiredSegmentKeys = this.CreateSegmentKeys().ToArray();
            listDescriptor.FullSetCacheSegmentKeys = defaultSegmentKeys.ToArray();

            this.CacheList<CallToActionData>(listDescriptor);
        }

        /// <summary>
        /// With request language 5, id 7 and langId 0 give
        /// Segment:Jallavik:CampaignManagement:Id:7:LangID:5: with an empty suffix.
        /// </summary>
        private string GetCTACacheKey(long id, int langId, string secondKey = "")
        {
            int language = langId == 0 ? RequestInformation.ContentLanguage : langId;
            string id_string = id == 0 ? string.Empty : id.ToString();

            return string.Format(this.KeyPrefix, id_string, language, secondKey);
        }

        /// <summary>
        /// The key is built exactly as CacheList builds each item key, so the string dropped here
        /// is the one listed in the full-set segment keys of any cached list holding this item.
        /// </summary>
        private void InvalidateCache(CallToActionData data)
        {
            var cacheKey = this.GetCTACacheKey(data.Id, data.LanguageId);

            this.InvalidateCacheSegment(cacheKey);
        }

        /// <summary>
        /// A null campaign is replaced by a new CustomCampaignData so the format always has values.
        /// Each text value has its spaces removed and is lower-cased: Source " Spring Sale "
        /// becomes springsale, giving a suffix that starts embedcustom:sourcespringsale:medium:.
        /// The suffix is then wrapped by GetCTACacheKey using the campaign's CallToActionId.
        /// </summary>
        private string CacheKeyByCustomCampaign(CustomCampaignData customCampaignData, string customName = "embedcustom")
        {
            if (customCampaignData is null)
            {
                customCampaignData = new CustomCampaignData();
            }

            var key = customName + string.Format(
                ":source{0}:medium:{1}:term:{2}:content:{3}:campaign:{4}:id{5}:lang:{6}",
                this.ValidateCustomCampaignValue(customCampaignData.Source).ToLower(),
                this.ValidateCustomCampaignValue(customCampaignData.Medium).ToLower(),
                this.ValidateCustomCampaignValue(customCampaignData.Term).ToLower(),
                this.ValidateCustomCampaignValue(customCampaignData.Content).ToLower(),
                this.ValidateCustomCampaignValue(customCampaignData.Name).ToLower(),
                customCampaignData.CallToActionId,
                RequestInformation.ContentLanguage);

            key = key.Replace(" ", string.Empty);

            return this.GetCTACacheKey(customCampaignData.CallToActionId, RequestInformation.ContentLanguage, key);
        }

        /// <summary>
        /// Null, empty or whitespace-only input gives an empty string, so the ToLower calls in
        /// CacheKeyByCustomCampaign always receive a non-null value.
        /// </summary>
        private string ValidateCustomCampaignValue(string value)
        {
            if (!string.IsNullOrEmpty(value) && !string.IsNullOrWhiteSpace(value))
            {
                return value.Replace(" ", string.Empty);
            }

            return string.Empty;
        }
    }
}
