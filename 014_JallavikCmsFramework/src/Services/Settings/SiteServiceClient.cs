/*
 * Implements ISite on the client side. It relays site-level operations (site variables, settings,
 * languages, task permissions, sync conflicts and logs, workflow types and payment options) to the
 * SiteService.svc endpoint through the base class's ServiceInstance. Each method passes its
 * arguments unchanged to the matching ServiceInstance member and returns that result untouched. It
 * then calls CloseService in a finally block, whether the call succeeds or throws. The class
 * declares no fields, so everything a call needs comes from its arguments and from ServiceClient.
 */
using System.Collections;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class SiteServiceClient : ServiceClient<ISite>, ISite
    {
        #region

        #region Construction

        /// <summary>
        /// Unity uses this constructor when it builds the client; no authentication token reaches
        /// the base.
        /// </summary>
        [InjectionConstructor]
        public SiteServiceClient() : base("SiteService.svc")
        {
        }

        /// <summary>
        /// Token-bearing variant; the token and the endpoint name both go to ServiceClient.
        /// </summary>
        public SiteServiceClient(string authenticationToken)
            : base("SiteService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// The service's result is returned typed only as the non-generic IDictionary, so callers
        /// must cast keys and values themselves.
        /// </summary>
        public IDictionary GetSiteVariableDictionary()
        {
            try
            {
                return ServiceInstance.GetSiteVariableDictionary();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The currency arrives as a raw int and is forwarded with no range check here.
        /// </summary>
        public void UpdateSiteCurrency(int defaultCurrency)
        {
            try
            {
                ServiceInstance.UpdateSiteCurrency(defaultCurrency);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Nothing is cached in this class, so each call is a fresh service call followed by
        /// CloseService.
        /// </summary>
        public bool IsMultiSite()
        {
            try
            {
                return ServiceInstance.IsMultiSite();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The host string is forwarded unchecked; a null or unknown host is not handled here.
        /// </summary>
        public long GetSiteId(string host)
        {
            try
            {
                return ServiceInstance.GetSiteId(host);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The dictionary is keyed by long, and its contents come entirely from the service.
        /// </summary>
        public Dictionary<long, string> GetSiteList()
        {
            try
            {
                return ServiceInstance.GetSiteList();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The explicit implementation maps ISite's RequestInformation onto the inherited base
        /// property, so both views share one value.
        /// </summary>
        EkRequestInformation ISite.RequestInformation
        {
            get => base.RequestInformation;
            set => base.RequestInformation = value;
        }

        #endregion

        #endregion
        /// <summary>
        /// Id is forwarded without validation, and the service's LanguageData is returned as is.
        /// </summary>
        public LanguageData GetLanguageDataById(int Id)
        {
            try
            {
                return ServiceInstance.GetLanguageDataById(Id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The three GetSiteVariables overloads each map to the matching service overload. A call
        /// with one bool, such as GetSiteVariables(true), binds to the (bool FlushCache) form
        /// rather than to (object, bool = false), because bool is an exact match.
        /// </summary>
        public Hashtable GetSiteVariables()
        {
            try
            {
                return ServiceInstance.GetSiteVariables();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// FlushCache is passed through unchanged.
        /// </summary>
        public Hashtable GetSiteVariables(bool FlushCache)
        {
            try
            {
                return ServiceInstance.GetSiteVariables(FlushCache);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// When FlushCache is omitted it defaults to false, so GetSiteVariables(someCallerObject)
        /// sends that object along with false.
        /// </summary>
        public Hashtable GetSiteVariables(object CallerId, bool FlushCache = false)
        {
            try
            {
                return ServiceInstance.GetSiteVariables(CallerId, FlushCache);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The site Id and the flushcache flag both go to the service, which returns the
        /// SettingsData for that site.
        /// </summary>
        public SettingsData GetSiteSettings(long Id, bool flushcache)
        {
            try
            {
                return ServiceInstance.GetSiteSettings(Id, flushcache);
            }
            finally
            {
                CloseService();
            }
        }

        public List<FolderData> GetSites()
        {
            try
            {
                return ServiceInstance.GetSites();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// RevertLinks is forwarded untouched, and the service's list is returned directly.
        /// </summary>
        public List<FolderDomainData> GetMultiSiteList(bool RevertLinks)
        {
            try
            {
                return ServiceInstance.GetMultiSiteList(RevertLinks);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// CallerId and the Items hashtable are forwarded as given; no entries are checked or
        /// filtered here.
        /// </summary>
        public void UpdateSiteVariables(long CallerId, Hashtable Items)
        {
            try
            {
                ServiceInstance.UpdateSiteVariables(CallerId, Items);
            }
            finally
            {
                CloseService();
            }
        }

        public string CMSGetStatus()
        {
            try
            {
                return ServiceInstance.CMSGetStatus();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Both the flag and the text are forwarded; all of the string transformation happens on
        /// the service side.
        /// </summary>
        public string EncryptString(bool bEncrypt, string szText)
        {
            try
            {
                return ServiceInstance.EncryptString(bEncrypt, szText);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// These two overloads share a name but differ in return type: the parameterless form
        /// yields a string, the int form a byte array.
        /// </summary>
        public string GetEditorInternal()
        {
            try
            {
                return ServiceInstance.GetEditorInternal();
            }
            finally
            {
                CloseService();
            }
        }

        public byte[] GetEditorInternal(int type)
        {
            try
            {
                return ServiceInstance.GetEditorInternal(type);
            }
            finally
            {
                CloseService();
            }
        }

        public string GetInternal()
        {
            try
            {
                return ServiceInstance.GetInternal();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The Info string goes through unchanged, and the service's bool is returned.
        /// </summary>
        public bool GetCorrectInfo(string Info)
        {
            try
            {
                return ServiceInstance.GetCorrectInfo(Info);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Language data comes back as a non-generic Hashtable, so callers cast the entries they
        /// read.
        /// </summary>
        public Hashtable GetLanguageByID(int LanguageId)
        {
            try
            {
                return ServiceInstance.GetLanguageByID(LanguageId);
            }
            finally
            {
                CloseService();
            }
        }

        public Hashtable GetAllActiveLanguages()
        {
            try
            {
                return ServiceInstance.GetAllActiveLanguages();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// LanguageIDs travels as a single string, and this client does no parsing of it.
        /// </summary>
        public void UpdateSiteEnabledLanguages(string LanguageIDs)
        {
            try
            {
                ServiceInstance.UpdateSiteEnabledLanguages(LanguageIDs);
            }
            finally
            {
                CloseService();
            }
        }

        public void UpdatePaymentOptions(PaymentSettingsData paymentOptions)
        {
            try
            {
                ServiceInstance.UpdatePaymentOptions(paymentOptions);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// ID, UserType and PermissionType are sent as plain numbers, and the service decides the
        /// bool result.
        /// </summary>
        public bool SetTaskPermission(long ID, int UserType, int PermissionType)
        {
            try
            {
                return ServiceInstance.SetTaskPermission(ID, UserType, PermissionType);
            }
            finally
            {
                CloseService();
            }
        }

        public long GetTaskPermission(long ID, int UserType)
        {
            try
            {
                return ServiceInstance.GetTaskPermission(ID, UserType);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Checking permission inheritance and breaking it are separate service calls, each
        /// followed by its own CloseService.
        /// </summary>
        public bool IsTaskPermissionInherited(long ID)
        {
            try
            {
                return ServiceInstance.IsTaskPermissionInherited(ID);
            }
            finally
            {
                CloseService();
            }
        }

        public bool BreakTaskPermissionInherit(long ID)
        {
            try
            {
                return ServiceInstance.BreakTaskPermissionInherit(ID);
            }
            finally
            {
                CloseService();
            }
        }

        public bool IsSyncReviewPending()
        {
            try
            {
                return ServiceInstance.IsSyncReviewPending();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The two GetSyncConflictList overloads differ only in whether an object-type filter is
        /// sent along with the reviewed flag.
        /// </summary>
        public List<SyncResolveData> GetSyncConflictList(EkEnumeration.CMSObjectTypes objectType, bool reviewed)
        {
            try
            {
                return ServiceInstance.GetSyncConflictList(objectType, reviewed);
            }
            finally
            {
                CloseService();
            }
        }

        public List<SyncResolveData> GetSyncConflictList(bool reviewed)
        {
            try
            {
                return ServiceInstance.GetSyncConflictList(reviewed);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The whole list of reviewed entries is sent in a single call.
        /// </summary>
        public void UpdateConflictReview(List<SyncResolveData> data)
        {
            try
            {
                ServiceInstance.UpdateConflictReview(data);
            }
            finally
            {
                CloseService();
            }
        }

        public void ResolveSyncConflicts()
        {
            try
            {
                ServiceInstance.ResolveSyncConflicts();
            }
            finally
            {
                CloseService();
            }
        }

        public bool SyncConflictsExist()
        {
            try
            {
                return ServiceInstance.SyncConflictsExist();
            }
            finally
            {
                CloseService();
            }
        }

        public bool IsValidVersion()
        {
            try
            {
                return ServiceInstance.IsValidVersion();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Returns a System.Data.DataSet for the named table; tableName is not checked here.
        /// </summary>
        public System.Data.DataSet GetAllSynchedRows(string tableName)
        {
            try
            {
                return ServiceInstance.GetAllSynchedRows(tableName);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// global:: makes SyncLogData resolve from the root namespace, so a type with the same name
        /// inside an enclosing namespace cannot be picked instead.
        /// </summary>
        public List<global::SyncLogData> GetSyncLog()
        {
            try
            {
                return ServiceInstance.GetSyncLog();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// This overload fetches one log entry by logId instead of the whole list.
        /// </summary>
        public global::SyncLogData GetSyncLog(int logId)
        {
            try
            {
                return ServiceInstance.GetSyncLog(logId);
            }
            finally
            {
                CloseService();
            }
        }

        public List<string> GetAllCustomEntities()
        {
            try
            {
                return ServiceInstance.GetAllCustomEntities();
            }
            finally
            {
                CloseService();
            }
        }

        public string GetWorkflowType(EkEnumeration.WorkflowType flowType)
        {
            try
            {
                return ServiceInstance.GetWorkflowType(flowType);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// typeName and flowType are forwarded in the same order the service signature expects.
        /// </summary>
        public void UpdateWorkflowType(string typeName, EkEnumeration.WorkflowType flowType)
        {
            try
            {
                ServiceInstance.UpdateWorkflowType(typeName, flowType);
            }
            finally
            {
                CloseService();
            }
        }
    }
}
