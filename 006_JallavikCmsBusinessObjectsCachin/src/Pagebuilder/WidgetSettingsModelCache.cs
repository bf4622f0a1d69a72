using Jallavik.Cms.Widget;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.BusinessObjects.Caching.Pagebuilder
{
    /// <summary>
    /// Caching service for the Pagebuilder WidgetSettingsModel service
    /// </summary>
    public class WidgetSettingsModelCache : CacheService<IWidgetSettingsModel>, IWidgetSettingsModel
    {
        #region CTORS

        /// <summary>
        /// Constructor
        /// </summary>
        public WidgetSettingsModelCache() { }

        /// <summary>
        /// Optional constructor; useful for setting a specific expiration time
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        public WidgetSettingsModelCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Optional constructor; useful for a progressive type of expiration
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        /// <param name="expirationType">ExpirationTime enum val; i.e. Fixed, Progressive</param>
        public WidgetSettingsModelCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion Constructor

        #region method Set

        /// <summary>
        /// Sets a value for a widget.
        /// </summary>
        /// <param name="widgetId">The widget to associate the setting without.</param>
        /// <param name="key">The setting key name.</param>
        /// <param name="value">The setting value.</param>
        public void Set(long widgetId, string key, string value)
        {
            // The entry is dropped before the new value is written. The key is built from the
            // widget ID, the setting name and the current content language, exactly as Get builds
            // it.
            InvalidateCache(widgetId, key);
            Service.Set(widgetId, key, value);
        }

        #endregion Set
        #region method Get

        /// <summary>
        /// Gets a value for a widget.
        /// </summary>
        /// <param name="widgetId">The widget to find with.</param>
        /// <param name="key">The setting key name to find.</param>
        /// <param name="value">The resulting value.</param>
        /// <returns>True if found, otherwise false. If false value will contain an empty string.</returns>
        public bool Get(long widgetId, string key, out string value)
        {
            // The setting name fills the {1} slot of KeyPrefix and ":item" is appended. For
            // example, widget 42, setting "color" and language 1033 give
            // "Segment:Jallavik:WidgetSettingsModel:Lang:1033:key:color:Id:42:item".
            string cacheKey = GetCacheKey(widgetId, key);
            string retVal = this[cacheKey] as string;
            bool status = false;

            // If it is not in the cache then retrieve data from the service
            if (StringExtensions.IsValueNullOrEmpty(retVal))
            {
                // This is also reached when the cached value is an empty string. A setting whose
                // value is empty is therefore fetched from the service on every call.
                status = Service.Get(widgetId, key, out value);

                if (status)
                {
                    // Create an segment key list, add clear cache event
                    List<string> segmentKeys = CreateSegmentKeys();
                    CacheItem(cacheKey, value, segmentKeys);
                }
            }
            else
            {
                // A cache hit reports true without calling the service.
                value = retVal;
                status = true;
            }

            return status;
        }
        #endregion Get

        #region method FindAll

        /// <summary>
        /// Gets a listing of settings for a widget.
        /// </summary>
        /// <param name="widgetId">Widget to search for.</param>
        /// <returns>A dictionary using setting key name with setting value.</returns>
        public Dictionary<string, string> FindAll(long widgetId)
        {
            // The setting name slot is left empty and ":list" or ":listValue" replaces ":item".
            // For example, widget 42 in language 1033 gives
            // "Segment:Jallavik:WidgetSettingsModel:Lang:1033:key::Id:42:list".
            string listKey = GetCacheKey(widgetId, RequestInformation.ContentLanguage, "", ":list");
            string listValue= GetCacheKey(widgetId, RequestInformation.ContentLanguage, "", ":listValue");
            string key = this[listKey] as string;
            string value= this[listValue] as string;
            var list = new Dictionary<string, string>();

            // Both entries must be present and non-empty for a hit. Either one missing sends the
            // call to the service.
            if (string.IsNullOrEmpty(key) || string.IsNullOrEmpty(value))
            {
                Dictionary<string, string> dictionary = Service.FindAll(widgetId);

                if (dictionary != null && dictionary.Any())
                {
                    list = new Dictionary<string, string>(dictionary);
                    // The two entries hold one setting, so only a widget with a single setting is
                    // cached.
                    if (dictionary.Count == 1)
                    {
                        var item = dictionary.First();
                        var segmentKeys = CreateSegmentKeys();
                        CacheItem(listKey, item.Key, segmentKeys);
                        CacheItem(listValue, item.Value, segmentKeys);
                    }
                }
            }
            else
            {
                list.Add(key, value);
            }

            return list;
        }

        #endregion method FindAll

        #region Members

        /// <summary>
        /// Required for BaseCacheService.
        /// </summary>
        /// <returns>List of strings representing segment cache keys</returns>
        protected override List<string> CreateSegmentKeys() { return new List<string> { "Segment:Jallavik", "Segment:Jallavik:PageBuilder" }; }

        /// <summary>
        /// Required for BaseCacheService.
        /// </summary>
        protected override string KeyPrefix { get { return "Segment:Jallavik:WidgetSettingsModel:Lang:{0}:key:{1}:Id:"; } }

        #endregion Members

        #region method Private

        /// <summary>
        /// Constructs all caching keys here.
        /// </summary>
        /// <param name="id">lid or 0</param>
        /// <param name="lang">language-id</param>
        /// <param name="key">settings key name</param>
        /// <param name="info">extra info</param>
        /// <returns></returns>
        private string GetCacheKey(long id, int lang, string key , string info = ":item")
        {
            // A lang of 0 falls back to the current content language. An id of 0 leaves the id
            // slot blank; for example, setting "color" gives "...:key:color:Id::item".
            int language = (lang == 0) ? RequestInformation.ContentLanguage : lang;
            string ids = (id == 0) ? string.Empty : id.ToString(); //ContentId or blank
            // KeyPrefix takes two placeholders, {0} for the language and {1} for the setting name.
            string s = string.Format(KeyPrefix, language, key);
            return s + ids + info;
        }

        /// <summary>
        /// Overloaded GetCacheKey utilizing RequestInformation.ContentLanguage.
        /// </summary>
        /// <param name="id">lid or 0</param>
        /// <param name="key">settings key name</param>
        /// <returns></returns>
        private string GetCacheKey(long id, string key)
        {
            // The default ":item" suffix applies here, so Get, Set and InvalidateCache all resolve
            // to the same key.
            return GetCacheKey(id, RequestInformation.ContentLanguage, key);
        }

        private void InvalidateCache(long id, string key)
        {
            string cacheKey = GetCacheKey(id, RequestInformation.ContentLanguage, key);
            this.InvalidateCacheSegment(cacheKey);
        }

        #endregion method Private
    }
}
