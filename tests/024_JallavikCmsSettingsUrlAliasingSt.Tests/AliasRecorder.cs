using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Strategies.Tests
{
    /// <summary>The request's information (App.config registers this class for IRequestInfoProvider).</summary>
    public class TestRequestInfo : IRequestInfoProvider
    {
        public EkRequestInformation GetRequestInformation()
        {
            // Connect Timeout=1 limits any connection attempt to one second. ContentLanguage 1033
            // is the language the strategies see for the request, as in the Delete expectation in
            // the tests.
            return new EkRequestInformation { SitePath = "/", ContentLanguage = 1033, ConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=1" };
        }
    }

    /// <summary>The site's adaptive image settings (App.config registers this class): the defaults, no folders.</summary>
    public class TestAdaptiveImageSettings : Jallavik.Cms.Settings.Mobile.IAdaptiveImageSetting
    {
        public EkRequestInformation RequestInformation { get; set; }

        public Jallavik.Cms.Settings.Mobile.AdaptiveImageSettingData GetSettings()
        {
            // An empty IncludePathList, not null, is what "no folders" means here.
            return new Jallavik.Cms.Settings.Mobile.AdaptiveImageSettingData { Id = 1, Level1CacheSize = 100, IncludePathList = new List<string>() };
        }

        /// <summary>
        /// Saving is never expected from the code under test, so a call fails the test.
        /// </summary>
        public void SaveSettings(Jallavik.Cms.Settings.Mobile.AdaptiveImageSettingData setting) { throw new NotSupportedException(); }
    }

    /// <summary>
    /// In place of the URL aliasing managers, whose store is SQL Server (App.config registers this class
    /// for IAliasSettingsManager, IAliasGenerator, IAliasRuleManager and IAliasManager): the settings and
    /// rules a test gives, and the calls the strategies make, in order.
    /// </summary>
    public class AliasRecorder : IAliasSettingsManager, IAliasGenerator, IAliasRuleManager, IAliasManager
    {
        public static AliasSettings Settings = new AliasSettings();
        public static List<AliasRuleData> Rules = new List<AliasRuleData>();
        public static List<AliasRuleCriteria> Queries = new List<AliasRuleCriteria>();
        /// <summary>
        /// Each entry holds a method name followed by that call's arguments, boxed, in the order
        /// the method declares them.
        /// </summary>
        public static List<object[]> Calls = new List<object[]>();

        /// <summary>
        /// New lists are created instead of clearing the old ones. Settings is kept by reference,
        /// so a test that changes AliasRecorder.Settings after Reset is seen by later Get calls.
        /// </summary>
        public static void Reset(AliasSettings settings)
        {
            Settings = settings;
            Rules = new List<AliasRuleData>();
            Queries = new List<AliasRuleCriteria>();
            Calls = new List<object[]>();
        }

        /// <summary>
        /// The values are boxed with their declared types, so expectations must match those types
        /// exactly: a long source id is 30L, and an int language id is 1033.
        /// </summary>
        private static void Record(params object[] call) { Calls.Add(call); }

        public EkRequestInformation RequestInformation { get; set; }

        // IAliasSettingsManager
        public AliasSettings Get() { return Settings; }
        /// <summary>
        /// The site id is ignored: every site gets the same Settings.
        /// </summary>
        public AliasSettings Get(long siteID) { return Settings; }
        public string Get(AliasSettingName settingName, long siteID) { throw new NotSupportedException(); }
        public void Update(AliasSettingName settingName, string settingvalue, long siteID) { throw new NotSupportedException(); }
        public AliasSettings Update(AliasSettings settings) { throw new NotSupportedException(); }
        public FileExtension AddFileExtension(FileExtension extension) { throw new NotSupportedException(); }
        public void DeleteExtension(long extensionId) { throw new NotSupportedException(); }
        public FileExtension GetExtension(long extensionId) { throw new NotSupportedException(); }
        public List<FileExtension> GetAllExtensions() { throw new NotSupportedException(); }
        public List<FileExtension> GetAllExtensions(long siteID) { throw new NotSupportedException(); }
        public List<string> GetAllExtensionsOnly() { throw new NotSupportedException(); }
        public List<string> GetAllExtensionsOnly(long siteID) { throw new NotSupportedException(); }
        public void ClearCache(string segmentkey) { throw new NotSupportedException(); }

        // IAliasGenerator
        public void SourceDeleted(long sourceId, int languageId, EkEnumeration.AliasRuleType sourceType) { Record("SourceDeleted", sourceId, languageId, sourceType); }
        /// <summary>
        /// The argument order follows each method's signature, so SourceModified records the type
        /// before the language, while SourceDeleted records the language first.
        /// </summary>
        public void SourceModified(long sourceId, EkEnumeration.AliasRuleType sourceType, int languageId) { Record("SourceModified", sourceId, sourceType, languageId); }
        public void AssignedToSource(long sourceId, EkEnumeration.AliasRuleType sourceType, long targetId, int languageId) { Record("AssignedToSource", sourceId, sourceType, targetId, languageId); }
        public void SourceReassigned(EkEnumeration.AliasRuleType sourceType, long targetId, int languageId) { Record("SourceReassigned", sourceType, targetId, languageId); }
        public void RemovedFromSource(long sourceId, EkEnumeration.AliasRuleType sourceType, long targetId, int languageId) { Record("RemovedFromSource", sourceId, sourceType, targetId, languageId); }
        public void UpdateContentTemplateForAliases(long sourceId, int languageId) { Record("UpdateContentTemplateForAliases", sourceId, languageId); }
        public void UpdateSiteIdForAliasMove(long folderId) { Record("UpdateSiteIdForAliasMove", folderId); }
        public void TargetModifed(long targetId, int languageId, EkEnumeration.TargetType targetType) { Record("TargetModifed", targetId, languageId, targetType); }
        /// <summary>
        /// Records only the rule's Id, while the three-argument overload records three values. The
        /// tests tell the two overloads apart by the length of the array.
        /// </summary>
        public void TriggerFullRebuild(AliasRuleData data) { Record("TriggerFullRebuild", data.Id); }
        public void TriggerFullRebuild(long sourceId, EkEnumeration.AliasRuleType sourceType, int languageId) { Record("TriggerFullRebuild", sourceId, sourceType, languageId); }
        /// <summary>
        /// This Delete belongs to IAliasGenerator and is recorded. The one-argument Delete of
        /// IAliasRuleManager throws.
        /// </summary>
        public void Delete(long targetId, EkEnumeration.TargetType type, int languageId) { Record("Delete", targetId, type, languageId); }

        // IAliasRuleManager
        public AliasRuleData Add(AliasRuleData data) { throw new NotSupportedException(); }
        /// <summary>
        /// Records the rule's Id and its IsEnabled at the time of the call, then returns the same
        /// object.
        /// </summary>
        public AliasRuleData Update(AliasRuleData data) { Record("Update", data.Id, data.IsEnabled); return data; }
        public void Delete(long id) { throw new NotSupportedException(); }
        public void DeleteAliases(long ConfigId) { Record("DeleteAliases", ConfigId); }
        public void DisableAliases(long ConfigId) { Record("DisableAliases", ConfigId); }
        public void EnableAliases(long ConfigId) { Record("EnableAliases", ConfigId); }
        /// <summary>
        /// Explicit, because IAliasRuleManager and IAliasManager both declare GetItem(long) with
        /// different return types.
        /// </summary>
        AliasRuleData IAliasRuleManager.GetItem(long ConfigId) { throw new NotSupportedException(); }
        /// <summary>
        /// Stores the criteria for the tests to inspect and returns the shared Rules list itself
        /// for any criteria. No filtering is done, so a test adds only the rules its query should
        /// match.
        /// </summary>
        public List<AliasRuleData> GetList(AliasRuleCriteria criteria) { Queries.Add(criteria); return Rules; }
        public List<AliasRuleData> GetList(long SourceId, EkEnumeration.AliasRuleType type, long siteId, int languageId) { throw new NotSupportedException(); }
        public void DisableAll() { throw new NotSupportedException(); }
        public AliasRuleData validate(AliasRuleData oldconfig, AliasRuleData newconfig, EkEnumeration.CRUDMode mode) { throw new NotSupportedException(); }
        public AliasRuleData validate(AliasRuleData oldconfig, AliasRuleData newconfig, EkEnumeration.CRUDMode mode, EkRequestInformation requestInformation = null) { throw new NotSupportedException(); }

        // IAliasManager
        public AliasData GetTarget(Uri url, long LanguageId) { throw new NotSupportedException(); }
        public AliasData Add(AliasData data) { throw new NotSupportedException(); }
        public AliasData Update(AliasData data) { throw new NotSupportedException(); }
        public void DeleteAll() { throw new NotSupportedException(); }
        AliasData IAliasManager.GetItem(long AliasId) { throw new NotSupportedException(); }
        public List<AliasData> GetList(AliasCriteria criteria) { throw new NotSupportedException(); }
        public List<AliasData> GetListRef(ref AliasCriteria criteria) { throw new NotSupportedException(); }
        public AliasData GetAlias(long TargetId, int LanguageId, EkEnumeration.TargetType targetType) { throw new NotSupportedException(); }
        public void SetDefault(long TargetId, int LanguageId, EkEnumeration.TargetType targetType, long defaultAliasId) { throw new NotSupportedException(); }
        public bool IsValidJallavikAlias(string AliasName) { throw new NotSupportedException(); }
        /// <summary>
        /// isRestored is recorded as well, so a caller that omits it shows up as false.
        /// </summary>
        public void UpdateAliasForContentExpire(long theTargetId, int theLanguageId, bool isRestored = false) { Record("UpdateAliasForContentExpire", theTargetId, theLanguageId, isRestored); }
    }
}
