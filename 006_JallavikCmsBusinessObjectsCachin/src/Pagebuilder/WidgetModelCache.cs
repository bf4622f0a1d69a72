using Jallavik.Cms.Widget;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.BusinessObjects.Caching.Pagebuilder
{
    /// <summary>
    /// Caching service for the Pagebuilder WidgetModel service
    /// </summary>
    public class WidgetModelCache : CacheService<IWidgetModel>, IWidgetModel
    {
        #region CTORS

        /// <summary>
        /// Constructor
        /// </summary>
        public WidgetModelCache() { }

        /// <summary>
        /// Optional constructor; useful for setting a specific expiration time
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        public WidgetModelCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Optional constructor; useful for a progressive type of expiration
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        /// <param name="expirationType">ExpirationTime enum val; i.e. Fixed, Progressive</param>
        public WidgetModelCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region Implementation

        /// <summary>
        /// Create widget.
        /// </summary>
        /// <param name="controlUrl"></param>
        /// <param name="columnId"></param>
        /// <param name="order"></param>
        /// <param name="isMinimized"></param>
        /// <param name="widget"></param>
        /// <returns></returns>
        public bool Create(string controlUrl, long columnId, long order, bool isMinimized, out WidgetData widget)
        {
            // Nothing is cached on create. The widget enters the cache through FindByID or through
            // a FindAll for its column. The column's cached list is dropped so it is read again.
            bool created = Service.Create(controlUrl, columnId, order, isMinimized, out widget);
            InvalidateCacheSegment(GetCacheKey(0, RequestInformation.ContentLanguage, ":colId=" + columnId));
            return created;
        }

        /// <summary>
        /// Update widget.
        /// </summary>
        /// <param name="widget"></param>
        /// <param name="columnId"></param>
        /// <param name="order"></param>
        /// <param name="isMinimized"></param>
        /// <returns></returns>
        public bool Update(WidgetData widget, long columnId, long order, bool isMinimized)
        {
            // InvalidateCache reads widget.ID before the update is sent. A null widget throws
            // NullReferenceException there, and the service is never called.
            InvalidateCache(widget);
            return Service.Update(widget, columnId, order, isMinimized);
        }

        /// <summary>
        /// Finds a listing of widgets for a specified column.
        /// </summary>
        /// <param name="columnId">The column to search for associated widgets.</param>
        /// <returns>widget list data</returns>
        public WidgetData[] FindAll(long columnId)
        {
            // There is one cached list per column and content language. The id slot is 0 and the
            // column ID is in the suffix; for example, column 12 gives ":colId=12".
            string key = GetCacheKey(0, RequestInformation.ContentLanguage, ":colId=" + columnId);
            List<WidgetData> list = GetCachedGetList<WidgetData>(key);

            if (list == null)
            {
                WidgetData[] widgetDatas = Service.FindAll(columnId);

                // A null or empty result is not cached. The caller gets an empty array, and the
                // next call queries the service again.
                if (widgetDatas != null && widgetDatas.Any())
                {
                    list = widgetDatas.ToList();
                    CacheList(key, list);
                }
                else
                {
                    list = new List<WidgetData>();
                }
            }

            return list.ToArray();
        }

        /// <summary>
        /// Finds a widget from its id.
        /// </summary>
        /// <param name="id">The widget's id to search for</param>
        /// <param name="widgetList">widget object that gets set</param>
        /// <returns>true if successfully found</returns>
        public bool FindByID(long id, out WidgetData widgetList)
        {
            string cacheKey = GetCacheKey(id, RequestInformation.ContentLanguage, ":item");
            WidgetData retVal = this[cacheKey] as WidgetData;
            bool status = false;

            // If it is not in the cache then retrieve data from the service
            if (retVal == null)
            {
                // This is reached only on a miss. The service's out value is cached only when it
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
                // A cache hit reports true without calling the service.
                widgetList = retVal;
                status = true;
            }

            return status;
        }


        /// <summary>
        /// Removes a widget.
        /// </summary>
        /// <param name="widget">Widget data to remove</param>
        /// <returns>true if widget deleted</returns>
        public bool Remove(WidgetData widget)
        {
            // The entry is dropped before removal. A null widget throws here without reaching the
            // service.
            InvalidateCache(widget);
            return Service.Remove(widget);
        }

        /// <summary>
        /// Duplicate a widget.
        /// </summary>
        /// <param name="input">data to duplicate</param>
        /// <param name="containerId">Container id.</param>
        /// <param name="output">duplicated widget object</param>
        /// <returns>true if successfully duplicated</returns>
        public bool Duplicate(WidgetData input, long containerId, out WidgetData output)
        {
            output = new WidgetData();
            // The copy is created in the column containerId names, so that column's cached list
            // is dropped, as on Create.
            bool duplicated = Service.Duplicate(input, containerId, out output);
            InvalidateCacheSegment(GetCacheKey(0, RequestInformation.ContentLanguage, ":colId=" + containerId));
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
        protected override string KeyPrefix { get { return "Segment:Jallavik:WidgetModel:Lang:{0}:Id:"; } }

        #endregion

        #region Private

        private void InvalidateCache(WidgetData widgetData)
        {
            // This builds the same ":item" key as FindByID, in the request's current content
            // language.
            string cacheKey = GetCacheKey(widgetData.ID, RequestInformation.ContentLanguage, ":item");
            InvalidateCacheSegment(cacheKey);
        }

        private void CacheList(string listKey, IEnumerable<WidgetData> list)
        {
            // In preview mode neither the widgets nor the list of keys is stored.
            if (InPreviewMode)
                return;

            List<string> cacheKeys = new List<string>();

            foreach (WidgetData data in list)
            {
                string key = GetCacheKey(data.ID, RequestInformation.ContentLanguage, ":item");
                // Duplicate widget IDs map to one key. Each widget is stored once and listed once,
                // at its first position.
                bool contains = cacheKeys.Exists(x => x == key);

                if (!contains)
                {
                    cacheKeys.Add(key);

                    // A widget already cached under this key is kept rather than replaced.
                    if (this[key] == null)
                    {
                        CacheItem(key, data, CreateSegmentKeys().ToArray());
                    }
                }
            }

            // The list entry holds the item keys in service order, not the widget objects.
            CacheItem(listKey, cacheKeys.ToArray(), CreateSegmentKeys().ToArray());
        }

        #endregion
    }
}
