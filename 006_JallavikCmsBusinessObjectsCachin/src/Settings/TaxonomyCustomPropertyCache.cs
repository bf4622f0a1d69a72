/*
 * Caches custom property reads from an ICustomProperty service while exposing the same interface.
 * Single items are stored under id-and-language keys, while a list is stored as an array of those
 * item keys; a list read rebuilds the list from the individual entries and treats any missing one
 * as a miss for the whole list. Every CacheItem call here passes the two segment names from
 * CreateSegmentKeys. Add, Update and Delete call InvalidateCacheSegment with the item's key and
 * with the shared "Segment:Jallavik:TaxonomyCustomProperty" name. Null and empty results are not
 * cached, and CacheList stores nothing in preview mode.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Core.CustomProperty;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Caching.Settings
{
    public class TaxonomyCustomPropertyCache : CacheService<ICustomProperty>, ICustomProperty
    {
        #region Constructors

        public TaxonomyCustomPropertyCache()
            : base()
        {
        }

        /// <summary>
        /// The lifetime arguments go unchanged to CacheService.
        /// </summary>
        public TaxonomyCustomPropertyCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public TaxonomyCustomPropertyCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        #endregion Constructors

        #region ICustomProperty Members
        #region Data Reading Members

        public CustomPropertyData Add(CustomPropertyData CustomPropertyData)
        {
            // Invalidation runs before the service call and uses the incoming data, so for a new
            // property whose PropertyId is still 0 the item key has an empty id part, e.g.
            // "Segment:Jallavik:TaxonomyCustomPropertyData:id::langId:2".
            this.InvalidateCache(CustomPropertyData);
            return this.Service.Add(CustomPropertyData);
        }

        public CustomPropertyData Update(CustomPropertyData CustomPropertyData)
        {
            // Here the service call comes first, so if Update throws nothing is invalidated; the
            // keys come from the argument, not from returnValue.
            CustomPropertyData returnValue = this.Service.Update(CustomPropertyData);
            this.InvalidateCache(CustomPropertyData);

            return returnValue;
        }

        public CustomPropertyData GetItem(long propertyId, int languageId)
        {
            // Language 0 is replaced by the request's content language inside GetCacheKey, so 0
            // and that language share one entry.
            string key = GetCacheKey(propertyId, languageId);
            CustomPropertyData returnValue = this[key] as CustomPropertyData;
            if (returnValue == null)
            {
                returnValue = this.Service.GetItem(propertyId, languageId);
                // A null result is not cached, so a lookup for a missing property reaches the
                // service on every call.
                if (returnValue != null)
                {
                    this.CacheItem(key, returnValue, this.CreateSegmentKeys());
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Gets a custom property by its name, language and object type.
        /// </summary>
        /// <param name="propertyName">The property name.</param>
        /// <param name="languageId">The language id.</param>
        /// <param name="cmsObjectType">The object type.</param>
        /// <returns>The custom property, or null if none is found.</returns>
        public CustomPropertyData GetItem(string propertyName, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType)
        {
            // A fresh PagingInfo supplies the page fields and the name follows ":pname:", giving
            // each name, language and type its own entry.
            string key = GetCacheKey(cmsObjectType, languageId, new PagingInfo(), propertyName);
            CustomPropertyData returnValue = this[key] as CustomPropertyData;
            if (returnValue == null)
            {
                returnValue = this.Service.GetItem(propertyName, languageId, cmsObjectType);
                if (returnValue != null)
                {
                    this.CacheItem(key, returnValue, this.CreateSegmentKeys());
                }
            }
            return returnValue;
        }

        public List<CustomPropertyData> GetList(int languageId, PagingInfo paging)
        {
            string key = GetCacheKey(languageId, paging);
            // GetCachedList returns null unless the key list and every item it names are present.
            List<CustomPropertyData> returnValue = this.GetCachedList(key) as List<CustomPropertyData>;
            if (returnValue == null)
            {
                returnValue = this.Service.GetList(languageId, paging);
                // Only non-empty results are cached; an empty list is returned, but the next call
                // queries the service again.
                if (returnValue != null && returnValue.Count > 0)
                {
                    this.CacheList(key, returnValue);
                }
            }
            return returnValue;
        }

        public List<CustomPropertyData> GetList(EkEnumeration.CustomPropertyObjectType cmsObjectType, int languageId, PagingInfo paging)
        {
            // An empty property name makes the key end in ":pname:".
            string key = GetCacheKey(cmsObjectType, languageId, paging, "");
            List<CustomPropertyData> returnValue = this.GetCachedList(key) as List<CustomPropertyData>;
            if (returnValue == null)
            {
                returnValue = this.Service.GetList(cmsObjectType, languageId, paging);
                if (returnValue != null && returnValue.Count > 0)
                {
                    this.CacheList(key, returnValue);
                }
            }
            return returnValue;
        }

        #endregion Data Reading Members
        #region Data Writing Members

        public void Delete(long propertyId, int languageId)
        {
            // If the item entry is removed, any cached list naming its key reads as a miss in
            // GetCachedCustomGetList and is rebuilt from the service.
            this.Service.Delete(propertyId, languageId);
            this.InvalidateCacheSegment(GetCacheKey(propertyId, languageId));
            this.InvalidateCacheSegment("Segment:Jallavik:TaxonomyCustomProperty");
        }

        #endregion Data Writing Members
        #region Member Data Lookup Methods

        /// <summary>
        /// Returns a list of property item data types
        /// </summary>
        public List<EkEnumeration.CustomPropertyItemDataType> GetDataTypeList()
        {
            // The key depends on ContentLanguage although the service call takes no language, so
            // each content language keeps its own copy; language 1 gives
            // "Segment:Jallavik:TaxonomyCustomPropertyData:1:itemdatatypelist".
            string key = this.KeyPrefix + this.ContentLanguage + ":itemdatatypelist";
            List<EkEnumeration.CustomPropertyItemDataType> returnValue = this[key] as List<EkEnumeration.CustomPropertyItemDataType>;
            if (returnValue == null)
            {
                returnValue = this.Service.GetDataTypeList();
                if (returnValue != null && returnValue.Count > 0)
                {
                    this.CacheItem(key, returnValue, this.CreateSegmentKeys());
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Returns a list of property types
        /// </summary>
        public List<EkEnumeration.CustomPropertyObjectType> GetObjectTypeList()
        {
            // The ":typelist" suffix keeps this key apart from the data type list key.
            string key = this.KeyPrefix + this.ContentLanguage + ":typelist";
            List<EkEnumeration.CustomPropertyObjectType> returnValue = this[key] as List<EkEnumeration.CustomPropertyObjectType>;
            if (returnValue == null)
            {
                returnValue = this.Service.GetObjectTypeList();
                if (returnValue != null && returnValue.Count > 0)
                {
                    this.CacheItem(key, returnValue, this.CreateSegmentKeys());
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Retrieves a list of translated property items using the
        /// provided propertyId.
        /// </summary>
        /// <param name="propertyId">The property id.</param>
        /// <returns>LanguageData</returns>
        public List<LanguageData> GetListTranslated(long propertyId)
        {
            // For language 1 and property 42 the key is
            // "Segment:Jallavik:TaxonomyCustomPropertyData:1:pid:42".
            string key = KeyPrefix + this.ContentLanguage + ":pid:" + propertyId;
            List<LanguageData> returnValue = this[key] as List<LanguageData>;
            if (returnValue == null)
            {
                returnValue = this.Service.GetListTranslated(propertyId);
                if (returnValue != null && returnValue.Count > 0)
                {
                    this.CacheItem(key, returnValue, this.CreateSegmentKeys());
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Retrieves a list of non-translated languages for a given
        /// property item.
        /// </summary>
        /// <param name="propertyId">The property id.</param>
        public List<LanguageData> GetListNonTranslated(long propertyId)
        {
            // The ":NonTrans" part keeps this key apart from the translated list key for the same
            // property.
            string key = KeyPrefix + this.ContentLanguage + ":NonTrans:pid:" + propertyId;
            List<LanguageData> returnValue = this[key] as List<LanguageData>;
            if (returnValue == null)
            {
                returnValue = this.Service.GetListNonTranslated(propertyId);
                if (returnValue != null && returnValue.Count > 0)
                {
                    this.CacheItem(key, returnValue, this.CreateSegmentKeys());
                }
            }
            return returnValue;
        }

        #endregion Member Data Lookup Methods

        #endregion ICustomProperty Members

        #region Helpers

        protected List<CustomPropertyData> GetCachedList(string listKey)
        {
            return GetCachedCustomGetList(listKey);
        }

        /// <summary>
        /// Gets the segment keys under which cached custom property entries are stored.
        /// </summary>
        protected override List<string> CreateSegmentKeys()
        {
            return new List<string>
            {
                "Segment:Jallavik",
                "Segment:Jallavik:TaxonomyCustomProperty"
            };
        }

        private void CacheList(string listKey, IEnumerable<CustomPropertyData> list)
        {
            // In preview mode neither the items nor the key list are stored, so previews never
            // fill the list cache here.
            if (this.InPreviewMode)
            {
                return;
            }

            // The items are stored before the key list, so the key list is written only after the
            // entries it names.
            List<string> keys = new List<string>();

            foreach (CustomPropertyData data in list)
            {

                // Item keys come from the same GetCacheKey(id, lang) as GetItem, so entries cached
                // here also serve GetItem(long, int).
                string key = GetCacheKey(data.PropertyId, data.LanguageId);
                // Duplicate id-and-language pairs are kept once, so a service list with two
                // entries for property 42 in language 2 comes back from the cache as a single
                // item.
                bool keyExists = keys.Exists(x => x == key);
                if (!keyExists)
                {
                    keys.Add(key);
                    // An existing entry is left in place, not overwritten by the list's copy.
                    if (base[key] == null)
                    {
                        this.CacheItem(key, data, this.CreateSegmentKeys().ToArray());
                    }
                }

            }

            //Cache the item keys that make up the list:
            this.CacheItem(listKey, keys.ToArray(), this.CreateSegmentKeys().ToArray());
        }

        private string GetCacheKey(EkEnumeration.CustomPropertyObjectType cmsObjectType, int languageId, PagingInfo paging, string propertyName = "")
        {
            // The object type enters the key through GetHashCode, appended after ":type:" to the
            // language-and-page key and followed by ":pname:" and the name.
            return string.Concat(GetCacheKey(languageId, paging), ":type:", cmsObjectType.GetHashCode(), ":pname:", propertyName);
        }

        private string GetCacheKey(int languageId, PagingInfo paging)
        {
            // KeyPrefix already ends in ':', so the key has "::". For language 1, page 2 and 50
            // per page the key is
            // "Segment:Jallavik:TaxonomyCustomPropertyData::langId:1:page:2:pages:50".
            return string.Concat(KeyPrefix, ":langId:", languageId, ":page:", paging.CurrentPage, ":pages:", paging.RecordsPerPage);
        }

        private string GetCacheKey(long id, int lang)
        {
            // Language 0 means the current request's content language, read from
            // RequestInformation rather than from the ContentLanguage used by the lookup-list
            // keys.
            int valLanguageId = (lang == 0) ? RequestInformation.ContentLanguage : lang;
            // An id of 0 leaves the id part empty. Id 42 with language 2 gives
            // "Segment:Jallavik:TaxonomyCustomPropertyData:id:42:langId:2".
            var idString = (id == 0) ? string.Empty : id.ToString();
            return string.Concat(KeyPrefix, "id:", idString, ":langId:", valLanguageId);
        }
        protected override string KeyPrefix
        {
            get { return "Segment:Jallavik:TaxonomyCustomPropertyData:"; }
        }

        private void InvalidateCache(CustomPropertyData CustomPropertyData)
        {
            // The keys come from the argument's id and language, and the item key itself is passed
            // to InvalidateCacheSegment as a segment name.
            string key = this.GetCacheKey(CustomPropertyData.PropertyId, CustomPropertyData.LanguageId);
            this.InvalidateCacheSegment(key);
            this.InvalidateCacheSegment("Segment:Jallavik:TaxonomyCustomProperty");
        }

        /// <summary>
        /// Given a list key, this determines a list of items that should be in the list
        /// if they are in the cache. Then gets each item individually. If any are null,
        /// it sends null to indicate a cache miss. If they are all present,
        /// it builds the list and returns.
        /// </summary>
        /// <param name="listKey">The list key.</param>
        /// <returns>A cached list of custom properties</returns>
        private List<CustomPropertyData> GetCachedCustomGetList(string listKey)
        {
            List<CustomPropertyData> result = null;
            // The list entry holds the item keys written by CacheList; if it is absent, the result
            // stays null.
            IEnumerable<string> cachedKeys = this[listKey] as IEnumerable<string>;
            if (cachedKeys != null)
            {
                result = new List<CustomPropertyData>();
                foreach (string key in cachedKeys)
                {
                    var cachedItem = this[key] as CustomPropertyData;
                    // One missing item discards the partial list, so the caller fetches the whole
                    // page from the service again.
                    if (cachedItem == null) return null; //cache miss
                    result.Add(cachedItem);
                }
            }

            return result;
        }
        #endregion Helpers
    }
}
