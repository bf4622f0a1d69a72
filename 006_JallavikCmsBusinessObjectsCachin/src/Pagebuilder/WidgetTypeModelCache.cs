using Jallavik.Cms.Common;
using Jallavik.Cms.Personalization;
using Jallavik.Cms.Widget;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.BusinessObjects.Caching.Pagebuilder
{
    /// <summary>
    /// Caching service for the Pagebuilder WidgetTypeModel service
    /// </summary>
    public class WidgetTypeModelCache : CacheService<IWidgetTypeModel>, IWidgetTypeModel
    {
        #region CTORS

        /// <summary>
        /// Constructor
        /// </summary>
        public WidgetTypeModelCache() { }

        /// <summary>
        /// Optional constructor; useful for setting a specific expiration time
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        public WidgetTypeModelCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Optional constructor; useful for a progressive type of expiration
        /// </summary>
        /// <param name="cacheSeconds">seconds to expire</param>
        /// <param name="expirationType">ExpirationTime enum val; i.e. Fixed, Progressive</param>
        public WidgetTypeModelCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region Implementation

        /// <summary>
        /// Creates a widget type.
        /// </summary>
        /// <param name="title">The widget type title.</param>
        /// <param name="buttonText"></param>
        /// <param name="controlUrl"></param>
        /// <param name="settings"></param>
        /// <param name="active"></param>
        /// <param name="widgetType"></param>
        /// <returns>True if widget type created, otherwise false.</returns>
        public bool Create(string title, string buttonText, string controlUrl, string settings, bool active, out WidgetTypeData widgetType)
        {
            // Creation goes straight to the service. The new type is cached only once it is looked
            // up or listed.
            return Service.Create(title, buttonText, controlUrl, settings, active, out widgetType);
        }

        /// <summary>
        /// Creates a widget type.
        /// </summary>
        /// <param name="title">The widget type title.</param>
        /// <param name="buttonText"></param>
        /// <param name="controlUrl"></param>
        /// <param name="settings"></param>
        /// <param name="active"></param>
        /// <param name="scope"></param>
        /// <param name="widgetType"></param>
        /// <returns>True if widget type created, otherwise false.</returns>
        public bool Create(string title, string buttonText, string controlUrl, string settings, bool active, WidgetSpaceScope scope, out WidgetTypeData widgetType)
        {
            return Service.Create(title, buttonText, controlUrl, settings, active, scope, out widgetType);
        }

        /// <summary>
        /// Updates a widget type.
        /// </summary>
        /// <param name="id">The widget type to update.</param>
        /// <param name="title"></param>
        /// <param name="buttonText"></param>
        /// <param name="controlUrl"></param>
        /// <param name="settings"></param>
        /// <param name="active"></param>
        /// <returns>True if widget type updated, otherwise false.</returns>
        public bool Update(long id, string title, string buttonText, string controlUrl, string settings, bool active)
        {
            InvalidateCache(id, RequestInformation.ContentLanguage);
            return Service.Update(id, title, buttonText, controlUrl, settings, active);
        }

        /// <summary>
        /// Gets a list of widget types.
        /// </summary>
        /// <returns>An array of widget types</returns>
        public WidgetTypeData[] FindAll()
        {
            // There is one list of all widget types per content language, under id 0 with the
            // ":list" suffix.
            string key = GetCacheKey(0, RequestInformation.ContentLanguage, ":list");

            List<WidgetTypeData> list = GetCachedGetList<WidgetTypeData>(key);

            if (list == null)
            {
                WidgetTypeData[] types = Service.FindAll();

                // A null or empty result is not cached. An empty array is returned, and the next
                // call asks the service again.
                if (types != null && types.Any())
                {
                    list = types.ToList();
                    CacheList(key, list);
                }
                else
                {
                    list = new List<WidgetTypeData>();
                }
            }

            // A new array is built on every call, including a cache hit. The elements are the same
            // objects.
            return list.ToArray();
        }

        /// <summary>
        /// Gets a list of widget types.
        /// </summary>
        /// <param name="widgetSpaceID"></param>
        /// <returns>An array of widget types</returns>
        public WidgetTypeData[] FindAll(long widgetSpaceID)
        {
            // There is one cached list per widget space and content language; for example, space 5
            // gives ":sId:5".
            string key = GetCacheKey(0, RequestInformation.ContentLanguage, ":sId:" + widgetSpaceID);

            List<WidgetTypeData> list = GetCachedGetList<WidgetTypeData>(key);

            if (list == null)
            {
                WidgetTypeData[] types = Service.FindAll(widgetSpaceID);

                if (types != null && types.Any())
                {
                    list = types.ToList();
                    CacheList(key, list);
                }
                else
                {
                    list = new List<WidgetTypeData>();
                }
            }

            return list.ToArray();
        }

        /// <summary>
        /// Gets a list of widget types.
        /// </summary>
        /// <param name="scope"></param>
        /// <returns>An array of widget types</returns>
        public WidgetTypeData[] FindAll(WidgetSpaceScope scope)
        {
            // Scopes are told apart in the key only by the number GetHashCode returns for the
            // scope value.
            string key = GetCacheKey(0, RequestInformation.ContentLanguage, ":scope:" + scope.GetHashCode());

            List<WidgetTypeData> list = GetCachedGetList<WidgetTypeData>(key);

            if (list == null)
            {
                WidgetTypeData[] types = Service.FindAll(scope);

                if (types != null && types.Any())
                {
                    list = types.ToList();
                    CacheList(key, list);
                }
                else
                {
                    list = new List<WidgetTypeData>();
                }
            }

            return list.ToArray();
        }

        /// <summary>
        /// Gets a list of widget types.
        /// </summary>
        /// <param name="scope"></param>
        /// <param name="roles"></param>
        /// <returns>An array of widget types</returns>
        public WidgetTypeData[] FindAll(WidgetSpaceScope scope, EkEnumeration.CmsRoleIds[] roles)
        {
            string key = string.Empty;

            // Null roles produce exactly the key FindAll(scope) builds, so both overloads share
            // one cached list.
            if (roles != null)
            {
                // Only the presence of AuthenticatedAdmin shapes the key. Every role list without
                // it shares one entry per scope.
                bool authAdmin = false;

                //Need to figure out if Authenticated Admin is in the role list
                foreach (EkEnumeration.CmsRoleIds role in roles)
                {
                    // Order and repeats in roles make no difference. An empty array yields
                    // ":roles:False", which is not the null-roles key.
                    if (role == EkEnumeration.CmsRoleIds.AuthenticatedAdmin)
                        authAdmin = true;
                }

                // For example, roles containing AuthenticatedAdmin give
                // ":scope:<hash>:roles:True".
                key = GetCacheKey(0, RequestInformation.ContentLanguage, ":scope:" + scope.GetHashCode() + ":roles:" + authAdmin);
            }
            else
                key = GetCacheKey(0, RequestInformation.ContentLanguage, ":scope:" + scope.GetHashCode());

            // A null or empty service result below is not cached, and an empty array is returned.
            List<WidgetTypeData> list = GetCachedGetList<WidgetTypeData>(key);

            if (list == null)
            {
                WidgetTypeData[] types = roles != null ? Service.FindAll(scope, roles) : Service.FindAll(scope);

                if (types != null && types.Any())
                {
                    list = types.ToList();
                    CacheList(key, list);
                }
                else
                {
                    list = new List<WidgetTypeData>();
                }
            }

            return list.ToArray();
        }

        /// <summary>
        /// Gets a widget type.
        /// </summary>
        /// <param name="id">Widget type to return.</param>
        /// <param name="widgetType">Widget type</param>
        /// <returns>True if widget type is found.</returns>
        public bool FindByID(long id, out WidgetTypeData widgetType)
        {
            string cacheKey = GetCacheKey(id, RequestInformation.ContentLanguage, ":item");
            WidgetTypeData retVal = this[cacheKey] as WidgetTypeData;
            bool status = false;

            // If it is not in the cache then retrieve data from the service
            if (retVal == null)
            {
                // This is reached only on a miss. The widget type is cached only when the service
                // reports success.
                status = Service.FindByID(id, out widgetType);

                if (status)
                {
                    CacheItem(cacheKey, widgetType, CreateSegmentKeys());
                }
            }
            else
            {
                // A cache hit reports true without calling the service.
                widgetType = retVal;
                status = true;
            }

            return status;
        }

        /// <summary>
        /// Gets a widget type by it's associated control URL.
        /// </summary>
        /// <param name="url">The control URL to find.</param>
        /// <param name="widgetType">The resulting widget type data.</param>
        /// <returns>True if widget type is found, otherwise false.</returns>
        public bool FindByControlURL(string url, out WidgetTypeData widgetType)
        {
            // The control URL goes into the suffix with id 0, so each distinct URL string gets its
            // own entry per content language.
            string cacheKey = GetCacheKey(0, RequestInformation.ContentLanguage, ":url:" + url);
            WidgetTypeData retVal = this[cacheKey] as WidgetTypeData;
            bool status = false;

            // If it is not in the cache then retrieve data from the service
            if (retVal == null)
            {
                status = Service.FindByControlURL(url, out widgetType);

                if (status)
                {
                    // Only a successful lookup is cached. An unknown URL reaches the service on
                    // every call.
                    CacheItem(cacheKey, widgetType, CreateSegmentKeys());
                }
            }
            else
            {
                widgetType = retVal;
                status = true;
            }

            return status;
        }

        /// <summary>
        /// Removes a widget type.
        /// </summary>
        /// <param name="id">The widget type to remove.</param>
        /// <returns>True if removed, otherwise false.</returns>
        public bool Remove(long id)
        {
            // The ":item" entry is dropped before the service call, so it is gone even if the
            // removal fails or returns false.
            InvalidateCache(id, RequestInformation.ContentLanguage);
            return Service.Remove(id);
        }

        /// <summary>
        /// Adds user widgets of the controls
        /// </summary>
        /// <param name="virtualPath">The physical path of the controls</param>
        public void SyncWidgetsDirectory(string virtualPath)
        {
            Service.SyncWidgetsDirectory(virtualPath);
        }

        /// <summary>
        /// Syncs widget definitions to the PageBuilder directory.
        /// </summary>
        public void SyncWidgetsDirectory()
        {
            Service.SyncWidgetsDirectory();
        }

        /// <summary>
        /// Resets the association between Wireframes and Widgets.
        /// </summary>
        /// <param name="wireframeId">Single Wireframe being updated or -100 for all Wireframes</param>
        public void ResetWireframeWidgetAssociations(long wireframeId = -100)
        {
            // The value is passed through unchanged, including the -100 default.
            Service.ResetWireframeWidgetAssociations(wireframeId);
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
        protected override string KeyPrefix { get { return "Segment:Jallavik:WidgetTypeModel:Lang:{0}:Id:"; } }

        #endregion

        #region Private

        private void InvalidateCache(long id, int lang)
        {
            string cacheKey = GetCacheKey(id, lang, ":item");
            this.InvalidateCacheSegment(cacheKey);
        }

        private void CacheList(string listKey, IEnumerable<WidgetTypeData> list)
        {
            // In preview mode neither the widget types nor the list of keys is stored.
            if (InPreviewMode)
                return;

            List<string> cacheKeys = new List<string>();

            foreach (WidgetTypeData data in list)
            {
                string key = GetCacheKey(data.ID, RequestInformation.ContentLanguage, ":item");
                // Duplicate IDs map to one key. Each type is stored once and listed once, at its
                // first position.
                bool contains = cacheKeys.Exists(x => x == key);

                if (!contains)
                {
                    cacheKeys.Add(key);

                    // A type already cached under its ":item" key is kept rather than replaced by
                    // the copy from the list.
                    if (this[key] == null)
                    {
                        CacheItem(key, data, CreateSegmentKeys().ToArray());
                    }
                }
            }

            // The list entry holds the item keys in service order, not the WidgetTypeData objects.
            CacheItem(listKey, cacheKeys.ToArray(), CreateSegmentKeys().ToArray());
        }

        #endregion
    }
}
