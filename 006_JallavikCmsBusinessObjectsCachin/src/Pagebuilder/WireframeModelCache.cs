namespace Jallavik.Cms.BusinessObjects.Caching.Pagebuilder
{
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.Widget;
    using Data = Jallavik.Cms.PageBuilder.WireframeData;

    /// <summary>
    /// A cache for wireframes.
    /// </summary>
    public class WireframeModelCache : CacheService<Common.IWireframeModel>, Common.IWireframeModel
    {
        /// <summary>
        /// Initializes a new instance of the WireframeModelCache class.
        /// </summary>
        public WireframeModelCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the WireframeModelCache class.
        /// </summary>
        /// <param name="cacheSeconds">Cache expire time in seconds</param>
        public WireframeModelCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the WireframeModelCache class.
        /// </summary>
        /// <param name="cacheSeconds">Cache expire time in seconds.</param>
        /// <param name="expirationType">The expiration strategy.</param>
        public WireframeModelCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        /// <summary>
        /// Gets the key prefix for the Wireframe Model Cache.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                // This prefix starts with "Segment:Jallavik", the same root as the first segment
                // key in CreateSegmentKeys.
                return "Segment:Jallavik:WireframeModel:Lang:{0}:Id:";
            }
        }

        #region IWireframeModel Members

        /// <summary>
        /// Creates a new WireframeData object.
        /// </summary>
        /// <param name="path">Path to thumbnail folders.</param> 
        /// <param name="thumbnailfile">Thumbnail filename.</param>
        /// <param name="description">Description</param>
        /// <param name="masterlayoutid">Master layout id.</param>
        /// <returns>A WireframeData with the saved wireframeId and templateId</returns>
        public Data Create(string path, string thumbnailfile, string description, long masterlayoutid)
        {
            // Create overloads clear the page builder segment and write nothing to the cache. A
            // new wireframe is cached the first time it is looked up.
            this.InvalidateCacheSegment("Segment:Jallavik:PageBuilder");
            return this.Service.Create(path, thumbnailfile, description, masterlayoutid);
        }

        /// <summary>
        /// Creates a new WireframeData object.
        /// </summary>
        /// <param name="path">Path to thumbnail folders.</param> 
        /// <param name="thumbnailfile">Thumbnail filename.</param>
        /// <param name="description">Description</param>
        /// <returns>A WireframeData with the saved wireframeId and templateId</returns>
        public Data Create(string path, string thumbnailfile, string description)
        {
            this.InvalidateCacheSegment("Segment:Jallavik:PageBuilder");
            return this.Service.Create(path, thumbnailfile, description);
        }

        /// <summary>
        /// Creates a new WireframeData object.
        /// </summary>
        /// <param name="path">Path to thumbnail folders.</param> 
        /// <param name="templateId">Existing Template Id.</param>
        /// <param name="thumbnailfile">Thumbnail filename.</param>
        /// <param name="description">Description</param>
        /// <returns>A WireframeData with the saved wireframeId and templateId</returns>
        public Data Create(string path, long templateId, string thumbnailfile, string description)
        {
            this.InvalidateCacheSegment("Segment:Jallavik:PageBuilder");
            return this.Service.Create(path, templateId, thumbnailfile, description);
        }

        /// <summary>
        /// Creates a new WireframeData object.
        /// </summary>
        /// <param name="path">Path to thumbnail folders.</param> 
        /// <param name="thumbnailfile">Thumbnail filename.</param>
        /// <param name="description">Description</param>
        /// <param name="templatename">Template name.</param>
        /// <returns>A WireframeData with the saved wireframeId and templateId</returns>
        public Data Create(string path, string thumbnailfile, string description, string templatename)
        {
            this.InvalidateCacheSegment("Segment:Jallavik:PageBuilder");
            return this.Service.Create(path, thumbnailfile, description, templatename);
        }

        /// <summary>
        /// Creates a new WireframeData object.
        /// </summary>
        /// <param name="path">Path to thumbnail folders.</param> 
        /// <param name="templateId">Existing Template Id.</param>
        /// <param name="thumbnailfile">Thumbnail filename.</param>
        /// <param name="description">Description</param>
        /// <param name="templatename">Template name.</param>
        /// <returns>A WireframeData with the saved wireframeId and templateId</returns>
        public Data Create(string path, long templateId, string thumbnailfile, string description, string templatename)
        {
            this.InvalidateCacheSegment("Segment:Jallavik:PageBuilder");
            return this.Service.Create(path, templateId, thumbnailfile, description, templatename);
        }

        /// <summary>
        /// Updates an existing wireframe
        /// </summary>
        /// <param name="wireframe">The wireframe to update</param>
        public void Update(Data wireframe)
        {
            // The ":item" entry is cleared before the service call, so it is already gone even if
            // the update throws. The page builder segment is cleared too, so page-id, template-id
            // and list entries are dropped for every language.
            this.InvalidateCacheSegment(
                this.GetCacheKey(wireframe.ID, RequestInformation.ContentLanguage, ":item"));
            this.InvalidateCacheSegment("Segment:Jallavik:PageBuilder");
            this.Service.Update(wireframe);
        }

        /// <summary>
        /// Removes an existing WireframeModel
        /// </summary>
        /// <param name="id">The Wireframe Id to remove</param>
        /// <returns>True or False, depending on if the remove was successful.</returns>
        public bool Remove(long id)
        {
            // The cached item is dropped before the remove is tried, so it is gone whether the
            // service returns true or false.
            this.InvalidateCacheSegment(
                this.GetCacheKey(id, RequestInformation.ContentLanguage, ":item"));
            this.InvalidateCacheSegment("Segment:Jallavik:PageBuilder");
            return this.Service.Remove(id);
        }

        /// <summary>
        /// Gets a WireframeModel by Id
        /// </summary>
        /// <param name="id">The Wireframe Id to select</param>
        /// <returns>A WireframeData object</returns>
        public Data FindByID(long id)
        {
            // The key joins the id, the request's content language and ":item", so one wireframe
            // can be cached once per language.
            string key = this.GetCacheKey(id, RequestInformation.ContentLanguage, ":item");

            // "as" gives null both when nothing is cached and when the entry is of another type.
            // Either way the lookup falls through to the service.
            Data found = this[key] as Data;

            if (found == null)
            {
                found = this.Service.FindByID(id);
                // A null result is not cached, so asking for an id that does not exist goes to the
                // service on every call.
                if (found != null)
                {
                    this.CacheItem(key, found, this.CreateSegmentKeys());
                }
            }

            return found;
        }

        /// <summary>
        /// Method to Retrieve a Wireframe based on Page Id
        /// </summary>
        /// <param name="pageId">Page Id</param>
        /// <returns>A WireframeData object</returns>
        public Data FindByPageID(long pageId)
        {
            // The ":pageId" suffix keeps page-id keys apart from ":item" keys that happen to carry
            // the same number.
            string key = this.GetCacheKey(pageId, RequestInformation.ContentLanguage, ":pageId");

            Data found = this[key] as Data;

            if (found == null)
            {
                found = this.Service.FindByPageID(pageId);
                if (found != null)
                {
                    this.CacheItem(key, found, this.CreateSegmentKeys());
                }
            }

            return found;
        }

        /// <summary>
        /// Method to Retrieve a Wireframe based on Template Id
        /// </summary>
        /// <param name="templateId">Template Id</param>
        /// <returns>A WireframeData object</returns>
        public Data FindByTemplateID(long templateId)
        {
            // The ":tempId" suffix keeps template-id keys apart from wireframe-id and page-id keys
            // with the same number.
            string key = this.GetCacheKey(templateId, RequestInformation.ContentLanguage, ":tempId");

            Data found = this[key] as Data;

            if (found == null)
            {
                found = this.Service.FindByTemplateID(templateId);
                if (found != null)
                {
                    this.CacheItem(key, found, this.CreateSegmentKeys());
                }
            }

            return found;
        }

        /// <summary>
        /// Finds all Wireframe Models
        /// </summary>
        /// <returns>An array of WireframeData objects</returns>
        public Data[] FindAll()
        {
            // Id 0 with ":list" names the whole set, so there is one cached list per content
            // language.
            string key = this.GetCacheKey(0, RequestInformation.ContentLanguage, ":list");
            // A null return means the list is not cached.
            List<Data> found = this.GetCachedGetList<Data>(key);

            if (found == null)
            {
                var wList = this.Service.FindAll();

                // A null or empty result is not cached, so an empty set is fetched again on every
                // call. Callers get an empty array, never null.
                if (wList != null && wList.Any())
                {
                    found = wList.ToList();
                    this.CacheList(key, found);
                }
                else
                {
                    found = new List<Data>();
                }
            }

            // ToArray builds a new array on each call, so callers cannot resize the cached list.
            return found.ToArray();
        }

        /// <summary>
        /// Finds all WireframeModels by FolderId
        /// </summary>
        /// <param name="folderId">The FolderId to search for.</param>
        /// <returns>An array of WireframeData objects.</returns>
        public Data[] FindByFolderID(long folderId)
        {
            // The folder id goes into the suffix with id 0. For example, folder 12 gives a key
            // ending in ":fId:12".
            string key = this.GetCacheKey(0, RequestInformation.ContentLanguage, ":fId:" + folderId);
            List<Data> cachedFound = this.GetCachedGetList<Data>(key);

            if (cachedFound == null)
            {
                var wList = this.Service.FindByFolderID(folderId);

                if (wList != null && wList.Any())
                {
                    cachedFound = wList.ToList();
                    this.CacheList(key, cachedFound);
                }
                else
                {
                    cachedFound = new List<Data>();
                }
            }

            return cachedFound.ToArray();
        }

        /// <summary>
        /// Associates a WidgetType with a wireframe
        /// </summary>
        /// <param name="wireframeId">The wireframe Id</param>
        /// <param name="widgetTypeId">The widget type id.</param>
        public void AddWidgetTypeAssociation(long wireframeId, long widgetTypeId)
        {
            string key = this.GetCacheKey(0, RequestInformation.ContentLanguage, ":wirefId:" + wireframeId);
            this.InvalidateCacheSegment(key);
            this.Service.AddWidgetTypeAssociation(wireframeId, widgetTypeId);
        }

        /// <summary>
        /// Removes the widget type association
        /// </summary>
        /// <param name="wireframeId">The wireframe Id</param>
        /// <param name="widgetTypeId">The widget type id</param>
        public void RemoveWidgetTypeAssociation(long wireframeId, long widgetTypeId)
        {
            // This is the same key that GetAssociatedWidgetTypes reads. The cached list for this
            // wireframe in the current language is dropped before the service changes it.
            string key = this.GetCacheKey(0, RequestInformation.ContentLanguage, ":wirefId:" + wireframeId);
            this.InvalidateCacheSegment(key);

            this.Service.RemoveWidgetTypeAssociation(wireframeId, widgetTypeId);
        }

        /// <summary>
        /// Removes ALL widget type associations.
        /// </summary>
        /// <param name="wireframeId">The wireframe Id</param>
        public void RemoveAllWidgetTypeAssociations(long wireframeId)
        {
            string key = this.GetCacheKey(0, RequestInformation.ContentLanguage, ":wirefId:" + wireframeId);

            // The cached association list is cleared before the service call, as in
            // RemoveWidgetTypeAssociation.
            this.InvalidateCacheSegment(key);
            this.Service.RemoveAllWidgetTypeAssociations(wireframeId);
        }

        /// <summary>
        /// Gets ALL associated widget types for a particular wireframeId
        /// </summary>
        /// <param name="wireframeId">The wireframe Id</param>
        /// <returns>An array of WidgetTypeData objects.</returns>
        public WidgetTypeData[] GetAssociatedWidgetTypes(long wireframeId)
        {
            // The key must stay identical to the one built in the add and remove methods, or they
            // no longer clear this list.
            string key = this.GetCacheKey(0, RequestInformation.ContentLanguage, ":wirefId:" + wireframeId);
            List<WidgetTypeData> cachedFound = this.GetCachedGetList<WidgetTypeData>(key);

            if (cachedFound == null)
            {
                var wList = this.Service.GetAssociatedWidgetTypes(wireframeId);

                // Empty results are not cached, so a wireframe with no associations asks the
                // service on each call.
                if (wList != null && wList.Any())
                {
                    cachedFound = wList.ToList();
                    this.CacheList(key, cachedFound);
                }
                else
                {
                    cachedFound = new List<WidgetTypeData>();
                }
            }

            return cachedFound.ToArray();
        }

        /// <summary>
        /// This method is used to create a new set of segment keys.
        /// </summary>
        /// <returns>A list of strings.</returns>
        protected override List<string> CreateSegmentKeys()
        {
            // These segment keys are passed with every entry this class caches. A new list is
            // built on each call, so callers can change the list they get back.
            List<string> list = new List<string>()
            {
                "Segment:Jallavik",
                "Segment:Jallavik:PageBuilder",
            };

            return list;
        }

        #endregion

        /// <summary>
        /// Invalidates the cache.
        /// </summary>
        /// <param name="id">The id of the wireframe to clear.</param>
        /// <param name="lang">Language ID</param>
        private void InvalidateCache(long id, int lang)
        {
            // The language is passed in rather than read from the request, so an item can be
            // cleared for a language other than the current one.
            string temp = this.GetCacheKey(id, lang, ":item");
            this.InvalidateCacheSegment(temp);
        }

        /// <summary>
        /// Caches a list of WireframeData objects.
        /// </summary>
        /// <param name="listKey">Cache list key.</param>
        /// <param name="list">An IEnumerable list of WireframeData objects.</param>
        private void CacheList(string listKey, IEnumerable<Data> list)
        {
            // In preview mode neither the list nor its items are written, so preview reads always
            // reach the service.
            if (this.InPreviewMode)
            {
                return;
            }

            // The list entry stores item keys, not items; each item is stored under its own
            // ":item" key.
            List<string> itemKeys = new List<string>();

            foreach (Data item in list)
            {
                string itemKey = this.GetCacheKey(item.ID, RequestInformation.ContentLanguage, ":item");
                ////Only cache the ones that haven't been cached yet
                bool foundKey = itemKeys.Exists(x => x == itemKey);
                // Duplicate ids give one key. For example, ids 5, 7, 5 store two item keys, in
                // first-seen order.
                if (!foundKey)
                {
                    itemKeys.Add(itemKey);

                    // An item that is already cached is kept and not replaced with the list's
                    // copy.
                    if (this[itemKey] == null)
                    {
                        this.CacheItem(itemKey, item, this.CreateSegmentKeys().ToArray());
                    }
                }
            }

            // The list entry is written last, after every item it names has been checked or
            // cached.
            this.CacheItem(listKey, itemKeys.ToArray(), this.CreateSegmentKeys().ToArray());
        }

        /// <summary>
        /// Caches an IEnumerable list of WidgetTypeData objects.
        /// </summary>
        /// <param name="listKey">Cache list key.</param>
        /// <param name="list">An IEnumerable list of WidgetTypeData objects.</param>
        private void CacheList(string listKey, IEnumerable<WidgetTypeData> list)
        {
            // Preview mode skips caching, as in the wireframe overload.
            if (this.InPreviewMode)
            {
                return;
            }

            List<string> itemKeys = new List<string>();

            foreach (var item in list)
            {
                string itemKey = this.GetCacheKey(item.ID, RequestInformation.ContentLanguage, ":wtItem");

                ////Only cache the ones that haven't been cached yet
                bool foundKey = itemKeys.Exists(x => x == itemKey);
                if (!foundKey)
                {
                    itemKeys.Add(itemKey);

                    // Only widget types that have no cached entry under their key are written.
                    if (this[itemKey] == null)
                    {
                        this.CacheItem(itemKey, item, this.CreateSegmentKeys().ToArray());
                    }
                }
            }

            this.CacheItem(listKey, itemKeys.ToArray(), this.CreateSegmentKeys().ToArray());
        }
    }
}
