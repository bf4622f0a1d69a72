using Jallavik.Cms.Common;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.BusinessObjects.Caching.Pagebuilder
{
    /// <summary>
    /// Caching service for the Pagebuilder TemplateModel service
    /// </summary>
    public class TemplateModelCache : CacheService<ITemplateModel>, ITemplateModel
    {
        #region CTORS

        /// <summary>
        /// Constructor
        /// </summary>
        public TemplateModelCache() { }

        /// <summary>
        /// Optional constructor; useful for setting a specific expiration time
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        public TemplateModelCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Optional constructor; useful for a progressive type of expiration
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        /// <param name="expirationType">ExpirationTime enum val; i.e. Fixed, Progressive</param>
        public TemplateModelCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region Implementation

        /// <summary>
        /// Creates a page layout.
        /// </summary>
        /// <param name="path">The path of the template.</param>
        /// <param name="type">The type of template (EkEnumeration.TemplateType).</param>
        /// <param name="subType">The subtype of template (EkEnumeration.TemplateSubType).</param>
        /// <param name="thumbnailfile">The thumbnail file path.</param>
        /// <param name="description">The template description</param>
        /// <returns>A TemplateData object</returns>
        public TemplateData Create(string path, EkEnumeration.TemplateType type, EkEnumeration.TemplateSubType subType, string thumbnailfile, string description)
        {
            // Creation goes straight to the service and nothing is cached here. A new layout
            // enters the cache on its first FindByID, FindByMasterLayoutID or FindByContentID.
            return Service.Create(path, type, subType, thumbnailfile, description);
        }

        /// <summary>
        /// Creates a page layout.
        /// </summary>
        /// <param name="path">The path of the template.</param>
        /// <param name="type">The type of template (EkEnumeration.TemplateType).</param>
        /// <param name="subType">The subtype of template (EkEnumeration.TemplateSubType).</param>
        /// <param name="thumbnailfile">The thumbnail file path.</param>
        /// <param name="description">The template description</param>
        /// <param name="masterLayoutID">The ID of the associated master layout.</param>
        /// <returns>A TemplateData object</returns>
        public TemplateData Create(string path, EkEnumeration.TemplateType type, EkEnumeration.TemplateSubType subType, string thumbnailfile, string description, long masterLayoutID)
        {
            return Service.Create(path, type, subType, thumbnailfile, description, masterLayoutID);
        }

        /// <summary>
        /// Creates a page layout.
        /// </summary>
        /// <param name="path">The path of the template.</param>
        /// <param name="type">The type of template (EkEnumeration.TemplateType).</param>
        /// <param name="subType">The subtype of template (EkEnumeration.TemplateSubType).</param>
        /// <param name="thumbnailfile">The thumbnail file path.</param>
        /// <param name="description">The template description</param>
        /// <param name="templateName">The template name</param>
        /// <returns>A TemplateData object</returns>
        public TemplateData Create(string path, EkEnumeration.TemplateType type, EkEnumeration.TemplateSubType subType, string thumbnailfile, string description, string templateName)
        {
            return Service.Create(path, type, subType, thumbnailfile, description, templateName);
        }

        /// <summary>
        /// Creates a page layout.
        /// </summary>
        /// <param name="path">The path of the template.</param>
        /// <param name="type">The type of template (EkEnumeration.TemplateType).</param>
        /// <param name="subType">The subtype of template (EkEnumeration.TemplateSubType).</param>
        /// <param name="thumbnailfile">The thumbnail file path.</param>
        /// <param name="description">The template description</param>
        /// <param name="masterLayoutID">The ID of the associated master layout.</param>
        /// <param name="templateName">The template name</param>
        /// <returns>A TemplateData object</returns>
        public TemplateData Create(string path, EkEnumeration.TemplateType type, EkEnumeration.TemplateSubType subType, string thumbnailfile, string description, long masterLayoutID, string templateName)
        {
            return Service.Create(path, type, subType, thumbnailfile, description, masterLayoutID, templateName);
        }

        /// <summary>
        /// Updates a Page Layout
        /// </summary>
        /// <param name="template">The TemplateData object.</param>
        public void Update(TemplateData template)
        {
            // The service update runs first and the cached entry is dropped afterwards. If
            // Service.Update throws, the old entry stays in place.
            Service.Update(template);
            // This drops the ":item" key FindByID builds and the shared page builder segment,
            // which also holds the ":content" and ":master" entries in every language.
            InvalidateCache(template);
        }

        /// <summary>
        /// Removes a page layout.
        /// </summary>
        /// <param name="id">The ID of the template.</param>
        public void Remove(long id)
        {
            // The order matches Update: remove through the service, then invalidate. A removal
            // that throws leaves the cache as it was.
            Service.Remove(id);
            InvalidateCache(id);
        }

        /// <summary>
        /// Gets a TemplateData object by ID.
        /// </summary>
        /// <param name="id">The ID of the page layout.</param>
        /// <returns>A TemplateData object</returns>
        public TemplateData FindByID(long id)
        {
            // Entries are kept per content language. The ":item" suffix keeps ID lookups apart
            // from the ":master" and ":content" lookups, which may be passed the same number.
            string cacheKey = GetCacheKey(id, RequestInformation.ContentLanguage, ":item");
            TemplateData retVal = this[cacheKey] as TemplateData;
            // If it is not in the cache then retrieve data from the service
            if (retVal == null)
            {
                retVal = Service.FindByID(id);
                // A null result is never cached, so an unknown ID reaches the service on every
                // call.
                if (retVal != null)
                {
                    // Create an segment key list, add clear cache event
                    List<string> segmentKeys = CreateSegmentKeys();
                    // Every entry is tagged with both shared segment keys used by all the page
                    // builder caches.
                    CacheItem(cacheKey, retVal, segmentKeys);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Gets a TemplateData object by Master Layout ID.
        /// </summary>
        /// <param name="masterlayoutid">The ID of the associated master layout.</param>
        /// <returns>A TemplateData object</returns>
        public TemplateData FindByMasterLayoutID(long masterlayoutid)
        {
            // This is keyed by master layout ID under ":master". GenerateThumbnail(long) drops
            // this entry.
            string cacheKey = GetCacheKey(masterlayoutid, RequestInformation.ContentLanguage, ":master");
            TemplateData retVal = this[cacheKey] as TemplateData;
            // If it is not in the cache then retrieve data from the service
            if (retVal == null)
            {
                retVal = Service.FindByMasterLayoutID(masterlayoutid);
                if (retVal != null)
                {
                    // Create an segment key list, add clear cache event
                    List<string> segmentKeys = CreateSegmentKeys();
                    CacheItem(cacheKey, retVal, segmentKeys);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Finds a page layout based on its content ID.
        /// </summary>
        /// <param name="contentid">A content ID.</param>
        /// <returns>The page layout associated with the content.</returns>
        public TemplateData FindByContentID(long contentid)
        {
            // This is keyed by content ID under ":content". It is a separate entry from the
            // ":item" one, even when both hold the same layout.
            string cacheKey = GetCacheKey(contentid, RequestInformation.ContentLanguage, ":content");
            TemplateData retVal = this[cacheKey] as TemplateData;
            // If it is not in the cache then retrieve data from the service
            if (retVal == null)
            {
                retVal = Service.FindByContentID(contentid);
                if (retVal != null)
                {
                    // Create an segment key list, add clear cache event
                    List<string> segmentKeys = CreateSegmentKeys();
                    CacheItem(cacheKey, retVal, segmentKeys);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Generates a thumbnail preview for a page layout.
        /// </summary>
        /// <param name="Filename">The name of the page layout including file extension.</param>
        /// <returns></returns>
        public string GenerateThumbnail(string Filename)
        {
            // No entry is keyed by file name, so this overload invalidates nothing.
            return Service.GenerateThumbnail(Filename);
        }

        /// <summary>
        /// Generates a thumbnail preview for a base page layout.
        /// </summary>
        /// <param name="MasterLayoutID">The ID of the associated master layout.</param>
        /// <returns></returns>
        public string GenerateThumbnail(long MasterLayoutID)
        {
            // The layout cached under this master layout ID is dropped before the thumbnail is
            // regenerated. The next FindByMasterLayoutID then reads it from the service.
            InvalidateCacheSegment(GetCacheKey(MasterLayoutID, RequestInformation.ContentLanguage, ":master"));
            return Service.GenerateThumbnail(MasterLayoutID);
        }

        #endregion

        #region Members
        /// <summary>
        /// Required for BaseCacheService.
        /// </summary>
        /// <returns>List of strings representing segment cache keys</returns>
        protected override List<string> CreateSegmentKeys() { return new List<string> { "Segment:Jallavik", "Segment:Jallavik:PageBuilder" }; }

        /// <summary>
        /// Required for BaseCacheService.
        /// </summary>
        protected override string KeyPrefix { get { return "Segment:Jallavik:TemplateModel:Lang:{0}:Id:"; } }
        #endregion

        #region Private
        private void InvalidateCache(TemplateData template)
        {
            // The cast reaches the Id declared on CmsData<TemplateData>. A null template throws
            // NullReferenceException here, after Service.Update has already run.
            InvalidateCache(((CmsData<TemplateData>)template).Id);
        }

        private void InvalidateCache(long id)
        {
            // This builds the same ":item" key as FindByID, then drops the shared page builder
            // segment so the ":content" and ":master" entries in every language go too.
            string cacheKey = GetCacheKey(id, RequestInformation.ContentLanguage, ":item");
            InvalidateCacheSegment(cacheKey);
            InvalidateCacheSegment("Segment:Jallavik:PageBuilder");
        }
        #endregion
    }
}
