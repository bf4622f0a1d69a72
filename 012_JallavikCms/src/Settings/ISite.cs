/*
 * Declares the WCF contract for site-wide services: site variables and settings, languages,
 * multi-site lookup, task permissions, sync conflicts and logs, and workflow types. It extends no
 * base interface and leaves SessionMode at its default, Allowed. Overloads get distinct Name
 * values, since WCF needs one operation per name.
 */
namespace Jallavik.Cms.Settings
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ServiceModel;

    using Jallavik.Cms.Common;
    using EkEnumeration = Jallavik.Cms.Common.EkEnumeration;

    #region ISite

    /// <summary>
    /// Contract for site management
    /// </summary>
    [ServiceContract]
    [ServiceKnownType(typeof(EkEnumeration.AutoAddUserTypes))]
    [ServiceKnownType(typeof(Hashtable))]
    [ServiceKnownType(typeof(LDAPSettingsData))]
    [ServiceKnownType(typeof(PaymentSettingsData))]
    public interface ISite
    {
        /// <summary>
        /// Without OperationContract, this property stays out of the service contract and is
        /// visible only to code that holds the implementation directly.
        /// </summary>
        EkRequestInformation RequestInformation { get; set; }

        /// <summary>
        /// Returns a non-generic IDictionary, and the Hashtable known type lets a Hashtable go out
        /// through it.
        /// </summary>
        [OperationContract(Action = "GetSiteVariableDictionary")]
        IDictionary GetSiteVariableDictionary();

        [OperationContract(Action = "UpdateSiteCurrency")]
        void UpdateSiteCurrency(int defaultCurrency);

        [OperationContract(Action = "IsMultiSite")]
        bool IsMultiSite();

        [OperationContract(Action = "GetSiteId")]
        long GetSiteId(string host);

        /// <summary>
        /// The Action is GetSites, while the wire operation name defaults to the method name
        /// GetSiteList. The GetSites method further down uses the Action GetSiteFolders, so the two
        /// names cross.
        /// </summary>
        [OperationContract(Action = "GetSites")]
        Dictionary<long, string> GetSiteList();

        // The rest of the site service that EkSite (041) implements.
        [OperationContract(Action = "GetLanguageDataById")] LanguageData GetLanguageDataById(int Id);
        [OperationContract(Action = "GetSiteVariables")] Hashtable GetSiteVariables();
        [OperationContract(Action = "GetSiteVariablesFlush", Name = "GetSiteVariablesFlush")] Hashtable GetSiteVariables(bool FlushCache);
        /// <summary>
        /// A call with one bool argument, such as GetSiteVariables(true), binds to the FlushCache
        /// overload above, since bool is a better match than object; this overload needs a
        /// CallerId.
        /// </summary>
        [OperationContract(Action = "GetSiteVariablesForCaller", Name = "GetSiteVariablesForCaller")] Hashtable GetSiteVariables(object CallerId, bool FlushCache = false);
        [OperationContract(Action = "GetSiteSettings")] SettingsData GetSiteSettings(long Id, bool flushcache);
        [OperationContract(Action = "GetSiteFolders")] List<FolderData> GetSites();
        [OperationContract(Action = "GetMultiSiteList")] List<FolderDomainData> GetMultiSiteList(bool RevertLinks);
        [OperationContract(Action = "UpdateSiteVariables")] void UpdateSiteVariables(long CallerId, Hashtable Items);
        [OperationContract(Action = "CMSGetStatus")] string CMSGetStatus();
        [OperationContract(Action = "EncryptString")] string EncryptString(bool bEncrypt, string szText);
        [OperationContract(Action = "GetEditorInternal")] string GetEditorInternal();
        /// <summary>
        /// Overloads GetEditorInternal by an int type, returns bytes instead of a string, and is
        /// exposed under its own name.
        /// </summary>
        [OperationContract(Action = "GetEditorInternalBytes", Name = "GetEditorInternalBytes")] byte[] GetEditorInternal(int type);
        [OperationContract(Action = "GetInternal")] string GetInternal();
        [OperationContract(Action = "GetCorrectInfo")] bool GetCorrectInfo(string Info);
        [OperationContract(Action = "GetLanguageByID")] Hashtable GetLanguageByID(int LanguageId);
        [OperationContract(Action = "GetAllActiveLanguages")] Hashtable GetAllActiveLanguages();
        [OperationContract(Action = "UpdateSiteEnabledLanguages")] void UpdateSiteEnabledLanguages(string LanguageIDs);
        [OperationContract(Action = "UpdatePaymentOptions")] void UpdatePaymentOptions(PaymentSettingsData paymentOptions);
        /// <summary>
        /// Task permissions are set and read per ID and UserType, and the set call and the two
        /// inheritance calls below return a bool.
        /// </summary>
        [OperationContract(Action = "SetTaskPermission")] bool SetTaskPermission(long ID, int UserType, int PermissionType);
        [OperationContract(Action = "GetTaskPermission")] long GetTaskPermission(long ID, int UserType);
        [OperationContract(Action = "IsTaskPermissionInherited")] bool IsTaskPermissionInherited(long ID);
        [OperationContract(Action = "BreakTaskPermissionInherit")] bool BreakTaskPermissionInherit(long ID);
        [OperationContract(Action = "IsSyncReviewPending")] bool IsSyncReviewPending();
        /// <summary>
        /// Both overloads take reviewed; this one also takes an object type and is exposed as
        /// GetSyncConflictListByType.
        /// </summary>
        [OperationContract(Action = "GetSyncConflictListByType", Name = "GetSyncConflictListByType")] List<SyncResolveData> GetSyncConflictList(EkEnumeration.CMSObjectTypes objectType, bool reviewed);
        [OperationContract(Action = "GetSyncConflictList")] List<SyncResolveData> GetSyncConflictList(bool reviewed);
        [OperationContract(Action = "UpdateConflictReview")] void UpdateConflictReview(List<SyncResolveData> data);
        [OperationContract(Action = "ResolveSyncConflicts")] void ResolveSyncConflicts();
        [OperationContract(Action = "SyncConflictsExist")] bool SyncConflictsExist();
        [OperationContract(Action = "IsValidVersion")] bool IsValidVersion();
        [OperationContract(Action = "GetAllSynchedRows")] System.Data.DataSet GetAllSynchedRows(string tableName);
        /// <summary>
        /// The global:: prefix resolves SyncLogData from the root namespace, so a type of that name
        /// inside the Jallavik namespaces can't shadow it.
        /// </summary>
        [OperationContract(Action = "GetSyncLog")] List<global::SyncLogData> GetSyncLog();
        [OperationContract(Action = "GetSyncLogById", Name = "GetSyncLogById")] global::SyncLogData GetSyncLog(int logId);
        [OperationContract(Action = "GetAllCustomEntities")] List<string> GetAllCustomEntities();
        /// <summary>
        /// Workflow type names are read and written as strings keyed by EkEnumeration.WorkflowType.
        /// </summary>
        [OperationContract(Action = "GetWorkflowType")] string GetWorkflowType(EkEnumeration.WorkflowType flowType);
        [OperationContract(Action = "UpdateWorkflowType")] void UpdateWorkflowType(string typeName, EkEnumeration.WorkflowType flowType);
    }
    #endregion  
}
