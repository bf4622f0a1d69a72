/*
 * Caches page builder page data read from the IPageModel held in Service. The two Get overloads
 * look up page info, and the longer one also looks up content. Keys are built from page id,
 * request content language, preview flag and a suffix. On a miss they call Service and store the
 * result only when it succeeds outside preview. Create, CreateMasterLayout, Save, CheckIn,
 * CheckOut, Revert, Publish and Delete call Service first, then invalidate by the page id and
 * language of the PageData involved. Copy only forwards.
 */
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms.BusinessObjects.Caching.Pagebuilder;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.Caching;
using Jallavik.Cms.BusinessObjects.Caching;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Caching.Pagebuilder
{
    public class PageModelCache : Jallavik.Cms.BusinessObjects.Caching.CacheService<IPageModel>, IPageModel
    {
        #region constructors
        public PageModelCache()
            : base()
        {
        }

        public PageModelCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public PageModelCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }
        #endregion

        #region IPageModel

        /// <summary>
        /// pageinfo is the out value Service fills, so invalidation uses the id and language of the
        /// page Service returns.
        /// </summary>
        public bool Create(string title, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData pageinfo, bool isAllowToSearch, string imageMeta = "")
        {
            var returnvalue = Service.Create(title, folderid, aliasname, languageid, wireframeid, metaInfoXml, summary,
                out pageinfo, isAllowToSearch, imageMeta);
            InvalidateCache(pageinfo);

            return returnvalue;
        }

        public bool CreateMasterLayout(string title, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData pageinfo)
        {
            var returnvalue = Service.CreateMasterLayout(title, folderid, aliasname, languageid, wireframeid, metaInfoXml, summary,                
                out pageinfo);
            InvalidateCache(pageinfo);

            return returnvalue;
        }

        /// <summary>
        /// Each state change follows the same order: keep the service result, invalidate, return.
        /// Invalidation happens whether the result is true or false.
        /// </summary>
        public bool Save(PageData pageinfo)
        {
            var returnvalue = Service.Save(pageinfo);
            InvalidateCache(pageinfo);

            return returnvalue;
        }

        public bool CheckIn(PageData pageinfo)
        {
            var returnValue = Service.CheckIn(pageinfo);
            InvalidateCache(pageinfo);

            return returnValue;

        }
        public bool CheckOut(PageData pageinfo)
        {
            var returnValue = Service.CheckOut(pageinfo);
            InvalidateCache(pageinfo);

            return returnValue;
        }
        public bool Revert(PageData pageinfo)
        {
            var returnValue = Service.Revert(pageinfo); 
            InvalidateCache(pageinfo);

            return returnValue;
        }
        public bool Publish(PageData pageinfo)
        {
            var returnValue = Service.Publish(pageinfo);
            InvalidateCache(pageinfo);

            return returnValue;
        }

        /// <summary>
        /// Both entries must be present for a hit. If either is missing, Service is called for
        /// both, and on success outside preview both are rewritten.
        /// </summary>
        public bool Get(long id, out PageData pageinfo, out ContentBase contentdata, bool preview)
        {
            // Both keys use the request's content language. Page 42, language 1033, not preview
            // gives
            // "Segment:Jallavik:PageBuilderModel:Lang:1033:PageId:42:preview=False:pageinfo"; the
            // content key ends in ":content".
            string pageInfoCacheKey = this.GetCacheKey(id, RequestInformation.ContentLanguage, preview, ":pageinfo");
            string contentCacheKey = this.GetCacheKey(id, RequestInformation.ContentLanguage, preview, ":content");

            var cachedPageInfoItem = this[pageInfoCacheKey] as PageData;
            var cachedContentItem = this[contentCacheKey] as ContentBase;

            bool returnValue;

            if (cachedPageInfoItem == null || cachedContentItem == null)
            {
                returnValue = Service.Get(id, out pageinfo, out contentdata, preview);

                // Failed lookups and preview results are not stored, but the out values from
                // Service still go back to the caller.
                if (returnValue && !preview)
                {
                    var segmentKeys = this.CreateSegmentKeys();
                    this.CacheItem(pageInfoCacheKey, pageinfo, segmentKeys);
                    this.CacheItem(contentCacheKey, contentdata, segmentKeys);
                }
            }
            else
            {
                pageinfo = cachedPageInfoItem;
                contentdata = cachedContentItem;
                // A hit reports success without calling Service.
                returnValue = true;
			}

            return returnValue;
        }

        /// <summary>
        /// Shares the ":pageinfo" key with the two-output Get, so a page info stored by either
        /// overload serves the other.
        /// </summary>
        public bool Get(long id, out PageData pageinfo, bool preview)
        {
            string cacheKey = this.GetCacheKey(id, RequestInformation.ContentLanguage, preview, ":pageinfo");
            bool returnValue;

            var cachedItem = this[cacheKey] as PageData;

            if (cachedItem == null)
            {
                returnValue = Service.Get(id, out pageinfo, preview);

                if (returnValue && !preview)
                {
                    var segmentKeys = this.CreateSegmentKeys();
                    this.CacheItem(cacheKey, pageinfo, segmentKeys);
                }
            }
            else
            {
                pageinfo = cachedItem;
                returnValue = true;
            }

            return returnValue;
        }

        public bool Delete(PageData pageinfo)
        {
            var returnValue = Service.Delete(pageinfo);
            InvalidateCache(pageinfo);

            return returnValue;
        }

        /// <summary>
        /// Copy is only forwarded; no invalidation happens in this method.
        /// </summary>
        public bool Copy(PageData input, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData output, bool isAllowToSearch)
        {
            return Service.Copy(input, folderid, aliasname, languageid, wireframeid, metaInfoXml, summary, out output, isAllowToSearch);
        }
        #endregion

        #region CacheService overrides
        /// <summary>
        /// Both Get overloads store entries with these two segment keys.
        /// </summary>
        protected override List<string> CreateSegmentKeys()
        {
            return new List<string> { "Segment:Jallavik", "Segment:Jallavik:PageBuilder" };
        }

        #region private functions
        /// <summary>
        /// Language 0 takes the request's content language, and id 0 drops the id. Page 5 with
        /// language 0 under content language 2057 gives
        /// "...Lang:2057:PageId:5:preview=False:pageinfo".
        /// </summary>
        private string GetCacheKey(long id, int lang, bool preview = false, string info = ":pageinfo")
        {
            int language = (lang == 0) ? RequestInformation.ContentLanguage : lang;
            var recordId = (id == 0) ? string.Empty : id.ToString();

            return string.Format(KeyPrefix, language) + recordId + ":preview=" + preview + info;
        }

        private void InvalidateCache(PageData pageData)
        {
            // With the defaults, the segment name is the non-preview page-info key for this page's
            // id and language.
            var cacheKey = this.GetCacheKey(pageData.pageID, pageData.languageID);
            this.InvalidateCacheSegment(cacheKey);
        }

        /// <summary>
        /// GetCacheKey fills {0} with the language and appends the id, preview flag and suffix.
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "Segment:Jallavik:PageBuilderModel:Lang:{0}:PageId:"; }
        }
        #endregion
        #endregion
    }
}
