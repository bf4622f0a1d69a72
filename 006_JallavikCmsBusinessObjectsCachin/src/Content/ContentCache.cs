namespace Jallavik.Cms.BusinessObjects.Caching.Content
{
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Organization;

    /// <summary>
    /// Provides caching functions for content.
    /// </summary>
    public class ContentCache : CacheService<IContentManager>, IContentManager
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ContentCache class.
        /// </summary>
        public ContentCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the ContentCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache.</param>
        public ContentCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the ContentCache class.
        /// </summary>
        /// <param name="cacheSeconds">Amount of seconds until the object expires.</param>
        /// <param name="expirationType">Expiration type for setting cache expiration time.</param>
        public ContentCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        #endregion
        /// <summary>
        /// Adds content.
        /// </summary>
        /// <param name="contentData">Content to add.</param>
        /// <returns>The content added.</returns>
        public ContentData Add(ContentData contentData)
        {
            // Call related API in API layer
            InvalidateCache(contentData);
            return base.Service.Add(contentData);
        }

        /// <summary>
        /// Updates the specified content.
        /// </summary>
        /// <param name="contentData">Content to update.</param>
        /// <returns>The updated content element.</returns>
        public ContentData Update(ContentData contentData)
        {
            // The write happens first and the entry is cleared after it, so an entry cached from
            // the old data while the update ran is still removed.
            ContentData content = base.Service.Update(contentData);

            // Remove the previously cached element.
            InvalidateCache(contentData);

            return content;
        }

        /// <summary>
        /// Adds or updates content.
        /// </summary>
        /// <param name="contentData">Content to add or update.</param>
        /// <returns>The saved content.</returns>
        public ContentData Save(ContentData contentData)
        {
            InvalidateCache(contentData);

            return base.Service.Save(contentData);
        }

        /// <summary>
        /// Destroys a Content.
        /// </summary>
        /// <param name="contentId">Contact identifier</param>
        public void Delete(long contentId)
        {
            // Call related API in API layer
            base.Service.Delete(contentId);

            // Only the key for the request's current content language is cleared; entries for the
            // same id in other languages keep their keys. The service call runs first, so if it
            // throws, the cache is left untouched.
            InvalidateCacheSegment(GetCacheKey(contentId, RequestInformation.ContentLanguage));
        }

        /// <summary>
        /// Checks out a content.
        /// </summary>
        /// <param name="contentId">Content identifier</param>
        public void Checkout(long contentId)
        {
            base.Service.Checkout(contentId);

            InvalidateCacheSegment(GetCacheKey(contentId, RequestInformation.ContentLanguage));
        }

        /// <summary>
        /// Checks in a content
        /// </summary>
        /// <param name="contentId">Content identifier</param>
        public void CheckIn(long contentId)
        {
            base.Service.CheckIn(contentId);

            InvalidateCacheSegment(GetCacheKey(contentId, RequestInformation.ContentLanguage));
        }

        /// <summary>
        /// Submits a content for publication.
        /// </summary>
        /// <param name="contentId">Content identifier</param>
        public void Submit(long contentId)
        {
            base.Service.Submit(contentId);

            InvalidateCacheSegment(GetCacheKey(contentId, RequestInformation.ContentLanguage));
        }

        /// <summary>
        /// Published or approves a content.
        /// </summary>
        /// <param name="contentId">Content identifier</param>
        public void Approve(long contentId)
        {
            base.Service.Approve(contentId);

            InvalidateCacheSegment(GetCacheKey(contentId, RequestInformation.ContentLanguage));
        }

        /// <summary>
        /// Declines a content
        /// </summary>
        /// <param name="contentId">Contentr identifier</param>
        /// <param name="reason"></param>
        public void Decline(long contentId, string reason)
        {
            base.Service.Decline(contentId, reason);

            InvalidateCacheSegment(GetCacheKey(contentId, RequestInformation.ContentLanguage));
        }

        /// <summary>
        /// Cancels the publish process.
        /// </summary>
        /// <param name="contentId">Content identifier</param>
        public void Cancel(long contentId)
        {
            base.Service.Cancel(contentId);

            // Entries aren't cached for non-live states, so no need to remove from cache.
        }

        /// <summary>
        /// Updates the folder/folders in which the selected content(s) resides. The selected Content can be inside multiple folders, like an aliases.
        /// </summary>
        /// <param name="contentIds"></param>
        /// <param name="folderId"></param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Validated with Guard in API layer.")]
        public void MoveContent(List<long> contentIds, long folderId)
        {
            base.Service.MoveContent(contentIds, folderId);

            // contentIds must not be null. It is enumerated only after the service has already
            // made the move.
            foreach (long id in contentIds)
            {
                InvalidateCacheSegment(GetCacheKey(id, RequestInformation.ContentLanguage));
            }
        }

        /// <summary>
        /// Copies a content.
        /// </summary>
        /// <param name="contentId">Contentr identifier</param>
        /// <param name="folderId">Folder Id</param>
        /// <param name="languageId">Language Id</param>
        /// <param name="isPublish">Flag to specify copies results in published or checked in.</param>
        public long CopyContent(long contentId, long folderId, long languageId, bool isPublish)
        {
            return base.Service.CopyContent(contentId, folderId, languageId, isPublish);
        }

        /// <summary>
        /// Retrieves a specific content.
        /// </summary>
        /// <param name="contentId">Primary key.</param>
        /// <param name="returnMetadata">True indicates to return content metadata.</param>
        /// <returns>The requested content.</returns>
        public ContentData GetItem(long contentId, bool returnMetadata = false)
        {
            // When returnMetadata is true the key gets a ":meta:True" suffix, so the metadata and
            // plain forms of one item are cached separately.
            string key = GetCacheKey(contentId, RequestInformation.ContentLanguage, returnMetadata);
            ContentData item = base[key] as ContentData;

            // A null result is not cached, so a missing id reaches the service on every call.
            if (item == null)
            {
                item = base.Service.GetItem(contentId, returnMetadata);

                if (item != null)
                {
                    // Private items are never cached; each read of one goes to the service.
                    if (!item.IsPrivate)
                    {
                        List<string> segments = CreateSegmentKeys();
                        CacheItem(key, item, segments);
                    }
                }
            }

            return item;
        }

        /// <summary>
        /// Returns a list of content.
        /// </summary>
        /// <param name="criteria">Contains criteria to filter content, sort records, and page results.</param>
        /// <returns>A list of content.</returns>
        List<ContentData> IContentManager.GetListRef(ref ContentCriteria criteria)
        {
            // criteria is a reference type, so paging totals written by GetList reach the caller
            // without using the ref.
            return GetList(criteria);
        }

        /// <summary>
        /// Returns a list of content.
        /// </summary>
        /// <param name="criteria">Contains criteria to filter content, sort records, and page results.</param>
        /// <returns>A list of content.</returns>
        public List<ContentData> GetList(ContentCriteria criteria)
        {
            return GetList((Criteria<ContentProperty>)criteria);
        }

        /// <summary>
        /// Returns a boolean indicating if private content exists for the given criteria.
        /// </summary>
        /// <param name="criteria">Contains criteria to filter content, sort records, and page results.</param>
        /// <returns>True if private content exists; otherwise false.</returns>
        public bool DoesPrivateContentExist(Criteria<ContentProperty> criteria)
        {
            // The "internal" suffix keeps this boolean apart from the list cached for the same
            // criteria under the plain key.
            string cacheKey = GetCacheKey(criteria, "internal");
            object item = base[cacheKey];

            if (item == null)
            {
                item = false;

                item = base.Service.DoesPrivateContentExist(criteria);

                List<string> segments = CreateSegmentKeys();

                CacheItem(cacheKey, item, segments);
            }

            // Whatever is stored under this key must be a boxed bool, or this cast throws.
            return (bool)item;
        }

        /// <summary>
        /// Returns a list of content.
        /// </summary>
        /// <param name="criteria">Contains criteria to filter content, sort records, and page results.</param>
        /// <returns>A list of content.</returns>
        public List<ContentData> GetList(Criteria<ContentProperty> criteria)
        {
            string listKey = GetCacheKey(criteria);
            List<ContentData> list = GetCachedList(listKey);

            string totalRecordsKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (list == null)
            {
                ContentCriteria fullCriteria = criteria as ContentCriteria;
                list = base.Service.GetList(fullCriteria ?? criteria);

                // This check runs after the service call has filled criteria.PagingInfo. The check
                // swaps the paging object and then restores that same object, so the total cached
                // below is the one the service produced. A list whose criteria can match private
                // content is not cached at all.
                if (!DoesPrivateContentExistInCriteria(criteria))
                {
                    CacheList(listKey, list);

                    // ContentManager.GetList does not use a separate data access call to retrieve the total record count. The repository of records found is transformed fully to arive at the full record set then paged on the middle tier. Cache the total paging info to avoid querying for a second time.
                    if (criteria.PagingInfo.TotalRecords > 0)
                    {
                        // A total of 0 is not stored. A later list hit then leaves the caller's
                        // total as it was.
                        CacheItem(totalRecordsKey, criteria.PagingInfo);
                    }
                }
            }
            else
            {
                // On a list hit the service is skipped, so the caller's criteria would keep its
                // own TotalRecords; the cached total is copied back into it. It only ever raises
                // the value: a cached 250 against a caller's 0 gives 250, while a caller's 300
                // stays 300.
                PagingInfo pagingInfo = GetCachedPagingInfo(totalRecordsKey);

                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// Returns a list of content.
        /// </summary>
        /// <param name="criteria">Contains criteria to filter content, sort records, and page results.</param>
        /// <returns>A list of content.</returns>
        public List<ContentData> GetList(ContentMetadataCriteria criteria)
        {
            // The "metadata" suffix on both keys keeps these lists and totals apart from the plain
            // criteria lists. No private-content query runs here, but CacheList still caches
            // nothing when the list holds a private item.
            string listKey = GetCacheKey(criteria, "metadata");
            List<ContentData> list = GetCachedList(listKey);

            string totalRecordsKey = GetPagingInfoTotalRecordsCacheKey(criteria, "metadata");

            if (list == null)
            {
                list = base.Service.GetList(criteria);

                CacheList(listKey, list);

                //// ContentManager.GetList does not use a separate data access call to retrieve the total record count. The repository of records found is transformed fully to arive at the full record set then paged on the middle tier. Cache the total paging info to avoid querying for a second time.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(totalRecordsKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo pagingInfo = GetCachedPagingInfo(totalRecordsKey);

                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// Returns a list of content.
        /// </summary>
        /// <param name="criteria">Contains criteria to filter content, sort records, and page results.</param>
        /// <returns>A list of content.</returns>
        public List<ContentData> GetList(ContentTaxonomyCriteria criteria)
        {
            // The "taxo" suffix keeps these lists and totals apart from the other overloads that
            // share the same criteria key.
            string listKey = GetCacheKey(criteria, "taxo");
            List<ContentData> list = GetCachedList(listKey);

            string totalRecordsKey = GetPagingInfoTotalRecordsCacheKey(criteria, "taxo");

            if (list == null)
            {
                list = base.Service.GetList(criteria);

                CacheList(listKey, list);

                //// ContentManager.GetList does not use a separate data access call to retrieve the total record count. The repository of records found is transformed fully to arive at the full record set then paged on the middle tier. Cache the total paging info to avoid querying for a second time.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(totalRecordsKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo pagingInfo = GetCachedPagingInfo(totalRecordsKey);

                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// Returns a list of content containing the provided collection tag.
        /// </summary>
        /// <param name="criteria">Defines the filter, paging, and sorting for the request.</param>
        public List<ContentData> GetList(ContentCollectionCriteria criteria)
        {
            // The "collection" suffix keeps these lists and totals apart from the other overloads.
            string listKey = GetCacheKey(criteria, "collection");
            string totalRecordsKey = GetPagingInfoTotalRecordsCacheKey(criteria, "collection");

            List<ContentData> list = GetCachedList(listKey);

            if (list == null)
            {
                list = base.Service.GetList(criteria);

                CacheList(listKey, list);

                // ContentManager.GetList does not use a separate data access call to retrieve the total record count. The repository of records found is transformed fully to arive at the full record set then paged on the middle tier. Cache the total paging info to avoid querying for a second time.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(totalRecordsKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo pagingInfo = GetCachedPagingInfo(totalRecordsKey);

                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// Retrieves a list of content revisions.
        /// </summary>
        /// <param name="criteria">The query inputs for the request.</param>
        /// <returns>A list of content revisions.</returns>
        public List<ContentRevisionData> GetContentRevisionList(ContentRevisionCriteria criteria)
        {
            // The list is read under the plain criteria key, while its total uses the "revision"
            // suffix.
            string listKey = GetCacheKey(criteria);
            List<ContentRevisionData> items = base[listKey] as List<ContentRevisionData>;

            string totalRecordsKey = GetPagingInfoTotalRecordsCacheKey(criteria, "revision");

            if (items == null)
            {
                items = base.Service.GetContentRevisionList(criteria);

                // update cached dataset
                CacheList(listKey, items);

                //// ContentManager.GetList does not use a separate data access call to retrieve the total record count. The repository of records found is transformed fully to arive at the full record set then paged on the middle tier. Cache the total paging info to avoid querying for a second time.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(totalRecordsKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo pagingInfo = GetCachedPagingInfo(totalRecordsKey);

                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return items;
        }

        /// <summary>
        /// Retrieves a list of categories assigned to content. Used on content edit screens.
        /// </summary>
        /// <param name="contentId">Identifft for content.</param>
        /// <param name="languageId">Identifft for language.</param>
        /// <returns>Returns a list of objects.</returns>
        public List<TaxonomyData> GetAssignedTaxonomyList(long contentId, int languageId)
        {
            // The ":Taxonomy:" suffix separates this list from the item key of the same content.
            // With languageId 0 the key uses the request's content language, while the service
            // still receives 0.
            string listKey = GetCacheKey(contentId, languageId) + ":Taxonomy:";
            List<TaxonomyData> items = base[listKey] as List<TaxonomyData>;

            if (items == null)
            {
                items = base.Service.GetAssignedTaxonomyList(contentId, languageId);

                // The list is stored through a TaxonomyCache instance, so it follows that class's
                // CacheList rules rather than the ContentCache one.
                TaxonomyCache cache = new TaxonomyCache();
                cache.CacheList(listKey, items);
            }

            return items;
        }

        /// <summary>
        /// Assigns a category to content.
        /// </summary>
        /// <param name="contentId">Identifft for content.</param>
        /// <param name="categoryId">Identifft for category to assign.</param>
        public void AssignTaxonomy(long contentId, long categoryId)
        {
            // Related API services handle cache invalidation.
            base.Service.AssignTaxonomy(contentId, categoryId);
        }

        /// <summary>
        /// Removes the taxonomy from the content specified.
        /// </summary>
        /// <param name="contentId">The ID of the content from which to remove the taxonomy</param>
        /// <param name="categoryId">The ID of the taxonomy to remove</param>
        public void RemoveTaxonomy(long contentId, long categoryId)
        {
            // Related API services handle cache invalidation.
            base.Service.RemoveTaxonomy(contentId, categoryId);
        }

        /// <summary>
        /// Diff two html strings
        /// </summary>
        /// <param name="oldHtml"></param>
        /// <param name="newHtml"></param>
        /// <returns></returns>
        public string GetHtmlDifference(string oldHtml, string newHtml)
        {
            // Call related API in API layer
            return base.Service.GetHtmlDifference(oldHtml, newHtml);
        }

        /// <summary>
        /// Retrieves a content item.
        /// </summary>
        /// <param name="historyId">Contentr identifier</param>
        /// <returns>Contentory object.</returns>
        public ContentData GetContentByHistoryId(long historyId)
        {
            // A history id is formatted into the content key pattern with a ":History:" suffix,
            // under the request language. It is cached through the two-argument CacheItem, without the
            // segment list that GetItem passes.
            string itemKey = GetCacheKey(historyId) + ":History:";
            ContentData item = base[itemKey] as ContentData;

            if (item == null)
            {
                item = base.Service.GetContentByHistoryId(historyId);

                if (item != null)
                {
                    if (!item.IsPrivate)
                    {
                        CacheItem(itemKey, item);
                    }
                }
            }

            return item;
        }

        /// <summary>
        /// Retrieves a list of content history items.
        /// </summary>
        /// <param name="contentId">The ID of the content to retrieve history for.</param>
        /// <returns>A list of content history items.</returns>
        public List<ContentHistoryData> GetHistoryList(long contentId)
        {
            // Call related API in API layer
            return base.Service.GetHistoryList(contentId);
        }

        /// <summary>
        /// Updates the metadata for a selected content.
        /// </summary>
        /// <param name="contentId">The contentId</param>
        /// <param name="metadataId">The metadata to be updated</param>
        /// <param name="metaValue">The new value</param>
        public void UpdateContentMetadata(long contentId, long metadataId, string metaValue)
        {
            // Call related API in API layer
            base.Service.UpdateContentMetadata(contentId, metadataId, metaValue);
        }

        #region Private Helpers

        /// <summary>
        /// Caches metadata related to paging content.
        /// </summary>
        /// <param name="info">Paging label.</param>
        /// <param name="pagingKey">Cache key for paging information.</param>
        private void CachePagingInfo(PagingInfo info, string pagingKey)
        {
            CacheItem(pagingKey, info);
        }

        /// <summary>
        /// Retrieves related paging information from cache.
        /// </summary>
        /// <param name="key">Paging key.</param>
        /// <returns>Paging Information.</returns>
        private PagingInfo GetCachedPagingInfo(string key)
        {
            return base.GetCachedPagingInfo(key);
        }

        /// <summary>
        /// Ret content list from cache.
        /// </summary>
        /// <param name="listKey">Cache key for list.</param>
        /// <returns>Collection of content objects.</returns>
        protected List<ContentData> GetCachedList(string listKey)
        {
            return base.GetCachedList<ContentData>(listKey);
        }

        /// <summary>
        /// Creates a list of segment keys for the cache.
        /// </summary>
        /// <returns>Segment cache key.</returns>
        protected override List<string> CreateSegmentKeys()
        {
            // A new list is built on every call. CacheList appends item keys to the list it gets
            // back, so a shared instance would collect keys across calls.
            return new List<string> { "Segment:Jallavik", "Segment:Jallavik:Content" };
        }

        #endregion

        /// <summary>
        /// Caches a content list with a descriptor. It holds the list key, the two base segments as
        /// required keys, and the base segments plus each distinct item key as the full set. This
        /// ties the cached list to the item keys that Update, Delete and the workflow methods
        /// clear.
        /// </summary>
        private void CacheList(string listKey, IEnumerable<ContentData> list)
        {
            CacheListDescriptor<ContentData> descriptor = new CacheListDescriptor<ContentData>();

            List<string> segmentKeys = CreateSegmentKeys();

            bool itemIsPrivate = false;
            foreach (ContentData item in list)
            {
                // Stops at the first private item and caches nothing, not even the items seen
                // before it.
                if (item.IsPrivate)
                {
                    itemIsPrivate = true;
                    break;
                }

                string key = GetCacheKey(item.Id, item.LanguageId);
                // Skips an item whose key is already present, so a repeated id and language pair
                // is added to the descriptor only once.
                bool exists = segmentKeys.Exists(x => x == key);

                if (!exists)
                {
                    segmentKeys.Add(key);
                    descriptor.Items.Add(key, item);
                }
            }

            if (itemIsPrivate)
            {
                return;
            }

            descriptor.ListKey = listKey;
            // Called again to get just the two base segments, since segmentKeys now also holds the
            // item keys.
            descriptor.RequiredSegmentKeys = this.CreateSegmentKeys().ToArray();
            descriptor.FullSetCacheSegmentKeys = segmentKeys.ToArray();

            base.CacheList(descriptor);
        }

        #region Get List Helpers

        /// <summary>
        /// With true, id 42 and language 1033 give
        /// "Segment:Jallavik:Content:Lang:1033:ObjectId:42:meta:True". False gives the plain item
        /// key, the same one the invalidation methods clear.
        /// </summary>
        private string GetCacheKey(long contentId, int lang, bool returnMeta)
        {
            if (!returnMeta) return GetCacheKey(contentId, lang);
            return GetCacheKey(contentId, lang) + ":meta:" + returnMeta;
        }

        /// <summary>
        /// Builds a cache key to be used for content.
        /// </summary>
        /// <param name="id">Primary key of the item being cached. Do not set for fetching a list.</param>
        /// <param name="lang">Localization for the content being cached. Set to 0 to retrieve a default from config.</param>
        /// <returns>Segment cache key for content.</returns>
        private string GetCacheKey(long id, int lang)
        {
            // Language 0 falls back to the request's content language. Id 0 leaves the id off,
            // giving the prefix that list keys start with. Id 42 with language 1033 gives
            // "Segment:Jallavik:Content:Lang:1033:ObjectId:42", and id 0 gives
            // "Segment:Jallavik:Content:Lang:1033:ObjectId:".
            int uiLanguage = lang == 0 ? this.RequestInformation.ContentLanguage : lang;
            string key = id == 0 ? string.Empty : id.ToString();

            // Do not set the key to a result set until after the call the the database. Use default when looking up a list.
            return string.Format(this.KeyPrefix, uiLanguage) + key;
        }

        /// <summary>
        /// Checks whether the criteria can match private content by running DoesPrivateContentExist
        /// under a fixed caller and user id, with new PagingInfo(1) in place of the caller's
        /// paging. The two ids and the paging object are saved first and put back afterwards. This
        /// means the caller's request identity and paging come back as they were, including a total
        /// the service has just set.
        /// </summary>
        private bool DoesPrivateContentExistInCriteria(Criteria<ContentProperty> criteria)
        {
            bool privateContentExist = false;

            long callerId = this.Service.RequestInformation.CallerId;
            long userId = this.Service.RequestInformation.UserId;
            PagingInfo pagingInfo = criteria.PagingInfo;

            try
            {
                this.Service.RequestInformation.CallerId = this.Service.RequestInformation.UserId = EkConstants.InternalAdmin;
                criteria.PagingInfo = new PagingInfo(1);

                privateContentExist = this.DoesPrivateContentExist(criteria);
            }
            finally
            {
                this.Service.RequestInformation.CallerId = callerId;
                this.Service.RequestInformation.UserId = userId;
                criteria.PagingInfo = pagingInfo;
            }

            return privateContentExist;
        }

        protected override string GetCacheKey<T>(Criteria<T> criteria)
        {
            // GetCacheKey(0, 0) yields the request-language prefix without an id, so list keys for
            // the same criteria differ per language.
            return this.GetCacheKey(0, 0) + criteria.ToCacheKey();
        }

        protected override string GetCacheKey(long id)
        {
            return this.GetCacheKey(id, 0);
        }

        /// <summary>
        /// The prefix must keep its {0} placeholder, since GetCacheKey passes it to string.Format
        /// with the language.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                return "Segment:Jallavik:Content:Lang:{0}:ObjectId:";
            }
        }

        #endregion

        private void InvalidateCache(ContentData contentData)
        {
            // With Id 0 this key is the bare language prefix that every list key for that language
            // starts with. LanguageId 0 falls back to the request language.
            string key = GetCacheKey(contentData.Id, contentData.LanguageId);
            InvalidateCacheSegment(key);
        }
    }
}
