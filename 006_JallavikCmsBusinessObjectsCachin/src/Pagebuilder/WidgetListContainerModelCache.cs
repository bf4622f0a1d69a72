using Jallavik.Cms.Widget;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.BusinessObjects.Caching.Pagebuilder
{
    /// <summary>
    /// Caching service for the Pagebuilder WidgetListContainerModel service
    /// </summary>
    public class WidgetListContainerModelCache : CacheService<IWidgetListContainerModel>, IWidgetListContainerModel
    {
        #region CTORS

        /// <summary>
        /// Constructor
        /// </summary>
        public WidgetListContainerModelCache() { }

        /// <summary>
        /// Optional constructor; useful for setting a specific expiration time
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        public WidgetListContainerModelCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Optional constructor; useful for a progressive type of expiration
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        /// <param name="expirationType">ExpirationTime enum val; i.e. Fixed, Progressive</param>
        public WidgetListContainerModelCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region Implementation

        /// <summary>
        /// Creates a WidgetList Container.
        /// </summary>
        /// <param name="id">Name the association.</param>
        /// <param name="widgetListContainer">The resulting container.</param>
        /// <returns>True if the WidgetList was created, otherwise false.</returns>
        public bool Create(long id, out WidgetListContainerData widgetListContainer)
        {
            // Nothing is cached on create. The container enters the cache on its first FindByID or
            // FindAll.
            bool created = Service.Create(id, out widgetListContainer);
            if (created)
            {
                InvalidateFindAll();
            }
            return created;
        }

        /// <summary>
        /// Creates a WidgetList Container.
        /// </summary>
        /// <param name="anonymousId">Name the association.</param>
        /// <param name="widgetListContainer">The resulting container.</param>
        /// <returns>True if the WidgetList was created, otherwise false.</returns>
        public bool Create(Guid anonymousId, out WidgetListContainerData widgetListContainer)
        {
            bool created = Service.Create(anonymousId, out widgetListContainer);
            if (created)
            {
                InvalidateFindAll();
            }
            return created;
        }

        /// <summary>
        /// Gets a list of WidgetList containers.
        /// </summary>
        /// <returns>A list of widget containers.</returns>
        public WidgetListContainerData[] FindAll()
        {
            // There is one cached list per content language. The id 0 and the ":FindAll" suffix
            // keep it apart from the per-container ":item" keys.
            string key = GetCacheKey(0, RequestInformation.ContentLanguage, ":FindAll");

            List<WidgetListContainerData> list = GetCachedGetList<WidgetListContainerData>(key);

            if (list == null)
            {
                WidgetListContainerData[] containers = Service.FindAll();

                // A null or empty result is not cached. The caller gets an empty array, and the
                // next call asks the service again.
                if (containers != null && containers.Any())
                {
                    list = containers.ToList();
                    CacheList(key, list);
                }
                else
                {
                    list = new List<WidgetListContainerData>();
                }
            }

            // A new array is built on every call, including a cache hit. The element objects
            // themselves are not copied.
            return list.ToArray();
        }

        /// <summary>
        /// Gets a WidgetList Container.
        /// </summary>
        /// <param name="id">The id of the WidgetList container to get.</param>
        /// <param name="widgetListContainer">Resulting widget container data.</param>
        /// <returns>True if container was found, otherwise false.</returns>
        public bool FindByID(long id, out WidgetListContainerData widgetListContainer)
        {
            string cacheKey = GetCacheKey(id, RequestInformation.ContentLanguage, ":item");
            WidgetListContainerData retVal = this[cacheKey] as WidgetListContainerData;
            bool status = false;

            // If it is not in the cache then retrieve data from the service
            if (retVal == null)
            {
                // This is reached only on a miss. The out value comes from the service and is
                // cached only when the service reports success.
                status = Service.FindByID(id, out widgetListContainer);

                if (status)
                {
                    // Create an segment key list, add clear cache event
                    List<string> segmentKeys = CreateSegmentKeys();
                    CacheItem(cacheKey, widgetListContainer, segmentKeys);
                }
            }
            else
            {
                // A cache hit reports true without calling the service.
                widgetListContainer = retVal;
                status = true;
            }

            return status;
        }

        /// <summary>
        /// Removes a WidgetList container.
        /// </summary>
        /// <param name="id">The id of the container to remove.</param>
        /// <returns>True if the remove was successful, otherwise false.</returns>
        public bool Remove(long id)
        {
            // The cached entry is dropped before the service call, so it is gone even if the
            // removal fails or returns false.
            InvalidateCache(id, RequestInformation.ContentLanguage);
            return Service.Remove(id);
        }

        /// <summary>
        /// Duplicates a WidgetList container.
        /// </summary>
        /// <param name="input">Values to duplicate.</param>
        /// <param name="output">The result of the duplication process.</param>
        /// <returns>True if the duplcation succeeded, otherwise false.</returns>
        public bool Duplicate(WidgetListContainerData input, out WidgetListContainerData output)
        {
            // The copy is cached only once it is looked up; the FindAll list is dropped, as on
            // Create.
            bool duplicated = Service.Duplicate(input, out output);
            if (duplicated)
            {
                InvalidateFindAll();
            }
            return duplicated;
        }

        /// <summary>
        /// Determines if the current license enables widgets.
        /// </summary>
        /// <returns>True if widget license is enabled, otherwise false.</returns>
        public bool IsLicenseEnabled()
        {
            return Service.IsLicenseEnabled();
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
        protected override string KeyPrefix { get { return "Segment:Jallavik:WidgetContainer:Lang:{0}:Id:"; } }

        #endregion

        #region Private

        private void InvalidateCache(long id, int lang)
        {
            string cacheKey = GetCacheKey(id, lang, ":item");
            this.InvalidateCacheSegment(cacheKey);
        }

        private void InvalidateFindAll()
        {
            this.InvalidateCacheSegment(GetCacheKey(0, RequestInformation.ContentLanguage, ":FindAll"));
        }

        private void CacheList(string listKey, IEnumerable<WidgetListContainerData> list)
        {
            // In preview mode nothing is stored, neither the items nor the list of keys.
            if (InPreviewMode)
                return;

            List<string> cacheKeys = new List<string>();

            foreach (WidgetListContainerData data in list)
            {
                string key = GetCacheKey(data.ID, RequestInformation.ContentLanguage, ":item");
                // Duplicate IDs in the service result map to one key. Each item is stored once and
                // listed once, at its first position.
                bool contains = cacheKeys.Exists(x => x == key);

                if (!contains)
                {
                    cacheKeys.Add(key);

                    // An item already cached under this key is kept as is rather than replaced by
                    // the copy from the list.
                    if (this[key] == null)
                    {
                        CacheItem(key, data, CreateSegmentKeys().ToArray());
                    }
                }
            }

            // The list entry holds the item keys in service order, not the data objects.
            CacheItem(listKey, cacheKeys.ToArray(), CreateSegmentKeys().ToArray());
        }

        #endregion
    }
}
