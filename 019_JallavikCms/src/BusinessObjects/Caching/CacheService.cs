/*
 * Base for service wrappers that put the shared cache in front of a lazily resolved service of
 * type T. Cache keys are built from a KeyPrefix that the subclass supplies and from the request's
 * content language. Reads and writes both consult RequestInformation: in preview mode, reads
 * through the indexer or GetCachedList return null, and each CacheItem and CacheList call does
 * nothing. When CacheSeconds is set, ExpirationType Absolute gives an absolute expiry and Both
 * gives a sliding one; otherwise entries are stored without expiration. CacheServiceFactory
 * resolves T from a child dependency container loaded once in its static constructor.
 */
using Jallavik.Cms.Caching;
using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts.Core;
using Jallavik.Cms.Instrumentation;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.BusinessObjects.Caching
{
    public abstract class CacheService<T>
    {
        /// <summary>
        /// Resolved on the first use of Service and kept for the life of this instance.
        /// </summary>
        private T _service;
        private ICacheManager _cacheManager;

        /// <summary>
        /// Stays null until RequestInformation is first read or set.
        /// </summary>
        private EkRequestInformation _requestInfo = null;

        public CacheService() { }

        /// <summary>
        /// Start of every key built by the GetCacheKey methods; the (long, int, string) overload
        /// uses it as a composite format string.
        /// </summary>
        protected abstract string KeyPrefix
        {
            get;
        }

        #region constructors

        public CacheService(int cacheSeconds)
        {
            this.CacheSeconds = cacheSeconds;
        }

        public CacheService(int cacheSeconds, int expirationType)
        {
            this.CacheSeconds = cacheSeconds;
            // The int is cast to CacheExpirationType as it is. A value matching neither Absolute
            // nor Both falls into the no-expiration branch of the write methods.
            this.ExpirationType = (CacheExpirationType)expirationType;
        }

        #endregion

        protected T Service
        {
            get
            {
                // The service receives this instance's RequestInformation only when it is created.
                // RequestInformation must therefore be set before Service is first read if the
                // service is to share it.
                if (_service == null)
                {
                    _service = CacheServiceFactory.CreateType<T>();

                    if (_service is ICmsObject)
                    {
                        ((ICmsObject)this._service).RequestInformation = this.RequestInformation;
                    }
                }

                return _service;
            }
        }

        protected ICacheManager CacheManager
        {
            get
            {
                // Created on first use; one CacheManager serves all calls made by this instance.
                if (_cacheManager == null)
                {
                    _cacheManager = new CacheManager();
                }

                return _cacheManager;
            }
        }

        protected bool InPreviewMode
        {
            get
            {
                // Reads and writes the PreviewMode of the RequestInformation object itself, not a
                // copy held here.
                return RequestInformation.PreviewMode;
            }

            set
            {
                RequestInformation.PreviewMode = value;
            }
        }

        protected int ContentLanguage
        {
            get
            {
                return RequestInformation.ContentLanguage;
            }

            set
            {
                RequestInformation.ContentLanguage = value;
            }
        }

        /// <summary>
        /// Null means no expiration, whatever ExpirationType says; the parameterless constructor
        /// leaves it null.
        /// </summary>
        protected int? CacheSeconds { get; set; }

        /// <summary>
        /// Expiration for cache object - We need to support different expiration modes
        /// </summary>
        public CacheExpirationType ExpirationType { get; set; }

        #region  Cache access

        /// <summary>
        /// Get the cached object from the cache for the given key.
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        protected object this[string key]
        {
            get
            {
                // Preview requests always miss.
                if (this.InPreviewMode)
                {
                    return null;
                }

                return CacheManager[key];
            }
        }

        #endregion

        #region  Put to cache

        /// <summary>
        /// Adds the given key/item pair to the cache
        /// </summary>
        /// <param name="key"></param>
        /// <param name="item"></param>
        protected virtual void CacheItem(string key, object item)
        {
            if (this.InPreviewMode)
            {
                return;
            }

            if (item != null)
            {
                // Trace with CacheSeconds 300: Absolute stores the item until UtcNow plus 5
                // minutes, and Both stores it with a 5-minute sliding window. Any other
                // ExpirationType, or a null CacheSeconds, stores it without expiration. A null
                // item is never cached.
                if (CacheSeconds.HasValue && (this.ExpirationType == CacheExpirationType.Absolute || this.ExpirationType == CacheExpirationType.Both))
                {
                    if (this.ExpirationType == CacheExpirationType.Absolute)
                    {
                        CacheManager.Put(key, item, DateTime.UtcNow.Add(new TimeSpan(0, 0, CacheSeconds.Value)));
                    }
                    else
                    {
                        CacheManager.Put(key, item, new TimeSpan(0, 0, CacheSeconds.Value));
                    }
                }
                else
                {
                    CacheManager.Put(key, item);
                }
            }
        }

        /// <summary>
        /// Adds the given key/item pair to the cache
        /// </summary>
        /// <param name="key"></param>
        /// <param name="item"></param>
        /// <param name="dependencyKeys"></param>
        protected virtual void CacheItem(string key, object item, IEnumerable<string> dependencyKeys)
        {
            // dependencyKeys is turned into an array with ToArray, so it must not be null; the
            // keys become the entry's cache segments.
            if (this.InPreviewMode)
            {
                return;
            }

            if (item != null)
            {
                if (CacheSeconds.HasValue && (this.ExpirationType == CacheExpirationType.Absolute || this.ExpirationType == CacheExpirationType.Both))
                {
                    if (this.ExpirationType == CacheExpirationType.Absolute)
                    {
                        CacheManager.Put(key, item, DateTime.UtcNow.Add(new TimeSpan(0, 0, CacheSeconds.Value)), dependencyKeys.ToArray());
                    }
                    else
                    {
                        CacheManager.Put(key, item, new TimeSpan(0, 0, CacheSeconds.Value), dependencyKeys.ToArray());
                    }
                }
                else
                {
                    CacheManager.Put(key, item, dependencyKeys.ToArray());
                }
            }
        }

        /// <summary>
        /// Adds the given key/item pair to the cache
        /// </summary>
        /// <param name="key"></param>
        /// <param name="item"></param>
        /// <param name="dependencyKeys"></param>
        protected virtual void CacheItem(string key, object item, string[] dependencyKeys)
        {
            // A null or empty dependencyKeys array is passed on to CacheManager, which then stores
            // the item with no segments.
            if (this.InPreviewMode)
            {
                return;
            }

            if (item != null)
            {
                if (CacheSeconds.HasValue && (this.ExpirationType == CacheExpirationType.Absolute || this.ExpirationType == CacheExpirationType.Both))
                {
                    if (this.ExpirationType == CacheExpirationType.Absolute)
                    {
                        CacheManager.Put(key, item, DateTime.UtcNow.Add(new TimeSpan(0, 0, CacheSeconds.Value)), dependencyKeys);
                    }
                    else
                    {
                        CacheManager.Put(key, item, new TimeSpan(0, 0, CacheSeconds.Value), dependencyKeys);
                    }

                }
                else
                {
                    CacheManager.Put(key, item, dependencyKeys);
                }
            }
        }

        /// <summary>
        /// Items are stored with the keys from CreateSegmentKeys as their required segments, and
        /// the list key is stored with dependencyKeys. A null or empty list caches nothing, so an
        /// empty result is never cached as a list.
        /// </summary>
        protected virtual void CacheList<T0>(List<T0> list, string listKey, string keyPrefix, string[] dependencyKeys = null)
        where T0 : class, ICmsDataObject
        {
            if (this.InPreviewMode)
            {
                return;
            }

            if (list != null && list.Count > 0)
            {
                // Computed once per call and shared by every item in the list.
                var segmentKeys = CreateSegmentKeys().ToArray();

                if (CacheSeconds.HasValue && (this.ExpirationType == CacheExpirationType.Absolute || this.ExpirationType == CacheExpirationType.Both))
                {
                    if (this.ExpirationType == CacheExpirationType.Absolute)
                    {
                        CacheManager.CacheList(list, listKey, keyPrefix, DateTime.UtcNow.Add(new TimeSpan(0, 0, CacheSeconds.Value)), segmentKeys, dependencyKeys);
                    }
                    else
                    {
                        CacheManager.CacheList(list, listKey, keyPrefix, new TimeSpan(0, 0, CacheSeconds.Value), segmentKeys, dependencyKeys);
                    }
                }
                else
                {
                    CacheManager.CacheList(list, listKey, keyPrefix, segmentKeys, dependencyKeys);
                }
            }
        }

        /// <summary>
        /// Uses the descriptor's own segment keys and does not consult CreateSegmentKeys. The typed
        /// null on the no-expiration path picks the TimeSpan? overload of CacheManager.CacheList.
        /// </summary>
        protected virtual void CacheList<T0>(CacheListDescriptor<T0> descriptor)
       where T0 : class, ICmsDataObject
        {
            if (this.InPreviewMode)
            {
                return;
            }

            if (descriptor.Items != null && descriptor.Items.Count > 0)
            {
                if (CacheSeconds.HasValue && (this.ExpirationType == CacheExpirationType.Absolute || this.ExpirationType == CacheExpirationType.Both))
                {
                    if (this.ExpirationType == CacheExpirationType.Absolute)
                    {
                        CacheManager.CacheList(descriptor, DateTime.UtcNow.Add(new TimeSpan(0, 0, CacheSeconds.Value)));
                    }
                    else
                    {
                        CacheManager.CacheList(descriptor, new TimeSpan(0, 0, CacheSeconds.Value));
                    }
                }
                else
                {
                    CacheManager.CacheList(descriptor, (TimeSpan?)null);
                }
            }
        }

        #endregion

        /// <summary>
        /// Subclasses may override this; the default attaches one fixed segment to each item cached
        /// by CacheList.
        /// </summary>
        protected virtual List<string> CreateSegmentKeys() 
        {
            return new List<string>() { "Segment:Jallavik" };
        }

        #region  Get from cache

        /// <summary>
        /// Preview mode returns null, the same result as a cache miss.
        /// </summary>
        protected List<T0> GetCachedList<T0>(string listKey)
        where T0 : class, ICmsDataObject
        {
            if (this.InPreviewMode)
            {
                return null;
            }

            return CacheManager.GetCachedList<T0>(listKey);
        }

        /// <summary>
        /// Resolves both the key list and each item through this class's indexer, so in preview
        /// mode the first lookup already yields null. The indexer clones each value, but the
        /// assembled list is not cloned again. Any missing item makes the whole result null.
        /// </summary>
        protected List<T0> GetCachedGetList<T0>(string listKey)
        {
            List<T0> list = null;

            var itemKeys = this[listKey] as IEnumerable<string>;

            if (itemKeys != null)
            {
                list = new List<T0>();

                foreach (var key in itemKeys)
                {
                    var item = (T0)this[key];

                    if (item == null)
                    {
                        return null;
                    }

                    list.Add(item);
                }
            }

            return list;
        }

        protected List<T0> GetCachedList<T0>(string listKey, string prefix)
        where T0 : class, ICmsDataObject
        {
            if (this.InPreviewMode)
            {
                return null;
            }

            return CacheManager.GetCachedList<T0>(listKey, prefix);
        }

        /// <summary>
        /// Reads through CacheManager.Get, which clones, but without the preview check used by the
        /// indexer; a stored value that is not PagingInfo gives null.
        /// </summary>
        protected PagingInfo GetCachedPagingInfo(string key)
        {
            return CacheManager.Get(key) as PagingInfo;
        }

        #endregion

        /// <summary>
        /// Invokes the given function with the given parameters and returns its result, which could be used as a cache key.
        /// </summary>
        /// <typeparam name="T1">t1Param type</typeparam>
        /// <typeparam name="T2">t2Param type</typeparam>
        /// <typeparam name="T3">t3Param type</typeparam>
        /// <typeparam name="TResult">return type of the function</typeparam>
        /// <param name="function">function to invoke</param>
        /// <param name="t1Param">first param of the function</param>
        /// <param name="t2Param">second param of the function</param>
        /// <param name="t3Param">third param of the function</param>
        /// <returns>the result of the function</returns>
        protected virtual TResult GetCacheKey<T1, T2, T3, TResult>(Func<T1, T2, T3, TResult> function, T1 t1Param, T2 t2Param, T3 t3Param)
            where T1 : class, ICmsDataObject
        {
            return function(t1Param, t2Param, t3Param);
        }

        /// <summary>
        /// Example: KeyPrefix "Pfx", ContentLanguage 1033 and id 42 give "Pfx:lang:1033:id:42".
        /// </summary>
        protected virtual string GetCacheKey(long id)
        {
            string languageId = ":lang:" + ContentLanguage + ":id:";
            return KeyPrefix + languageId + id;
        }


        /// <summary>
        /// With secondId 7, the same inputs give "Pfx:lang:1033:id:42:sid:7".
        /// </summary>
        protected string GetCacheKey(long id, long secondId)
        {
            string languageId = ":lang:" + ContentLanguage + ":id:";
            return KeyPrefix + languageId + id + ":sid:" + secondId;
        }


        /// <summary>
        /// A lang of 0 means the request's ContentLanguage, and an id of 0 adds nothing. Example:
        /// KeyPrefix "Pfx:{0}:", lang 0, ContentLanguage 1033 and id 42 give "Pfx:1033:42:item". A
        /// prefix without {0} leaves the language out of the key.
        /// </summary>
        protected string GetCacheKey(long id, int lang, string info = ":item")
        {
            int languageId = lang == 0 ? ContentLanguage : lang;
            string definedId = id == 0 ? string.Empty : id.ToString();
            
            return String.Format(KeyPrefix, languageId) + definedId + info;
        }

        /// <summary>
        /// The criteria key follows the language with no separator, for example "Pfx:lang:1033"
        /// plus the output of ToCacheKey.
        /// </summary>
        protected virtual string GetCacheKey<T0>(Criteria<T0> criteria)
        {
            string languageId = ":lang:" + ContentLanguage;
            return KeyPrefix + languageId + criteria.ToCacheKey();
        }

        /// <summary>
        /// The totalRecords suffix keeps the paging count entry apart from the list entry built
        /// from the same criteria.
        /// </summary>
        protected string GetPagingInfoTotalRecordsCacheKey<T0>(Criteria<T0> criteria)
        {
            string languageId = ":lang:" + ContentLanguage;
            return KeyPrefix + languageId + criteria.ToCacheKey() + "totalRecords";
        }


        /// <summary>
        /// secondaryKey is placed between colons ahead of the criteria key, for example
        /// "Pfx:lang:1033:recent:" plus the output of ToCacheKey.
        /// </summary>
        protected virtual string GetCacheKey<T0>(Criteria<T0> criteria, string secondaryKey)
        {
            string languageId = ":lang:" + ContentLanguage;
            return KeyPrefix + languageId + ":" + secondaryKey + ":" + criteria.ToCacheKey();
        }

        protected string GetPagingInfoTotalRecordsCacheKey<T0>(Criteria<T0> criteria, string secondaryKey)
        {
            string languageId = ":lang:" + ContentLanguage;
            return KeyPrefix + languageId + ":" + secondaryKey + ":" + criteria.ToCacheKey() + "totalRecords";
        }

        /// <summary>
        /// Removes the segment entry directly through CacheManager, with no preview check.
        /// </summary>
        protected virtual void InvalidateCacheSegment(string key)
        {
            CacheManager.Remove(key);
        }

        public virtual EkRequestInformation RequestInformation
        {
            // Fetched from the request-info provider on first read and then kept; the setter
            // replaces it for everything that reads it later.
            get { return _requestInfo ?? (_requestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
            set { _requestInfo = value; }
        }
    }

    /// <summary>
    /// The static constructor loads the child container once, and every CreateType call resolves
    /// from that same container. The container's registrations decide whether each call returns a
    /// new or a shared instance.
    /// </summary>
    internal class CacheServiceFactory
    {
        private static DependencyContainer _container;

        static CacheServiceFactory()
        {
            _container = DependencyContainer.LoadChildContainer();
        }

        public static T CreateType<T>()
        {
            return _container.Get<T>();
        }
    }
}
