using System;
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.BusinessObjects.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching.Organization
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;

    /// <summary>
    /// Defines a folder cache class, inherits from the cache service class.
    /// Includes methods to retrieve, save and delete cached folders.
    /// </summary>
    public class FolderCache : CacheService<IFolderManager>, IFolderManager
    {
        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.FolderCache class.
        /// </summary>
        public FolderCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.FolderCache class with a specified cache
        /// lifetime.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        public FolderCache(int cacheSeconds)
            : base(cacheSeconds) { }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.FolderCache class with specified cache
        /// lifetime and expiration methodology.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        /// <param name="expirationType">Specifies the expiration methodology.</param>
        public FolderCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType) { }

        /// <summary>
        /// Adds a given folder.
        /// </summary>
        /// <param name="folderData">Specifies the folder to add.</param>
        /// <returns>Folder information if the operation is successful.</returns>
        public FolderData Add(FolderData folderData)
        {
            // Invalidation runs before the service call and uses the id on the incoming object; if
            // the service then throws, those entries stay cleared.
            InvalidateCache(folderData);
            return Service.Add(folderData);
        }

        /// <summary>
        /// Updates a folder with the provided information.
        /// </summary>
        /// <param name="folderData">The information to update.</param>
        /// <returns>Updated folder information if the operation is successful.</returns>
        public FolderData Update(FolderData folderData)
        {
            // Same order as Add: the folder entry and its tree entry are cleared before the update
            // is sent.
            InvalidateCache(folderData);
            return Service.Update(folderData);
        }

        /// <summary>
        /// Deletes the folder with the given identifier.
        /// </summary>
        /// <param name="folderId">Specifies the folder identifier.</param>
        public void Delete(long folderId)
        {
            Service.Delete(folderId);
            // The folder's own key and its tree key are cleared; the sitemap entry requires the
            // folder key and is cleared with it.
            InvalidateCache(folderId);
        }

        /// <summary>
        /// Retrieves a sitemap path starting with the given folder.
        /// </summary>
        /// <param name="folderId">Specifies the required folder identifier.</param>
        /// <returns>The specified sitemap path if the operation is successful.</returns>
        public List<SitemapPath> GetSitemapPath(long folderId)
        {
            // Sitemap paths have their own key. For folder 7 it is
            // "Segment:Jallavik:FolderData:7:SitemapPath:".
            string cacheKey = GetSiteMapCacheKey(folderId);
            List<SitemapPath> returnvalue = this[cacheKey] as List<SitemapPath>;
            if (returnvalue == null)
            {
                string folderkey = GetCacheKey(folderId);
                List<string> requirecachekeys = CreateSegmentKeys();
                // The folder's own key is added as a required segment, which ties the sitemap to
                // the key that InvalidateCache clears.
                requirecachekeys.Add(folderkey);
                returnvalue = Service.GetSitemapPath(folderId);
                CacheItem(cacheKey, returnvalue, requirecachekeys);
            }

            return returnvalue;
        }

        /// <summary>
        /// Retrieves the folder with the given identifier.
        /// </summary>
        /// <param name="folderId">Specifies the required folder identifier.</param>
        /// <param name="returnChildProperties">Specifies whether or not to update children's properties.</param>
        /// <returns>The specified folder information if the operation is successful.</returns>
        public FolderData GetItem(long folderId, bool returnChildProperties = false)
        {
            // Entries with child properties have their own key, which requires the folder's key.
            string cacheKey = GetCacheKey(folderId) + (returnChildProperties ? ":children:" : string.Empty);
            FolderData returnvalue = this[cacheKey] as FolderData;
            List<string> requirecachekeys = CreateSegmentKeys();
            if (returnChildProperties)
            {
                requirecachekeys.Add(GetCacheKey(folderId));
            }

            if (returnvalue == null)
            {
                returnvalue = Service.GetItem(folderId, returnChildProperties);
                CacheItem(cacheKey, returnvalue, requirecachekeys);
            }

            return returnvalue;
        }

        /// <summary>
        /// Retrieves a folder tree starting with the given folder name.
        /// </summary>
        /// <param name="folderId">Specifies the required folder identifier.</param>
        /// <returns>The specified folder if the operation is successful.</returns>
        public FolderData GetTree(long folderId)
        {
            string cacheKey = GetCacheKey(folderId) + ":tree:";
            FolderData returnvalue = this[cacheKey] as FolderData;
            // A cached tree whose ChildFolders is null is not served; it is fetched and stored
            // again.
            if (returnvalue == null || returnvalue.ChildFolders == null)
            {
                returnvalue = Service.GetTree(folderId);
                List<string> requirecachekeys = CreateSegmentKeys();
                // Only the module segments are required here; the folder's own key is not added,
                // unlike for the sitemap.
                CacheItem(cacheKey, returnvalue, requirecachekeys);
            }

            return returnvalue;
        }

        /// <summary>
        /// Retrieves a list of folders matching the given criteria.
        /// </summary>
        /// <param name="criteria">Specifies a criteria object with which to filter the results.</param>
        /// <returns>A list of folders matching the given criteria if the operation is successful.</returns>
        public List<FolderData> GetList(Common.Criteria<FolderProperty> criteria)
        {
            string listKey = GetCacheKey(criteria);
            List<FolderData> returnVal = GetCachedList<FolderData>(listKey);
            // The total is stored apart from the list because a cache hit skips the service call
            // that would set it on the criteria.
            string totalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria);
            if (returnVal == null)
            {
                returnVal = Service.GetList(criteria);
                CacheList(listKey, returnVal);
                // Zero totals are not stored, so an empty result leaves no paging entry.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // if there is a cached record for paging info, use it:
                PagingInfo cachedPagingInfo = GetCachedPagingInfo(totalRecordsCacheKey);
                // The larger total wins. Example: the caller passes 0 and the cached total is 30,
                // so the caller receives 30.
                if (cachedPagingInfo != null 
                    && (cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return returnVal;
        }

        #region IManager Implementation

        /// <summary>
        /// The ref argument is never reassigned; this only forwards to the public GetList.
        /// </summary>
        List<FolderData> IFolderManager.GetListRef(ref Criteria<FolderProperty> criteria)
        {
            return GetList(criteria);
        }

        #endregion

        /// <summary>
        /// The explicit interface path forwards to the public GetList, so both routes share the
        /// same cache keys and paging handling.
        /// </summary>
        List<FolderData> IFolderManager.GetList(Criteria<FolderProperty> criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Creates a list of parent segment keys.
        /// </summary>
        /// <returns>A list of parent segment keys.</returns>
        protected override List<string> CreateSegmentKeys()
        {
            // The second entry equals KeyPrefix. A new list is returned on each call, so callers
            // may append to it.
            return new List<string>()
            {
                {"Segment:Jallavik"}
                ,{"Segment:Jallavik:FolderData:"}
            };
        }

        /// <summary>
        /// Assigns metadata to the given folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="metadataTypeId">Specifies the metadata type's unique identifier.</param>
        /// <param name="isRequired">Specifies whether or not the metadata is required.</param>
        public void AssignMetadata(long folderId, long metadataTypeId, bool isRequired)
        {
            Service.AssignMetadata(folderId, metadataTypeId, isRequired);
            // The segment is cleared only after the service call returns; an exception leaves the
            // cache as it was.
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Assigns metadata to the given folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="metadataTypeIds">Specifies the metadata types' unique identifiers.</param>
        /// <param name="isRequired">Specifies whether or not the metadata is required.</param>
        public void AssignMetadata(long folderId, List<long> metadataTypeIds, bool isRequired)
        {
            Service.AssignMetadata(folderId, metadataTypeIds, isRequired);
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Unassigns metadata from the given folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="metadataTypeId">Specifies the metadata type's unique identifier.</param>
        public void UnassignMetadata(long folderId, long metadataTypeId)
        {
            Service.UnassignMetadata(folderId, metadataTypeId);
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Allows the given taxonomies to be linked against the folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="taxonomyIdList">Specifies a list containing taxonomy's unique identifiers.</param>
        public void AllowTaxonomy(long folderId, List<long> taxonomyIdList)
        {
            Service.AllowTaxonomy(folderId, taxonomyIdList);
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Retrieves the assigned taxonomy from the given folder. 
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <returns>A list of the assigned taxonomy from the given folder if the operation is successful.</returns>
        public List<TaxonomyBaseData> GetAssignedTaxonomy(long folderId)
        {
            // Assigned taxonomy is read straight from the service and is never cached.
            return Service.GetAssignedTaxonomy(folderId);
        }

        /// <summary>
        /// Unallows a taxonomy to be linked to the given folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="taxonomyId">Specifies the taxonomy's unique identifier.</param>
        public void UnallowTaxonomy(long folderId, long taxonomyId)
        {
            Service.UnallowTaxonomy(folderId, taxonomyId);
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Enables the given taxonomies for the folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="taxonomyIdList">Specifies a list containing taxonomy's unique identifiers.</param>
        public void EnableTaxonomy(long folderId, List<long> taxonomyIdList)
        {
            Service.EnableTaxonomy(folderId, taxonomyIdList);
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Disables the given taxonomy for the folder. 
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="taxonomyId">Specifies the taxonomy's unique identifier.</param>
        public void DisableTaxonomy(long folderId, long taxonomyId)
        {
            Service.DisableTaxonomy(folderId, taxonomyId);
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Links the given taxonomy to the folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="taxonomyId">Specifies the taxonomy's unique identifier.</param>
        public void LinkTaxonomy(long folderId, long taxonomyId)
        {
            Service.LinkTaxonomy(folderId, taxonomyId);
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Removes the given taxonomy from the folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="taxonomyId">Specifies the taxonomy's unique identifier.</param>
        public void UnlinkTaxonomy(long folderId, long taxonomyId)
        {
            Service.UnlinkTaxonomy(folderId, taxonomyId);
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Unassigns the given template from the folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <param name="templateId">Specifies the template's unique identifier.</param>
        public void UnAssignTemplate(long folderId, long templateId)
        {
            Service.UnAssignTemplate(folderId, templateId);
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Purges deleted folders from the with the given identifier.
        /// </summary>
        /// <param name="folderId">Specifies the folder identifier.</param>
        /// <param name="purgeDate">Specifies the date on which purging should occur.</param>
        /// <param name="isRecursive">Specifies whether or not the folder is recursive.</param>
        /// <param name="includePublished">Specifies whether or not to include published folders.</param>
        public void Purge(long folderId, DateTime purgeDate, bool isRecursive = false, bool includePublished = false)
        {
            Service.Purge(folderId, purgeDate, isRecursive, includePublished);
            // The purge clears only the segment for the given id, and only after the service
            // returns.
            InvalidateCacheSegment(GetCacheKey(folderId));
        }

        /// <summary>
        /// Moves the folder to a given destination.
        /// </summary>
        /// <param name="sourceFolderId">Specifies the source folder's identifier.</param>
        /// <param name="destinationFolderId">Specifies the destination folder's identifier.</param>
        /// <param name="breakInheritance">If true, breaks inheritance when moving.</param>
        public void MoveFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false)
        {
            Service.MoveFolder(sourceFolderId, destinationFolderId, breakInheritance);
            // The source folder's key and tree key and the destination folder's tree key are
            // cleared.
            InvalidateCache(sourceFolderId);
            InvalidateCacheSegment(GetCacheKey(destinationFolderId) + ":tree:");
        }

        /// <summary>
        /// Copies the folder to a given destination.
        /// </summary>
        /// <param name="sourceFolderId">Specifies the source folder's identifier.</param>
        /// <param name="destinationFolderId">Specifies the destination folder's identifier.</param>
        /// <param name="breakInheritance">If true, breaks inheritance when copying.</param>
        /// <param name="copyItems">
        /// If true, copies items as well. 
        /// Otherwise the folder is copied empty of content but carries across all the properties.
        /// </param>
        public void CopyFolder(long sourceFolderId, long destinationFolderId, bool breakInheritance = false, bool copyItems = false)
        {
            // Copying clears the destination folder's tree entry.
            Service.CopyFolder(sourceFolderId, destinationFolderId, breakInheritance, copyItems);
            InvalidateCacheSegment(GetCacheKey(destinationFolderId) + ":tree:");
        }

        /// <summary>
        /// Retrieves the assigned metadata to the given folder.
        /// </summary>
        /// <param name="folderId">Specifies the folder's unique identifier.</param>
        /// <returns>
        /// A list of the assigned metadata to the folder if the operation is successful.
        /// </returns>
        public List<ContentMetaData> GetAssignedMetadata(long folderId)
        {
            // Assigned metadata, assigned folders and the community check are read straight from
            // the service and are not cached.
            return Service.GetAssignedMetadata(folderId);
        }

        /// <summary>
        /// Retrieves the assigned folders to the given taxonomy.
        /// </summary>
        /// <param name="taxonomyId">Specifies the taxonomy's unique identifier.</param>
        /// <returns>
        /// A list of the assigned folders to the taxonomy if the operation is successful.
        /// </returns>
        public List<FolderData> GetAssignedFolders(long taxonomyId)
        {
            return Service.GetAssignedFolders(taxonomyId);
        }

        /// <summary>
        /// Determines if a folder is a community folder.  
        /// </summary>
        /// <param name="folderId">The folder ID.</param>
        /// <returns>True if the folder is a community folder.  Otherwise, false.</returns>
        public bool IsCommunityFolder(long folderId)
        {
            return Service.IsCommunityFolder(folderId);
        }

        #region Private Methods

        /// <summary>
        /// Gets the prefix which indentifies entries pertaining to the Folder module.
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "Segment:Jallavik:FolderData:"; }
        }

        /// <summary>
        /// Retrieves a cache key with the given folder identifier.
        /// </summary>
        /// <param name="folderId">Specifies the requested folder.</param>
        /// <returns>A cache key including the given folder identifier.</returns>
        protected override string GetCacheKey(long folderId)
        {
            // Example: folder 7 gives "Segment:Jallavik:FolderData:7"; the prefix already ends in
            // a colon.
            return KeyPrefix + folderId;
        }

        /// <summary>
        /// Retrieves a cache key with the given folder identifier.
        /// </summary>
        /// <param name="folderId">Specifies the requested folder.</param>
        /// <returns>A cache key including the given folder identifier.</returns>
        private string GetSiteMapCacheKey(long folderId)
        {
            return KeyPrefix + folderId + ":SitemapPath:";
        }

        /// <summary>
        /// Caches a given list of folders.
        /// </summary>
        /// <param name="listKey">Specifies the list cache key.</param>
        /// <param name="list">Specifies the list of folders to cache.</param>
        private void CacheList(string listKey, IEnumerable<FolderData> list)
        {
            CacheListDescriptor<FolderData> cacheList = new CacheListDescriptor<FolderData>();
            // The check list starts with the module segments, so each item key is compared against
            // those and against earlier items.
            List<string> tmpSegmentKeys = CreateSegmentKeys();

            foreach (FolderData data in list)
            {
                string key = GetCacheKey(data.Id);
                bool contains = tmpSegmentKeys.Exists(delegate(string x) { return x == key; });
                // When two folders share an id, only the first is stored and its key is listed
                // once.
                if (!contains)
                {
                    tmpSegmentKeys.Add(key);
                    cacheList.Items[key] = data;
                }
            }

            cacheList.ListKey = listKey;
            // The required keys are only the module segments; the full set adds every folder's
            // key. An empty list yields a full set equal to the required set.
            cacheList.RequiredSegmentKeys = CreateSegmentKeys().ToArray();
            cacheList.FullSetCacheSegmentKeys = tmpSegmentKeys.ToArray();
            CacheList(cacheList);
        }

        /// <summary>
        /// Invalidates a given folder in the cache.
        /// </summary>
        /// <param name="folderData">Specifies the folder to invalidate.</param>
        private void InvalidateCache(FolderData folderData)
        {
            InvalidateCache(folderData.Id);
        }

        /// <summary>
        /// Invalidates the folder with the given identifier and its tree in the cache.
        /// </summary>
        /// <param name="folderId">Specifies the folder to invalidate.</param>
        private void InvalidateCache(long folderId)
        {
            string key = GetCacheKey(folderId);
            InvalidateCacheSegment(key);
            // The tree key is the folder key plus ":tree:", which matches the key GetTree builds.
            InvalidateCacheSegment(key + ":tree:");
        }

        #endregion
    }
}
