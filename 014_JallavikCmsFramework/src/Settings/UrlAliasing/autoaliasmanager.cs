/*
 * Converts CMS URL alias rules between the older Common.UrlAliasAutoData shape and the
 * AliasRuleData shape that the rule manager works with, and resolves alias URLs to their targets.
 * Add, Update, GetItem and GetList each convert their input to the new shape and call the rule
 * manager. They then convert each result back through ConvertNewRuleToOld, which fills display
 * fields from taxonomy and extension lookups. GetList also rebuilds a whole criteria object,
 * mapping each AutoAliasProperty field through convertProperty. GetTarget builds an absolute Uri
 * and asks the request manager for the stored target in the current content language. Service
 * objects are created once per instance from RequestInformation and reused after that.
 */
#region Using

#region System

using System;
using System.Collections.Generic;
#endregion

#region Jallavik
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;
using Jallavik.Cms.Framework;
using Jallavik.Cms.Settings.UrlAliasing;
#endregion

#endregion

namespace Jallavik.Cms.Framework.Settings.UrlAliasing
{
    /// <summary>
    /// Derives from CmsApi with itself as the type argument; the ApiAccessMode constructor hands
    /// the mode to the base, and the parameterless one relies on the base default.
    /// </summary>
    public class AutoAliasManager : CmsApi<AutoAliasManager>
    {
        #region Constructors
        public AutoAliasManager() { }
        public AutoAliasManager(ApiAccessMode mode) : base(mode) { }
        #endregion
        #region Members
        /// <summary>
        /// Cached alias manager, null until GetAliasManager first reads it.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.IAliasManager m_EkUrlAliasManualBL;
        private Jallavik.Cms.Settings.UrlAliasing.IAliasRuleManager _aliasRuleManager;
        private Jallavik.Cms.Settings.UrlAliasing.IUrlRequestManager _requestManager;
        #endregion
        #region Properties
        /// <summary>
        /// Creates the alias manager from ObjectFactory with this instance's RequestInformation on
        /// the first read and returns that same object on later reads. There is no locking, so
        /// concurrent first reads on a shared instance may each create one.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.IAliasManager GetAliasManager
        {

            get
            {
                if (m_EkUrlAliasManualBL == null)
                {
                    m_EkUrlAliasManualBL = Cms.ObjectFactory.GetAliasManager(RequestInformation);
                }
                return m_EkUrlAliasManualBL;
            }
        }

        /// <summary>
        /// Same lazy pattern for the rule manager, which every rule CRUD and list method in this
        /// class goes through.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.IAliasRuleManager GetRuleManager
        {

            get
            {
                if (_aliasRuleManager == null)
                {
                    _aliasRuleManager = Cms.ObjectFactory.GetAliasRuleManager(RequestInformation);
                }
                return _aliasRuleManager;
            }
        }

        /// <summary>
        /// Same lazy pattern for the request manager that both GetTarget overloads use.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.IUrlRequestManager GetRequestManager
        {

            get
            {
                if (_requestManager == null)
                {
                    _requestManager = Cms.ObjectFactory.GetURLRequestManager(RequestInformation);
                }
                return _requestManager;
            }
        }
        #endregion

        #region Methods
        #region Add
        /// <summary>
        /// The method stores a new rule for content/catalog alias
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public Common.UrlAliasAutoData Add(Common.UrlAliasAutoData data)
        {
            // The caller's object is neither changed nor returned. The input is rebuilt as
            // AliasRuleData, and the stored result comes back as a new UrlAliasAutoData whose
            // ExcludedPath, FileExtension, SelectedPath and SourceName are filled from lookups.
            return ConvertNewRuleToOld(GetRuleManager.Add(ConvertOldRuleToNew(data)));
        }
        #endregion
        #region Update
        /// <summary>
        /// Updates the alias rule data for a given rule id
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public Common.UrlAliasAutoData Update(Common.UrlAliasAutoData data)
        {
            // Same round trip as Add; the rule to change is identified by data.Id, which
            // ConvertOldRuleToNew copies across.
            return ConvertNewRuleToOld(GetRuleManager.Update(ConvertOldRuleToNew(data)));
        }
        #endregion
        #region Delete
        /// <summary>
        /// Deletes the alias rule with the given rule id
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
            // The id goes straight to the rule manager because deleting needs no shape conversion.
            GetRuleManager.Delete(id);
        }
        #endregion
        #region GetItem
        public Common.UrlAliasAutoData GetItem(long id)
        {
            // The rule manager's result goes straight into ConvertNewRuleToOld, which reads its
            // Name first, so a null result throws NullReferenceException there.
            return ConvertNewRuleToOld(GetRuleManager.GetItem(id));
        }
        #endregion
        #region GetList
        public List<Common.UrlAliasAutoData> GetList(AutoAliasCriteria criteria)
        {
            List<Common.UrlAliasAutoData> list = new List<Common.UrlAliasAutoData>();
            // The criteria are rebuilt field by field because the new criteria are keyed by
            // AliasRuleProperty instead of AutoAliasProperty; a null criteria throws
            // NullReferenceException on the first field read.
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleCriteria newCriteria = new Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleCriteria();

            // A field with no case in convertProperty comes through as
            // AliasRuleProperty.AliasData, so aggregation, grouping or ordering on such a field
            // uses that value.
            newCriteria.AggregateField = this.convertProperty(criteria.AggregateField);

            newCriteria.Condition = criteria.Condition;

            // Each group is copied with its own Condition and converted filters, in the same order
            // as the old criteria.
            foreach (CriteriaFilterGroup<Jallavik.Cms.UrlAliasing.AutoAliasProperty> old in criteria.FilterGroups)
            {
                newCriteria.FilterGroups.Add(this.convertFilterGroup(old));
            }

            // Only the filters of the required group are copied, added to the required group that
            // newCriteria already holds.
            foreach (CriteriaFilter<Jallavik.Cms.UrlAliasing.AutoAliasProperty> old in criteria.RequiredFilterGroup.Filters)
            {
                newCriteria.RequiredFilterGroup.Filters.Add(this.convertFilter(old));
            }

            foreach (CriteriaFilter<Jallavik.Cms.UrlAliasing.AutoAliasProperty> old in criteria.Filters)
            {
                newCriteria.Filters.Add(this.convertFilter(old));
            }

            newCriteria.GroupByField = this.convertProperty(criteria.GroupByField);

            newCriteria.GroupByOperation = criteria.GroupByOperation;

            newCriteria.OrderByDirection = criteria.OrderByDirection;

            newCriteria.OrderByField = this.convertProperty(criteria.OrderByField);

            // Paging info, the operation and direction values and the raw RequiredFilterSql are
            // assigned across unchanged.
            newCriteria.PagingInfo = criteria.PagingInfo;

            newCriteria.RequiredFilterSql = criteria.RequiredFilterSql;

            newCriteria.UseAggregation = criteria.UseAggregation;

            // Each rule is converted in turn, and every conversion makes two taxonomy lookups
            // and one extension lookup.
            foreach (var item in GetRuleManager.GetList(newCriteria))
            {
                list.Add(this.ConvertNewRuleToOld(item));
            }

            // An empty result from the rule manager gives an empty list, not null.
            return list;
        }
        #endregion
        #region GetTarget
        
        public string GetTarget(string urlAlias, string host)
        {
            // The empty string is the not-found result, returned when no alias matches or the
            // match has no TargetURL.
            string str = "";
            // The alias is appended after one slash, so host must be an absolute address with a
            // scheme or the Uri constructor throws UriFormatException; a host already ending in a
            // slash gives a doubled slash in the path.
            var uri = new Uri(host + "/" + urlAlias);
            // The lookup uses the current request's ContentLanguage, so the same alias can resolve
            // differently per language.
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData aDat = GetRequestManager.GetTarget(uri, RequestInformation.ContentLanguage);
            if (aDat != null && !string.IsNullOrEmpty(aDat.TargetURL))
            {
                str = aDat.TargetURL;
            }
            return str;
        }

        /// <summary>
        /// Builds the same Uri and gives the same empty-string fallback as the overload above.
        /// </summary>
        public string GetTarget(string urlAlias, string host, Common.EkEnumeration.AutoAliasType autoAliasType)
        {
            string str = "";
            var uri = new Uri(host + "/" + urlAlias);
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData aDat = GetRequestManager.GetTarget(uri, RequestInformation.ContentLanguage);
            if (aDat != null && !string.IsNullOrEmpty(aDat.TargetURL))
            {
                str = aDat.TargetURL;
            }
            return str;
        }
        #endregion
        #region ClearCache
        
        public void ClearCache()
        {
            // Clears the settings manager's cache entries under this fixed segment key so later
            // alias reads reload. A fresh settings manager is fetched from ObjectFactory on each
            // call instead of a cached one.
            ObjectFactory.GetAliasSettingsManager(RequestInformation).ClearCache("Segment:Jallavik:UrlAliasing");
        }
        #endregion
        #endregion
        #region Helper Methods
        /// <summary>
        /// Builds a new UrlAliasAutoData from a stored rule; each call costs two taxonomy lookups
        /// and one extension lookup, repeated by GetList for every rule.
        /// </summary>
        private Common.UrlAliasAutoData ConvertNewRuleToOld(Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleData aliasRuleData)
        {
            Jallavik.Cms.Settings.UrlAliasing.IAliasSettingsManager asm = Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation);
            Jallavik.Cms.Organization.ITaxonomyManager taxMan = Jallavik.Cms.ObjectFactory.GetTaxonomyManager(RequestInformation);
            Common.UrlAliasAutoData oldAlias = new Common.UrlAliasAutoData();
            oldAlias.AliasName = aliasRuleData.Name;
            Common.EkEnumeration.AliasRuleType type = aliasRuleData.Type;
            // Automatic maps to Automatic and Manual to Default; any other rule type leaves
            // AutoAliasType at its default value.
            switch (type)
            {
                case Jallavik.Cms.Common.EkEnumeration.AliasRuleType.Automatic:
                    oldAlias.AutoAliasType = Common.EkEnumeration.AutoAliasType.Automatic;
                    break;
                case Jallavik.Cms.Common.EkEnumeration.AliasRuleType.Manual:
                    oldAlias.AutoAliasType = Common.EkEnumeration.AutoAliasType.Default;
                    break;
            }
            // GetItem is called with whatever ids the rule holds; a null result leaves the
            // matching field at its default value.
            var excludedPathItem = taxMan.GetItem(aliasRuleData.ExcludedPathId);
            if (excludedPathItem != null)
            {
                oldAlias.ExcludedPath = excludedPathItem.Path;
            }
            var extensionItem = asm.GetExtension(aliasRuleData.FileExtensionId);
            if (extensionItem != null)
            {
                oldAlias.FileExtension = extensionItem.Extension;
            }
            oldAlias.Id = aliasRuleData.Id;
            oldAlias.SiteId = aliasRuleData.SiteId;
            oldAlias.SourceId = aliasRuleData.SourceId;
            oldAlias.IsEnabled = aliasRuleData.IsEnabled;
            oldAlias.LanguageId = aliasRuleData.LanguageId;
            // PageTypeId is copied into PageNameType with no conversion.
            oldAlias.PageNameType = aliasRuleData.PageTypeId;
            // The SourceId lookup gives its Name to SelectedPath and its Path to SourceName; a
            // null result leaves both at their default value.
            var sourceItem = taxMan.GetItem(aliasRuleData.SourceId);
            if (sourceItem != null)
            {
                oldAlias.SelectedPath = sourceItem.Name;
                oldAlias.SourceName = sourceItem.Path;
            }
            oldAlias.SourceParmName = aliasRuleData.SourceParamName;
            return oldAlias;
        }

        /// <summary>
        /// Builds the AliasRuleData sent to the rule manager from the legacy object; any field it
        /// does not assign stays at its AliasRuleData default.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleData ConvertOldRuleToNew(Common.UrlAliasAutoData aliasData)
        {
            Jallavik.Cms.Settings.UrlAliasing.IAliasSettingsManager asm = Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation);
            Jallavik.Cms.Organization.ITaxonomyManager taxMan = Jallavik.Cms.ObjectFactory.GetTaxonomyManager(RequestInformation);
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleData ruleData = new Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleData();
            ruleData.Id = aliasData.Id;
            ruleData.IsEnabled = aliasData.IsEnabled;
            ruleData.LanguageId = aliasData.LanguageId;
            ruleData.Name = aliasData.AliasName;
            Common.EkEnumeration.AutoAliasType autoAliastype = aliasData.AutoAliasType;
            // Inverse of the mapping in ConvertNewRuleToOld: Automatic stays Automatic and Default
            // becomes Manual; other values leave Type at its default.
            switch (autoAliastype)
            {
                case Common.EkEnumeration.AutoAliasType.Automatic:
                    ruleData.Type = Jallavik.Cms.Common.EkEnumeration.AliasRuleType.Automatic;
                    break;
                case Common.EkEnumeration.AutoAliasType.Default:
                    ruleData.Type = Jallavik.Cms.Common.EkEnumeration.AliasRuleType.Manual;
                    break;
            }
            ruleData.PageTypeId = aliasData.PageNameType;
            ruleData.SiteId = aliasData.SiteId;
            ruleData.SourceId = aliasData.SourceId;
            ruleData.SourceParamName = aliasData.SourceParmName;
            // Every rule passed through here gets SmartSearch as its TargetTemplateSource.
            ruleData.TargetTemplateSource = Jallavik.Cms.Common.EkEnumeration.TargetTemplateSource.SmartSearch;

            return ruleData;
        }

        /// <summary>
        /// Splits a stored alias into a name and an extension. An alias ending in a slash uses the
        /// slash as its extension: "news/" has its last slash at index 4, so AliasName becomes
        /// "news". Otherwise the text from the last dot onward is the extension: "page.aspx" has
        /// its last dot at 4, giving ".aspx" and "page".
        /// </summary>
        private Common.UrlAliasAutoData ConvertNewAliasToOld(Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData aliasData)
        {
            var contAPI = Jallavik.Cms.ObjectFactory.GetContent(RequestInformation);
            Common.UrlAliasAutoData oldAlias = new Common.UrlAliasAutoData();
            oldAlias.Id = aliasData.Id;
            oldAlias.AliasName = aliasData.Alias;
            oldAlias.ContentId = aliasData.TargetId;
            oldAlias.LanguageId = aliasData.LanguageId;
            // A null alias throws NullReferenceException at EndsWith. An alias with no trailing
            // slash and no dot, the empty string included, makes LastIndexOf return -1, and
            // Substring then throws ArgumentOutOfRangeException.
            string slashAlias = aliasData.Alias.EndsWith("/") ? "/" : "";
            if (slashAlias.Length > 0)
            {
                oldAlias.FileExtension = slashAlias;
                var noslashAlias = aliasData.Alias.Substring(0, aliasData.Alias.LastIndexOf("/"));
                // noslashAlias is exactly as long as the index taken from the full alias, so this
                // Substring returns noslashAlias whole.
                oldAlias.AliasName = noslashAlias.Substring(0, aliasData.Alias.LastIndexOf("/"));
            }
            else
            {
                oldAlias.FileExtension = aliasData.Alias.Substring(aliasData.Alias.LastIndexOf("."));
                oldAlias.AliasName = aliasData.Alias.Substring(0, aliasData.Alias.LastIndexOf("."));
            }
            oldAlias.IsEnabled = aliasData.IsEnabled;
            oldAlias.SiteId = aliasData.SiteId;
            oldAlias.Target = aliasData.TargetURL;
            Common.EkEnumeration.AliasRuleType ruletype = aliasData.Type;
            switch (ruletype)
            {
                case Jallavik.Cms.Common.EkEnumeration.AliasRuleType.Automatic:
                    oldAlias.AutoAliasType = Common.EkEnumeration.AutoAliasType.Automatic;
                    break;
                case Jallavik.Cms.Common.EkEnumeration.AliasRuleType.Manual:
                    oldAlias.AutoAliasType = Common.EkEnumeration.AutoAliasType.Default;
                    break;
            }
            return oldAlias;
        }

        #region Helpers

        /// <summary>
        /// Maps each listed AutoAliasProperty to the AliasRuleProperty of the same meaning,
        /// including AliasName to Name, ID to Id and IsEnable to IsEnabled; any value without a
        /// case falls back to AliasRuleProperty.AliasData.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty convertProperty(Jallavik.Cms.UrlAliasing.AutoAliasProperty oldProperty)
        {
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.AliasData;
            switch (oldProperty)
            {
                case Jallavik.Cms.UrlAliasing.AutoAliasProperty.ExcludedPathId:
                    newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.ExcludedPathId;
                    break;
                case Jallavik.Cms.UrlAliasing.AutoAliasProperty.FileExtensionId:
                    newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.FileExtensionId;
                    break;
                case Jallavik.Cms.UrlAliasing.AutoAliasProperty.ID:
                    newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.Id;
                    break;
                case Jallavik.Cms.UrlAliasing.AutoAliasProperty.SourceParamName:
                    newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.SourceParamName;
                    break;
                case Jallavik.Cms.UrlAliasing.AutoAliasProperty.Type:
                    newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.Type;
                    break;
                case Jallavik.Cms.UrlAliasing.AutoAliasProperty.AliasName:
                    newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.Name;
                    break;
                case Jallavik.Cms.UrlAliasing.AutoAliasProperty.IsEnable:
                    newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.IsEnabled;
                    break;
                case Jallavik.Cms.UrlAliasing.AutoAliasProperty.IsDefault:
                    newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.IsDefault;
                    break;
                case Jallavik.Cms.UrlAliasing.AutoAliasProperty.LanguageId:
                    newProperty = Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty.LanguageId;
                    break;
            }
            return newProperty;
        }

        /// <summary>
        /// Builds a new filter whose field is mapped through convertProperty; Operator and Value
        /// are assigned unchanged.
        /// </summary>
        private CriteriaFilter<Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty> convertFilter(CriteriaFilter<Jallavik.Cms.UrlAliasing.AutoAliasProperty> oldFilter)
        {
            CriteriaFilter<Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty> newFilter = new CriteriaFilter<Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty>()
            {
                Field = this.convertProperty(oldFilter.Field),
                Operator = oldFilter.Operator,
                Value = oldFilter.Value
            };

            return newFilter;
        }

        /// <summary>
        /// Rebuilds one group with the same Condition and each of its filters converted in order;
        /// an empty group yields an empty group.
        /// </summary>
        private CriteriaFilterGroup<Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty> convertFilterGroup(CriteriaFilterGroup<Jallavik.Cms.UrlAliasing.AutoAliasProperty> oldGroup)
        {
            CriteriaFilterGroup<Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty> newGroup = new CriteriaFilterGroup<Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasRuleProperty>();
            newGroup.Condition = oldGroup.Condition;
            foreach (CriteriaFilter<Jallavik.Cms.UrlAliasing.AutoAliasProperty> oldFilter in oldGroup.Filters)
            {
                newGroup.Filters.Add(this.convertFilter(oldFilter));
            }

            return newGroup;
        }
        #endregion
        #endregion
    }
}
