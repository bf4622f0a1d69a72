/*
 * Wraps a site settings service so that three lookups are served from cache: the site variable
 * dictionary, the site id for a host name and the id-to-name site list. Each of these reads the
 * cache through the base indexer, calls base.Service on a miss and stores the answer with
 * CacheItem. The other members forward to the wrapped service, and UpdateSiteVariables also
 * invalidates the segment named by KeyPrefix, the same string that keys the cached dictionary.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Settings
{        
    using Jallavik.Cms.Settings;
    using System.Collections;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;

    public class SiteCache: CacheService<ISite>,ISite
    {
        #region constructors
        /// <summary>
        /// The constructors pass the cache duration and expiration type unchanged to CacheService;
        /// the parameterless one leaves both to the base.
        /// </summary>
        public SiteCache()
            : base()
        {
        }

        public SiteCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public SiteCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }     
        #endregion
     
        /// <summary>
        /// This string is both the cache key of the site variable dictionary and the segment that
        /// UpdateSiteVariables invalidates, so changing it changes both together.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                return "ISite:";
            }
        }

        #region Properties

        /// <summary>
        /// The getter and the setter both go to the wrapped service, so a value set here is what
        /// the service holds and what it returns.
        /// </summary>
        public override Jallavik.Cms.Common.EkRequestInformation RequestInformation
        {
            get
            {
                return base.Service.RequestInformation;
            }
            set
            {
                base.Service.RequestInformation = value;
            }
        }
	    #endregion
             
        public IDictionary GetSiteVariableDictionary()
        {
            string cacheKey = KeyPrefix;
            // The cast with as gives null both for a missing entry and for one of another type,
            // and either case reloads from the service.
            IDictionary siteVars = base[cacheKey] as IDictionary;
            if (null == siteVars)
            {
                siteVars = base.Service.GetSiteVariableDictionary();
                base.CacheItem(cacheKey, siteVars);
            }

            return siteVars;
        }

        /// <summary>
        /// Nothing is cached or invalidated here; the currency change goes only to the service.
        /// </summary>
        public void UpdateSiteCurrency(int defaultCurrency)
        {
            base.Service.UpdateSiteCurrency(defaultCurrency);
        }

        /// <summary>
        /// This result is not cached, so every call reaches the service.
        /// </summary>
        public bool IsMultiSite()
        {
           return base.Service.IsMultiSite();
        }

        public long GetSiteId(string host)
        {
            // The key joins GetCacheKey(0), a fixed text and the host's hash code; a host whose
            // hash code is 1234 gives GetCacheKey(0) + ":SiteID:1234".
            string sortedKey = GetCacheKey(0) + ":SiteID:" + host.GetHashCode();
            // -1 marks "no cached id", so a -1 returned by the service counts as a miss and is
            // asked for again on every call.
            long sortedVal = -1;
            if (base[sortedKey] != null)
            {
                // The stored object is unboxed to long, so an entry under this key that is not a
                // boxed long would make this cast throw.
                sortedVal = (long)base[sortedKey];
            }

            if (sortedVal == -1)
            {
                sortedVal = base.Service.GetSiteId(host);
                base.CacheItem(sortedKey, sortedVal);
            }

            return sortedVal;
        }

        public Dictionary<long, string> GetSiteList()
        {
            string sortedKey = GetCacheKey(0) + ":GetSiteList";
            // This is a direct cast rather than as: a missing entry gives null and reloads, while
            // an entry of another type would throw.
            Dictionary<long, string> sortedVal = (Dictionary<long, string>)base[sortedKey];
            if (sortedVal == null)
            {
                sortedVal = base.Service.GetSiteList();
                base.CacheItem(sortedKey, sortedVal);
            }

            return sortedVal;
        }

        // The rest of the site service (EkSite): passed to the wrapped service, nothing cached; an
        // update of the site variables drops the cached dictionary of them.
        public LanguageData GetLanguageDataById(int Id) { return base.Service.GetLanguageDataById(Id); }
        public Hashtable GetSiteVariables() { return base.Service.GetSiteVariables(); }
        public Hashtable GetSiteVariables(bool FlushCache) { return base.Service.GetSiteVariables(FlushCache); }
        /// <summary>
        /// The optional FlushCache default of false is applied here and passed on, so callers that
        /// omit it always send false.
        /// </summary>
        public Hashtable GetSiteVariables(object CallerId, bool FlushCache = false) { return base.Service.GetSiteVariables(CallerId, FlushCache); }
        public SettingsData GetSiteSettings(long Id, bool flushcache) { return base.Service.GetSiteSettings(Id, flushcache); }
        public List<FolderData> GetSites() { return base.Service.GetSites(); }
        public List<FolderDomainData> GetMultiSiteList(bool RevertLinks) { return base.Service.GetMultiSiteList(RevertLinks); }
        public void UpdateSiteVariables(long CallerId, Hashtable Items) { base.Service.UpdateSiteVariables(CallerId, Items); InvalidateCacheSegment(KeyPrefix); }
        public string CMSGetStatus() { return base.Service.CMSGetStatus(); }
        public string EncryptString(bool bEncrypt, string szText) { return base.Service.EncryptString(bEncrypt, szText); }
        public string GetEditorInternal() { return base.Service.GetEditorInternal(); }
        public byte[] GetEditorInternal(int type) { return base.Service.GetEditorInternal(type); }
        public string GetInternal() { return base.Service.GetInternal(); }
        public bool GetCorrectInfo(string Info) { return base.Service.GetCorrectInfo(Info); }
        public Hashtable GetLanguageByID(int LanguageId) { return base.Service.GetLanguageByID(LanguageId); }
        public Hashtable GetAllActiveLanguages() { return base.Service.GetAllActiveLanguages(); }
        public void UpdateSiteEnabledLanguages(string LanguageIDs) { base.Service.UpdateSiteEnabledLanguages(LanguageIDs); }
        public void UpdatePaymentOptions(PaymentSettingsData paymentOptions) { base.Service.UpdatePaymentOptions(paymentOptions); }
        public bool SetTaskPermission(long ID, int UserType, int PermissionType) { return base.Service.SetTaskPermission(ID, UserType, PermissionType); }
        public long GetTaskPermission(long ID, int UserType) { return base.Service.GetTaskPermission(ID, UserType); }
        public bool IsTaskPermissionInherited(long ID) { return base.Service.IsTaskPermissionInherited(ID); }
        public bool BreakTaskPermissionInherit(long ID) { return base.Service.BreakTaskPermissionInherit(ID); }
        public bool IsSyncReviewPending() { return base.Service.IsSyncReviewPending(); }
        public List<SyncResolveData> GetSyncConflictList(EkEnumeration.CMSObjectTypes objectType, bool reviewed) { return base.Service.GetSyncConflictList(objectType, reviewed); }
        public List<SyncResolveData> GetSyncConflictList(bool reviewed) { return base.Service.GetSyncConflictList(reviewed); }
        public void UpdateConflictReview(List<SyncResolveData> data) { base.Service.UpdateConflictReview(data); }
        public void ResolveSyncConflicts() { base.Service.ResolveSyncConflicts(); }
        public bool SyncConflictsExist() { return base.Service.SyncConflictsExist(); }
        public bool IsValidVersion() { return base.Service.IsValidVersion(); }
        public System.Data.DataSet GetAllSynchedRows(string tableName) { return base.Service.GetAllSynchedRows(tableName); }
        public List<global::SyncLogData> GetSyncLog() { return base.Service.GetSyncLog(); }
        public global::SyncLogData GetSyncLog(int logId) { return base.Service.GetSyncLog(logId); }
        public List<string> GetAllCustomEntities() { return base.Service.GetAllCustomEntities(); }
        public string GetWorkflowType(EkEnumeration.WorkflowType flowType) { return base.Service.GetWorkflowType(flowType); }
        public void UpdateWorkflowType(string typeName, EkEnumeration.WorkflowType flowType) { base.Service.UpdateWorkflowType(typeName, flowType); }
    }
}
