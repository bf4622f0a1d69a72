/*
 * Reads, saves and deletes site settings through a lazily created data access object and keeps
 * them in a static, thread-safe cache keyed by site id and setting id. Calls that omit the site
 * use the current site id, which is fetched from the database once and then kept for the rest of
 * the process in SiteSettingGlobalCache. Writes go to the database first and update the cache
 * afterwards. Reads check the cache, query on a miss, and fall back to an empty placeholder.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.Core
{
    public class SiteSetting : CmsBusinessObject, ISiteSetting
    {
        private SiteSettingDal _dalInstance;
        private object _lock = new object();
        /// <summary>
        /// Shared by every instance; keys have the form siteId_id, so site 3 and setting 12 give
        /// "3_12".
        /// </summary>
        private static ConcurrentDictionary<string, SiteSettingData> _cachedSettings = new ConcurrentDictionary<string, SiteSettingData>(); 

        #region ctor
        public SiteSetting(){}
        public SiteSetting(EkRequestInformation requestInformation) : base(requestInformation){}
        #endregion

        #region Properties

        /// <summary>
        /// Created on first use; RequestInformation must be set by then, otherwise an
        /// InvalidObjectException is thrown.
        /// </summary>
        private SiteSettingDal SiteSettingDal
        {
            get
            {
                if (_dalInstance == null)
                {
                    if (this.RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _dalInstance = new SiteSettingDal(this.RequestInformation);
                }
                return _dalInstance;
            }
        }

        public long CurrentSiteId
        {
            get
            {
                // Only a call that finds no stored value queries the database; later calls on any
                // instance reuse the stored id.
                if (!SiteSettingGlobalCache.CurrentSiteId.HasValue)
                {
                    SiteSettingGlobalCache.CurrentSiteId = SiteSettingDal.GetSiteId();
                }

                return SiteSettingGlobalCache.CurrentSiteId.Value;
            }
        }
        
        #endregion

        #region Actions

        /// <summary>
        /// Validation may fill in the current site id before saving, so the cached entry gets a
        /// complete key; the cache is only touched after Save returns.
        /// </summary>
        public void Add(SiteSettingData setting)
        {
            ValidateDataObject(setting);
            SiteSettingDal.Save(setting);
            SetCacheItem(setting);
        }

        public void Update(SiteSettingData setting)
        {
            ValidateDataObject(setting);
            SiteSettingDal.Save(setting);
            SetCacheItem(setting);
        }

        public void Delete(long id)
        {
            this.Delete(id, this.CurrentSiteId);
        }

        /// <summary>
        /// Deleting from the database first means a failed delete leaves the cached entry in place.
        /// </summary>
        public void Delete(long id, long siteId)
        {
            SiteSettingDal.Delete(id, siteId);
            DeleteCacheItem(id, siteId);
        }

        public SiteSettingData GetItem(long id)
        {
            return this.GetItem(id, this.CurrentSiteId);
        }

        public SiteSettingData GetItem(long id, long siteId)
        {
            SiteSettingData item = GetCacheItem(id, siteId);
            if (item == null)
            {
                Criteria<SiteSettingProperty> criteria = new Criteria<SiteSettingProperty>();
                criteria.AddFilter(SiteSettingProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);
                criteria.AddFilter(SiteSettingProperty.Id, CriteriaFilterOperator.EqualTo, id);

                // On a cache miss, every row matching both filters is added; TryAdd keeps any
                // entry stored for the same key in the meantime.
                foreach(var result in this.GetList(criteria))
                {
                    _cachedSettings.TryAdd(result.CacheKey(), result);
                }
            }

            // Reads the cache again because the query results were only placed there, not kept in
            // a local.
            item = GetCacheItem(id, siteId);
            if (item == null)
            {
                // When no row exists, a new setting with an empty Value is returned without being
                // cached, so the next call queries again.
                item = new SiteSettingData() { Id = id, SiteId = siteId, Value = string.Empty };
            }

            return item;
        }

        public List<SiteSettingData> GetList(Criteria<SiteSettingProperty> criteria)
        {
            return SiteSettingDal.GetList(criteria);
        }
        
        public SiteSettingData GetCacheItem(long id, long siteId)
        {
            if (_cachedSettings == null)
                return null;

            SiteSettingData item = null;
            _cachedSettings.TryGetValue(String.Format("{0}_{1}", siteId, id), out item);
            return item;
        }

        public void SetCacheItem(SiteSettingData setting)
        {
            if (_cachedSettings == null)
                return;

            _cachedSettings[setting.CacheKey()] = setting;
        }

        public void DeleteCacheItem(long id)
        {
            DeleteCacheItem(id, this.CurrentSiteId);
        }

        public void DeleteCacheItem(long id, long siteId)
        {
            if (_cachedSettings == null)
                return;

            SiteSettingData data;
            _cachedSettings.TryRemove(String.Format("{0}_{1}", siteId, id), out data);
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Defaults a missing SiteId to the current site before the base validation runs.
        /// </summary>
        protected void ValidateDataObject(SiteSettingData data)
        {
            if (!data.SiteId.HasValue)
                data.SiteId = this.CurrentSiteId;

            base.ValidateDataObject(data);
        }

        #endregion
    }

    internal static class SiteSettingExtension
    {
        internal static string CacheKey(this SiteSettingData setting)
        {
            // A setting without a SiteId yields a key such as "_12", which never matches lookups
            // made with a site id.
            return String.Format("{0}_{1}", setting.SiteId, setting.Id);
        }
    }

    internal static class SiteSettingGlobalCache
    {
        internal static long? CurrentSiteId { get; set; }
    }
}
