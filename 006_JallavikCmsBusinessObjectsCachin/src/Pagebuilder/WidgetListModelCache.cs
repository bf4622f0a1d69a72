using Jallavik.Cms.Widget;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.BusinessObjects.Caching.Pagebuilder
{
    /// <summary>
    /// Caching service for the Pagebuilder WidgetListModel service
    /// </summary>
    public class WidgetListModelCache : CacheService<IWidgetListModel>, IWidgetListModel
    {
        #region CTORS

        /// <summary>
        /// Constructor
        /// </summary>
        public WidgetListModelCache() { }

        /// <summary>
        /// Optional constructor; useful for setting a specific expiration time
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        public WidgetListModelCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Optional constructor; useful for a progressive type of expiration
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        /// <param name="expirationType">ExpirationTime enum val; i.e. Fixed, Progressive</param>
        public WidgetListModelCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region Implementation

        /// <summary>
        /// Creates a WidgetList.
        /// </summary>
        /// <param name="containerId">Containter id.</param>
        /// <param name="widgetList">WidgetList created.</param>
        /// <returns>True if widget list created, otherwise false.</returns>
        public bool Create(long containerId, out WidgetListData widgetList)
        {
            // Nothing is cached on create. The new list enters the cache on its first FindByID or
            // FindAll.
            bool created = Service.Create(containerId, out widgetList);
            if (created)
                InvalidateListCache(containerId);
            return created;
        }

        /// <summary>
        /// Update a WidgetList.
        /// </summary>
        /// <param name="id">WidgetList id.</param>
        /// <param name="containerId">WidgetList container id.</param>
        /// <returns>True if widget list updated, otherwise false.</returns>
        public bool Update(long id, long containerId)
        {
            // Invalidation happens before Service.Update, so the ":item" entry is gone even if the
            // update fails or returns false.
            InvalidateCache(id, RequestInformation.ContentLanguage);
            return Service.Update(id, containerId);
        }

        /// <summary>
        /// Gets a list of WidgetList's.
        /// </summary>
        /// <param name="containerId">The WidgetList container.</param>
        /// <returns>A list of WidgetLists.</returns>
        public WidgetListData[] FindAll(long containerId)
        {
            // There is one cached list per container and content language. The id slot is 0 and
            // the container ID sits in the suffix; for example, container 7 gives ":conId=7".
            string key = GetCacheKey(0, RequestInformation.ContentLanguage, ":conId=" + containerId);
            List<WidgetListData> list = GetCachedGetList<WidgetListData>(key);

            if (list == null)
            {
                WidgetListData[] lists = Service.FindAll(containerId);

                // A null or empty result is not cached. An empty array is returned, and the next
                // call goes to the service again.
                if (lists != null && lists.Any())
                {
                    list = lists.ToList();
                    CacheList(key, list);
                }
                else
                {
                    list = new List<WidgetListData>();
                }
            }

            return list.ToArray();
        }

        /// <summary>
        /// Gets a WidgetList.
        /// </summary>
        /// <param name="id">The id of the WidgetList to get.</param>
        /// <param name="widgetList">Resulting WidgetList data.</param>
        /// <returns>True if was found, otherwise false.</returns>
        public bool FindByID(long id, out WidgetListData widgetList)
        {
            string cacheKey = GetCacheKey(id, RequestInformation.ContentLanguage, ":item");
            WidgetListData retVal = this[cacheKey] as WidgetListData;
            bool status = false;

            // If it is not in the cache then retrieve data from the service
            if (retVal == null)
            {
                // This is reached only on a miss. The out value is cached only when the service
                // reports success.
                status = Service.FindByID(id, out widgetList);

                if (status)
                {
                    // Create an segment key list, add clear cache event
                    List<string> segmentKeys = CreateSegmentKeys();
                    CacheItem(cacheKey, widgetList, segmentKeys);
                }
            }
            else
            {
                // A cache hit reports true and skips the service entirely.
                widgetList = retVal;
                status = true;
            }

            return status;
        }

        /// <summary>
        /// Removes a WidgetList.
        /// </summary>
        /// <param name="id">The id of the WidgetList to remove.</param>
        /// <returns>True if the remove was successful, otherwise false.</returns>
        public bool Remove(long id)
        {
            // The entry is dropped before the service call, so it is gone whether or not the
            // removal succeeds.
            InvalidateCache(id, RequestInformation.ContentLanguage);
            return Service.Remove(id);
        }

        /// <summary>
        /// Duplicates a WidgetList.
        /// </summary>
        /// <param name="input">Data to duplicate.</param>
        /// <param name="containerId">Container id.</param>
        /// <param name="output">The result of the duplication process.</param>
        /// <returns>True if the duplcation succeeded, otherwise false.</returns>
        public bool Duplicate(WidgetListData input, long containerId, out WidgetListData output)
        {
            output = new WidgetListData();
            bool duplicated = Service.Duplicate(input, containerId, out output);
            if (duplicated)
                InvalidateListCache(containerId);
            return duplicated;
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
        protected override string KeyPrefix { get { return "Segment:Jallavik:WidgetListModel:Lang:{0}:Id:"; } }

        #endregion

        #region Private

        private void InvalidateCache(long id, int lang)
        {
            string cacheKey = GetCacheKey(id, lang, ":item");
            this.InvalidateCacheSegment(cacheKey);
        }

        private void InvalidateListCache(long containerId)
        {
            string listKey = GetCacheKey(0, RequestInformation.ContentLanguage, ":conId=" + containerId);
            this.InvalidateCacheSegment(listKey);
        }

        private void CacheList(string listKey, IEnumerable<WidgetListData> list)
        {
            // In preview mode neither the items nor the list of keys is stored.
            if (InPreviewMode)
                return;

            List<string> cacheKeys = new List<string>();

            foreach (WidgetListData data in list)
            {
                string key = GetCacheKey(data.ID, RequestInformation.ContentLanguage, ":item");
                // Repeated IDs collapse to one key. The item is stored once and appears once in
                // the list, at its first position.
                bool contains = cacheKeys.Exists(x => x == key);

                if (!contains)
                {
                    cacheKeys.Add(key);

                    // An existing cached item is left untouched instead of being overwritten with
                    // the copy from the list.
                    if (this[key] == null)
                    {
                        CacheItem(key, data, CreateSegmentKeys().ToArray());
                    }
                }
            }

            // The list entry stores the item keys in service order, not the WidgetListData
            // objects.
            CacheItem(listKey, cacheKeys.ToArray(), CreateSegmentKeys().ToArray());
        }

        #endregion
    }
}
