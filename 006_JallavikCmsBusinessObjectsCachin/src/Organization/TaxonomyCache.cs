using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.Organization;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.BusinessObjects.Caching.Organization
{
    /// <summary>
    /// Caching class for the taxonomy class
    /// </summary>
    public class TaxonomyCache : CacheService<ITaxonomyManager>, ITaxonomyManager
    {
        #region Constructors

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        public TaxonomyCache() { }

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">the cache life</param>
        public TaxonomyCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">cacheSeconds the cache life</param>
        /// <param name="expirationType">expirationType the type of cache expiration</param>
        public TaxonomyCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region ITaxonomyManager Implementations

        #region Add

        /// <summary>
        /// Adds the taxonomy
        /// </summary>
        /// <param name="taxonomyData">the taxonomy to be added</param>
        /// <returns>the taxonomy added</returns>
        public TaxonomyData Add(TaxonomyData taxonomyData)
        {
            // Runs after Service.Add and clears the whole taxonomy segment, so cached parent trees
            // pick up the new child.
            var added = Service.Add(taxonomyData);
            InvalidateCacheSegment(KeyPrefix);
            return added;
        }

        #endregion

        #region Update

        /// <summary>
        /// Updates an existing taxonomy
        /// </summary>
        /// <param name="taxonomyData">the taxonomy data</param>
        /// <returns>the updated taxonomy data</returns>
        public TaxonomyData Update(TaxonomyData taxonomyData)
        {
            // Cleared before Service.Update, using the incoming Id; a failing update has still
            // cleared it.
            InvalidateCacheSegment(GetCacheKey(taxonomyData.Id));
            return Service.Update(taxonomyData);
        }

        #endregion

        #region Delete

        /// <summary>
        /// Deletes a taxonomy
        /// </summary>
        /// <param name="contentId">the id of the taxonomy to be deleted</param>
        public void Delete(long contentId)
        {
            // Deletes pass to the service, then clear the whole taxonomy segment.
            Service.Delete(contentId);
            InvalidateCacheSegment(KeyPrefix);
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Gets a taxonomy
        /// </summary>
        /// <param name="taxonomyId">the id of the taxonomy</param>
        /// <returns>a taxonomy</returns>
        public TaxonomyData GetItem(long taxonomyId)
        {
            string key = GetCacheKey(taxonomyId);
            TaxonomyData data = this[key] as TaxonomyData;

            if (data == null)
            {
                data = Service.GetItem(taxonomyId);
                // Depends on the shared segment keys only.
                CacheItem(key, data, CreateSegmentKeys());
            }

            return data;
        }

        /// <summary>
        /// Gets a taxonomy by path
        /// </summary>
        /// <param name="path">the path of the taxonomy</param>
        /// <returns>a taxonomy</returns>
        public TaxonomyData GetItem(string path)
        {
            // No separator between prefix and language. Example: language 1033 and path
            // "/Products" give "Segment:Jallavik:Taxonomy1033:/Products".
            string key = KeyPrefix + RequestInformation.ContentLanguage + ":" + path;
            TaxonomyData data = this[key] as TaxonomyData;

            if (data == null)
            {
                data = Service.GetItem(path);
                // Ties the path entry to the taxonomy's id key. data.Id is read, so a null from
                // the service throws here.
                var dependentKey = GetCacheKey(data.Id);
                var dependentKeys = CreateSegmentKeys();
                dependentKeys.Add(dependentKey);
                CacheItem(key, data, dependentKeys);
            }

            return data;
        }

        #endregion

        #region GetTree

        /// <summary>
        /// Gets taxonomy tree
        /// </summary>
        /// <param name="taxonomyId">the id of the taxonomy</param>
        /// <param name="depth">the depth of the taxonomy</param>
        /// <param name="includeItems">indicates whether to include different items in the taxonomy</param>
        /// <param name="pagingInfo">paging information used for items and child taxonomy list</param>
        /// <param name="type">the type of taxonomy and its descendants. Default is to retrieve both types.</param>
        /// <param name="sortOrder"> Specifies how items should be sorted</param>
        /// <returns>the taxonomy tree</returns>
        public TaxonomyData GetTree(long taxonomyId, int depth = 1, bool includeItems = false, PagingInfo pagingInfo = null, EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.All,
            EkEnumeration.TaxonomyItemsSortOrder sortOrder = EkEnumeration.TaxonomyItemsSortOrder.Custom)
        {
            // The key holds id, request language, depth, includeItems, page size and page, and
            // type.
            var key = GetCacheKey(taxonomyId, RequestInformation.ContentLanguage, depth, includeItems, pagingInfo, type);
            TaxonomyData data = this[key] as TaxonomyData;
            // A cached tree without children is never served; it is fetched and stored again on
            // every call.
            if (data == null || !data.HasChildren)
            {
                data = Service.GetTree(taxonomyId, depth, includeItems, pagingInfo, type, sortOrder);
                var dependentKeys = CreateSegmentKeys();
                // Also depends on the per-taxonomy key that Update, Reorder, MoveTaxonomy and
                // UpdateTaxonomyConfigurations pass to InvalidateCacheSegment.
                dependentKeys.Add(GetCacheKey(taxonomyId));
                CacheItem(key, data, dependentKeys);
            }

            return data;
        }

        /// <summary>
        /// Gets taxonomy tree
        /// </summary>
        /// <param name="taxonomyPath">the path of the taxonomy</param>
        /// <param name="depth">the depth of the taxonomy</param>
        /// <param name="includeItems">indicates whether to include different items in the taxonomy</param>
        /// <param name="pagingInfo">paging information used for items and child taxonomy list</param>
        /// <param name="type">the type of taxonomy and its descendants. Default is to retrieve both types.</param>
        /// <param name="sortOrder">Specifies how items should be sorted</param>
        /// <returns>the taxonomy tree</returns>
        public TaxonomyData GetTree(string taxonomyPath, int depth = 1, bool includeItems = false, PagingInfo pagingInfo = null, EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.All,
            EkEnumeration.TaxonomyItemsSortOrder sortOrder = EkEnumeration.TaxonomyItemsSortOrder.Custom) 
        {
            var key = GetCacheKey(taxonomyPath, RequestInformation.ContentLanguage, depth, includeItems, pagingInfo, type);
            TaxonomyData data = this[key] as TaxonomyData;
            if (data == null || !data.HasChildren) 
            {
                data = Service.GetTree(taxonomyPath, depth, includeItems, pagingInfo, type, sortOrder);
                var dependentKeys = CreateSegmentKeys();
                // Only the path is known here, so the id dependency comes from the fetched data. A
                // null result throws.
                dependentKeys.Add(GetCacheKey(data.Id));
                CacheItem(key, data, dependentKeys);
            }

            return data;
        }

        #endregion

        #region GetList

        /// <summary>
        /// Returns a list of taxonomies usng the criteria
        /// </summary>
        /// <param name="criteria">the criteria used to filter the list of taxonomy</param>
        /// <returns>a list of taxonomies</returns>
        public List<TaxonomyData> GetList(TaxonomyCriteria criteria)
        {
            string key = GetCacheKey(criteria);
            var cachedList = this.GetCachedList<TaxonomyData>(key);
            string recordCountKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedList == null)
            {
                cachedList = Service.GetList(criteria);
                // Calls the internal CacheList overload below, which also registers a key for each
                // item.
                this.CacheList(key, cachedList);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(recordCountKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo info = GetCachedPagingInfo(recordCountKey);

                if (info != null
                    && info.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = info.TotalRecords;
                }
            }

            return cachedList;
        }

        /// <summary>
        /// Key definition that includes parameters that should be included as a segment key.
        /// </summary>
        /// <returns></returns>
        protected override List<string> CreateSegmentKeys()
        {
            // Returns a new list on each call, since callers append their own keys to it.
            return new List<string>() { "Segment:Jallavik", "Segment:Jallavik:Taxonomy" };
        }

        /// <summary>
        /// Used to put a list set (for full set invalidation use)
        /// </summary>
        /// <param name="listKey"></param>
        /// <param name="data"></param>
        internal void CacheList(string listKey, List<TaxonomyData> data)
        {
            var listDescriptor = new CacheListDescriptor<TaxonomyData>();
            // Starts with the segment keys, then collects each item's key, for full-set
            // invalidation.
            List<string> fullSetSegmentKeys = CreateSegmentKeys();

            foreach (var item in data)
            {
                // Uses the default tree shape with the item's own language. Example: Id 42,
                // language 1033 gives
                // "Segment:Jallavik:Taxonomy:42:Lang:1033:depth:1:includeItems:False:pagingInfo::type:All:".
                var key = GetCacheKey(item.Id, item.LanguageId, 1, false, null, EkEnumeration.TaxonomyType.All);
                bool keyExists = fullSetSegmentKeys.Exists(x => x == key);

                // Items repeating an Id and LanguageId are stored once, and the first one wins.
                if (!keyExists)
                {
                    fullSetSegmentKeys.Add(key);
                    listDescriptor.Items.Add(key, item);
                }
            }

            listDescriptor.ListKey = listKey;
            // Built again because fullSetSegmentKeys now also holds the item keys.
            listDescriptor.RequiredSegmentKeys = CreateSegmentKeys().ToArray();
            listDescriptor.FullSetCacheSegmentKeys = fullSetSegmentKeys.ToArray();
            base.CacheList(listDescriptor);
        }

        /// <summary>
        /// Returns a list of taxonomies usng the criteria
        /// </summary>
        /// <param name="criteria">the criteria used to filter the list of taxonomy</param>
        /// <returns>a list of taxonomies</returns>
        public List<TaxonomyData> GetList(TaxonomyCustomPropertyCriteria criteria)
        {
            // The "custom" suffix keeps these lists and totals apart from TaxonomyCriteria lists.
            string key = GetCacheKey(criteria, "custom");
            var cachedList = this.GetCachedList<TaxonomyData>(key);
            string recordCountKey = GetPagingInfoTotalRecordsCacheKey(criteria, "custom");

            if (cachedList == null)
            {
                cachedList = Service.GetList(criteria);
                this.CacheList(key, cachedList);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(recordCountKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo info = GetCachedPagingInfo(recordCountKey);

                if (info != null
                    && info.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = info.TotalRecords;
                }
            }

            return cachedList;
        }

        /// <summary>
        /// Returns a list of taxonomies usng the criteria
        /// </summary>
        /// <param name="criteria">the criteria used to filter the list of taxonomy</param>
        /// <returns>a list of taxonomies</returns>
        List<TaxonomyData> ITaxonomyManager.GetListTaxCustRef(ref TaxonomyCustomPropertyCriteria criteria)
        {
            // Totals return through the PagingInfo of the same criteria object; the ref is not
            // reassigned.
            return GetList(criteria);
        }

        /// <summary>
        /// Returns a list of taxonomies usng the criteria
        /// </summary>
        /// <param name="criteria">the criteria used to filter the list of taxonomy</param>
        /// <returns>a list of taxonomies</returns>
        List<TaxonomyData> ITaxonomyManager.GetListRef(ref TaxonomyCriteria criteria)
        {
            return GetList(criteria);
        }

        #endregion

        #region GetTaxonomyConfigurationList

        /// <summary>
        /// Returns a list of settings configurations for the given taxonomy
        /// </summary>
        /// <param name="taxonomyId">the id of the taxonomy</param>
        /// <returns>a list of settings configurations for the given taxonomy</returns>
        public List<EkEnumeration.TaxonomyConfiguration> GetTaxonomyConfigurationList(long taxonomyId)
        {
            var prefix = "GetTaxonomyConfigurationList:";
            // Built outside KeyPrefix; the entry depends on the shared segment keys and the
            // per-taxonomy key.
            string key = prefix + taxonomyId;
            List<EkEnumeration.TaxonomyConfiguration> data = this[key] as List<EkEnumeration.TaxonomyConfiguration>;

            if (data == null)
            {
                data = Service.GetTaxonomyConfigurationList(taxonomyId);
                var dependentKeys = CreateSegmentKeys();
                dependentKeys.Add(GetCacheKey(taxonomyId));
                CacheItem(key, data, dependentKeys);
            }

            return data;
        }

        #endregion

        #region UpdateTaxonomyConfigurations

        /// <summary>
        /// Updates the settings configurations for a taxonomy
        /// </summary>
        /// <param name="taxonomyId">the taxonomy to be updated</param>
        /// <param name="configurationList">the settings configurations used for updating</param>
        public void UpdateTaxonomyConfigurations(long taxonomyId, List<EkEnumeration.TaxonomyConfiguration> configurationList)
        {
            // The service runs first, so if it throws, nothing is cleared.
            Service.UpdateTaxonomyConfigurations(taxonomyId, configurationList);
            string key = GetCacheKey(taxonomyId);
            InvalidateCacheSegment(key);
        }

        #endregion

        #region Reorder

        /// <summary>
        /// Reorders a taxonomy in tree
        /// </summary>
        /// <param name="taxonomyId">the taxonomy to be reordered in tree</param>
        /// <param name="position">the new position</param>
        /// <param name="forAllLanguages">indicates whether the action should be in effect for all languages or not</param>
        public void Reorder(long taxonomyId, int position, bool forAllLanguages = false)
        {
            Service.Reorder(taxonomyId, position, forAllLanguages);
            var id = GetCacheKey(taxonomyId);
            InvalidateCacheSegment(id);
        }

        #endregion

        #region ImportTaxonomy

        /// <summary>
        /// Imports taxonomy 
        /// </summary>
        /// <param name="taxonomyXml">xml containing taxonomy</param>
        /// <param name="title">title of taxonomy specified (overrides title specified in xml)</param>
        /// <returns>imported taxonomy id</returns>
        public long ImportTaxonomy(string taxonomyXml, string title)
        {
            return Service.ImportTaxonomy(taxonomyXml, title);
        }

        #endregion

        #region MoveTaxonomy

        /// <summary>
        /// Moves a taxonomy to another parent within the same tree
        /// </summary>
        /// <param name="sourceTaxonomyId">the taxonomy to be moved</param>
        /// <param name="destinationTaxonomyId">the new parent Id</param>
        public void MoveTaxonomy(long sourceTaxonomyId, long destinationTaxonomyId)
        {
            Service.MoveTaxonomy(sourceTaxonomyId, destinationTaxonomyId);
            var cacheSource = GetCacheKey(sourceTaxonomyId);
            var cacheDestination = GetCacheKey(destinationTaxonomyId);
            // The moved taxonomy, its new parent and the whole taxonomy segment are cleared, so the
            // old parent's tree drops the child.
            InvalidateCacheSegment(cacheSource);
            InvalidateCacheSegment(cacheDestination);
            InvalidateCacheSegment(KeyPrefix);
        }

        #endregion  

        #endregion

        #region Properties

        /// <summary>
        /// Prefix for the key in the CMSCache
        /// </summary>
        protected override string KeyPrefix
        {
            // Same string as the second segment key from CreateSegmentKeys.
            get { return "Segment:Jallavik:Taxonomy"; }
        }

        /// <summary>
        /// Prefix for the key in the CMSCache
        /// </summary>
        protected string SegmentKeyPrefix
        {
            // Placeholders: id or path, language, depth, includeItems, paging text, type.
            get { return "Segment:Jallavik:Taxonomy:{0}:Lang:{1}:depth:{2}:includeItems:{3}:pagingInfo:{4}:type:{5}:"; }
        }

        /// <summary>
        /// Used to get the base cache key to calculate a change in plans
        /// </summary>
        /// <param name="taxonomyId"></param>
        /// <param name="languageId"></param>
        /// <returns></returns>
        public static string GetStaticCacheKey(long taxonomyId, int languageId = 0)
        {
            // A throwaway instance reaches the private key builder. Example: GetStaticCacheKey(42)
            // gives
            // "Segment:Jallavik:Taxonomy:42:Lang:0:depth:1:includeItems:False:pagingInfo::type:All:".
            TaxonomyCache cache = new TaxonomyCache();
            return cache.GetCacheKey(taxonomyId, languageId, 1, false);
        }

        /// <summary>
        /// Generates the cache key
        /// </summary>
        /// <param name="taxonomyId">the id of the taxonomy</param>
        /// <param name="languageId">the language to consider in getting the result</param>
        /// <param name="depth">the depth of the taxonomy</param>
        /// <param name="includeItems">indicates whether to include different items in the taxonomy</param>
        /// <param name="pagingInfo">paging information used for items and child taxonomy list</param>
        /// <param name="type">the type of taxonomy and its descendants. Default is to retrieve both types.</param>
        /// <returns></returns>
        private string GetCacheKey(long taxonomyId, int languageId, int depth = 1, bool includeItems = false, PagingInfo pagingInfo = null, EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.All)
        {
            // Example: id 7, language 1033, depth 2, items true, 10 per page, page 1, type All
            // gives
            // "...:7:Lang:1033:depth:2:includeItems:True:pagingInfo:PageSize:10Page:1:type:All:".
            var key = string.Format(SegmentKeyPrefix, taxonomyId, languageId, depth, includeItems, GetPagingInfoKeys(pagingInfo), type);
            return key;
        }

        /// <summary>
        /// Generates the cache key
        /// </summary>
        /// <param name="taxonomyPath">the path of the taxonomy</param>
        /// <param name="languageId">the language to consider in getting the result</param>
        /// <param name="depth">the depth of the taxonomy</param>
        /// <param name="includeItems">indicates whether to include different items in the taxonomy</param>
        /// <param name="pagingInfo">paging information used for child taxonomy list</param>
        /// <param name="type">the type of taxonomy and its descendants. Default is to retrieve both types.</param>
        /// <returns></returns>
        private string GetCacheKey(string taxonomyPath, int languageId, int depth = 1, bool includeItems = false, PagingInfo pagingInfo = null, EkEnumeration.TaxonomyType type = EkEnumeration.TaxonomyType.All)
        {
            // The path fills the id slot, so path keys share the id-key format.
            var key = string.Format(SegmentKeyPrefix, taxonomyPath, languageId, depth, includeItems, GetPagingInfoKeys(pagingInfo), type);
            return key;
        }

        /// <summary>
        /// Generates the paging info keys
        /// </summary>
        /// <param name="pagingInfo">the paging information</param>
        /// <returns></returns>
        private string GetPagingInfoKeys(PagingInfo pagingInfo)
        {
            if (pagingInfo == null)
            {
                // No paging leaves the segment empty, as in "pagingInfo::".
                return "";
            }

            // Example: 20 per page, page 3 gives "PageSize:20Page:3". TotalRecords is left out, so
            // a changed total keeps the same key.
            return "PageSize:" + pagingInfo.RecordsPerPage + "Page:" + pagingInfo.CurrentPage;
        }

        #endregion

        #region ITaxonomyManager Implementations

        /// <summary>
        /// Deletes a taxonomy
        /// </summary>
        /// <param name="contentId">the id of the taxonomy to be deleted</param>
        /// <param name="LanguageId">the language to be deleted</param>
        public void Delete(long contentId, int LanguageId)
        {
            // Passes to the service, then clears the whole taxonomy segment.
            Service.Delete(contentId, LanguageId);
            InvalidateCacheSegment(KeyPrefix);
        }

        /// <summary>
        /// Deletes an array of the taxonomy
        /// </summary>
        /// <param name="ids">the array of taxonomy IDs</param>
        /// <param name="LanguageId">the language to be deleted</param>
        public void Delete(string[] ids, int LanguageId)
        {
            Service.Delete(ids, LanguageId);
            InvalidateCacheSegment(KeyPrefix);
        }

        #endregion
    }
}
