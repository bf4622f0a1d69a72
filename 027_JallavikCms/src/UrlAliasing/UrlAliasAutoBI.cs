/*
 * Adapts automatic URL alias rules and generated aliases from the managers returned by
 * ObjectFactory to the older UrlAliasAutoData shape. Read methods build an AliasRuleCriteria or
 * AliasCriteria, hand it to a manager, and pass each returned record through one of three private
 * converters. The alias, rule and request managers are created on first use from the request
 * information given to the constructor, then reused for the life of the instance. Writes run the
 * other way: ConvertOldRuleToNew builds an AliasRuleData, the rule manager stores it, and the
 * stored result is converted back for the caller.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Organization;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Content;
using Jallavik.Cms.Settings;

namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>
    /// Business layer object for working with automatic URL alias rules.
    /// </summary>
    public class UrlAliasAutoBI
    {
        //getting Settings
        private IAliasManager m_EkUrlAliasManualBL;
        /// <summary>
        /// Cached rule manager, null until GetRuleManager is first read; it serves rule reads,
        /// writes and enable or disable changes.
        /// </summary>
        private IAliasRuleManager _aliasRuleManager;
        /// <summary>
        /// Cached request manager, null until GetRequestManager is first read; only the GetTarget
        /// overloads use it.
        /// </summary>
        private IUrlRequestManager _requestManager;

        /// <summary>
        /// Request information passed to every ObjectFactory call, whose ContentLanguage also picks
        /// the language in GetTarget, GetListForContent and GetItemForContent.
        /// </summary>
        private EkRequestInformation _RequestInfo;
        #region Constructor

        /// <summary>
        /// Only stores the request information and creates no managers, so nothing here checks the
        /// argument; it is first used when a manager or the content language is read.
        /// </summary>
        public UrlAliasAutoBI(EkRequestInformation requestInformation)
        {
            _RequestInfo = requestInformation;
        }
        #endregion

        #region GetManagers

        /// <summary>
        /// Creates the alias manager on the first read and returns that same instance on every
        /// later read.
        /// </summary>
        private IAliasManager GetAliasManager
        {
            get
            {
                if (m_EkUrlAliasManualBL == null)
                {
                    m_EkUrlAliasManualBL = ObjectFactory.GetAliasManager(_RequestInfo);
                }
                return m_EkUrlAliasManualBL;
            }
        }
        /// <summary>
        /// Same lazy pattern as GetAliasManager, for the rule manager.
        /// </summary>
        private IAliasRuleManager GetRuleManager
        {
            get
            {
                if (_aliasRuleManager == null)
                {
                    _aliasRuleManager = ObjectFactory.GetAliasRuleManager(_RequestInfo);
                }
                return _aliasRuleManager;
            }
        }
        /// <summary>
        /// Same lazy pattern as GetAliasManager, for the request manager.
        /// </summary>
        private IUrlRequestManager GetRequestManager
        {
            get
            {
                if (_requestManager == null)
                {
                    _requestManager = ObjectFactory.GetURLRequestManager(_RequestInfo);
                }
                return _requestManager;
            }
        }
        #endregion

        /// <summary>
        /// Joins host and alias with one slash into an absolute Uri, so host must carry a scheme or
        /// the Uri constructor throws UriFormatException. Returns "" when the request manager finds
        /// no alias data or the data has an empty target URL.
        /// </summary>
        public string GetTarget(string urlAlias, string host)
        {
            string TargetUrl = "";
            Uri thisUrl = new Uri(host + "/" + urlAlias);
            AliasData AliasData = GetRequestManager.GetTarget(thisUrl, _RequestInfo.ContentLanguage);
            if (AliasData != null && !string.IsNullOrEmpty(AliasData.TargetURL))
            {
                TargetUrl = AliasData.TargetURL;
            }
            return TargetUrl;
        }

        /// <summary>
        /// Resolves the alias exactly as the two-argument overload does, in the request's current
        /// content language.
        /// </summary>
        public string GetTarget(string urlAlias, string host, EkEnumeration.AutoAliasType autoAliasType)
        {
            string TargetUrl = "";
            Uri thisUrl = new Uri(host + "/" + urlAlias);
            AliasData AliasData = GetRequestManager.GetTarget(thisUrl, _RequestInfo.ContentLanguage);
            if (AliasData != null && !string.IsNullOrEmpty(AliasData.TargetURL))
            {
                TargetUrl = AliasData.TargetURL;
            }
            return TargetUrl;
        }

        /// <summary>
        /// Loads the rule by id and converts it, so each call also costs the taxonomy and extension
        /// lookups done in ConvertNewRuleToOld.
        /// </summary>
        public UrlAliasAutoData GetItem(long autoId)
        {
            return ConvertNewRuleToOld(GetRuleManager.GetItem(autoId));
        }

        /// <summary>
        /// Returns rules with an id above zero whose type is Path or Taxonomy (the OR group), in
        /// the page the caller asks for.
        /// </summary>
        public List<UrlAliasAutoData> GetList(PagingInfo paging, EkEnumeration.AutoAliasOrderBy orderBy)
        {
            List<UrlAliasAutoData> theList = new List<UrlAliasAutoData>();
            AliasRuleCriteria Criteria = new AliasRuleCriteria();
            Criteria.AddFilter(AliasRuleProperty.Id, CriteriaFilterOperator.GreaterThan, 0);
            CriteriaFilterGroup<AliasRuleProperty> grp = new CriteriaFilterGroup<AliasRuleProperty>();
            grp.Condition = LogicalOperation.Or;
            grp.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Path);
            grp.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Taxonomy);
            Criteria.FilterGroups.Add(grp);
            Criteria.PagingInfo = paging;
            // Maps the caller's order choice to a rule property; any value not listed leaves
            // OrderByField at the AliasRuleCriteria default.
            switch (orderBy)
            {
                case EkEnumeration.AutoAliasOrderBy.Alias:
                    Criteria.OrderByField = AliasRuleProperty.Name;
                    break;
                case EkEnumeration.AutoAliasOrderBy.Priority:
                    Criteria.OrderByField = AliasRuleProperty.LanguageId;
                    break;
                case EkEnumeration.AutoAliasOrderBy.Source:
                    Criteria.OrderByField = AliasRuleProperty.SourceId;
                    break;
                case EkEnumeration.AutoAliasOrderBy.Type:
                    Criteria.OrderByField = AliasRuleProperty.Type;
                    break;
                default:
                    break;
            }

            // Each returned rule is converted one at a time, so a page of n rules makes n
            // conversions, each with its own manager lookups.
            List<AliasRuleData> ItemList = GetRuleManager.GetList(Criteria);

            foreach (AliasRuleData aliasRuleData in ItemList)
            {
                theList.Add(ConvertNewRuleToOld(aliasRuleData));
            }

            return theList;
        }

        /// <summary>
        /// Same as the first overload, narrowed to one site and language. The type group here
        /// admits the same Path and Taxonomy rule types as the first overload.
        /// </summary>
        public List<UrlAliasAutoData> GetList(PagingInfo paging, long siteId, int contentLanguage, EkEnumeration.AutoAliasSearchField field, string value, EkEnumeration.AutoAliasOrderBy orderBy)
        {
            List<UrlAliasAutoData> theList = new List<UrlAliasAutoData>();
            AliasRuleCriteria Criteria = new AliasRuleCriteria();
            Criteria.AddFilter(AliasRuleProperty.Id, CriteriaFilterOperator.GreaterThan, 0);
            // These two filters narrow the result to the given site and content language,
            // alongside the id and type filters.
            Criteria.AddFilter(AliasRuleProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);
            Criteria.AddFilter(AliasRuleProperty.LanguageId, CriteriaFilterOperator.EqualTo, contentLanguage);
            CriteriaFilterGroup<AliasRuleProperty> grp = new CriteriaFilterGroup<AliasRuleProperty>();
            grp.Condition = LogicalOperation.Or;
            grp.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Path);
            grp.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Taxonomy);
            Criteria.FilterGroups.Add(grp);

            // A second OR group, separate from the type group, holds the search conditions.
            CriteriaFilterGroup<AliasRuleProperty> searchGroup = new CriteriaFilterGroup<AliasRuleProperty>();
            searchGroup.Condition = LogicalOperation.Or;
            // The search value is applied only when field is Source. For any other field searchGroup is
            // added with no filters.
            if (field == EkEnumeration.AutoAliasSearchField.Source) {
                searchGroup.AddFilter(AliasRuleProperty.SourceId, CriteriaFilterOperator.Contains, value);
                searchGroup.AddFilter(AliasRuleProperty.SourceParamName, CriteriaFilterOperator.Contains, value);
                searchGroup.AddFilter(AliasRuleProperty.SourceId, CriteriaFilterOperator.Contains, value);
                searchGroup.AddFilter(AliasRuleProperty.SortOrder, CriteriaFilterOperator.Contains, value);
            }
            Criteria.FilterGroups.Add(searchGroup);
            Criteria.PagingInfo = paging;
            // Same order mapping as the first overload.
            switch (orderBy)
            {
                case EkEnumeration.AutoAliasOrderBy.Alias:
                    Criteria.OrderByField = AliasRuleProperty.Name;
                    break;
                case EkEnumeration.AutoAliasOrderBy.Priority:
                    Criteria.OrderByField = AliasRuleProperty.LanguageId;
                    break;
                case EkEnumeration.AutoAliasOrderBy.Source:
                    Criteria.OrderByField = AliasRuleProperty.SourceId;
                    break;
                case EkEnumeration.AutoAliasOrderBy.Type:
                    Criteria.OrderByField = AliasRuleProperty.Type;
                    break;
                default:
                    break;
            }
            // As in the first overload, every returned rule passes through ConvertNewRuleToOld.
            List<AliasRuleData> ItemList = GetRuleManager.GetList(Criteria);

            foreach (AliasRuleData aliasRuleData in ItemList)
            {
                theList.Add(ConvertNewRuleToOld(aliasRuleData));
            }

            return theList;
        }
        /// <summary>
        /// Looks up aliases whose original target is this content id, in the given language and of
        /// Path type, and returns the Alias of the first one the manager returns, or "" when the
        /// list is null or empty.
        /// </summary>
        public string GetFolderItem(long contentId, int contentLanguage)
        {
            string itemAlias = "";
            List<AliasData> theList = new  List<AliasData>();
            AliasCriteria Criteria = new AliasCriteria();
            Criteria.AddFilter(AliasProperty.OriginalTargetId, CriteriaFilterOperator.EqualTo, contentId);
            Criteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, contentLanguage);
            Criteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Path);
            // A new PagingInfo is used with its defaults instead of a caller's paging.
            Criteria.PagingInfo = new PagingInfo();
            theList = GetAliasManager.GetList(Criteria);
            if (theList != null && theList.Count > 0)
            {
                itemAlias = theList[0].Alias;
            }

            return itemAlias;
        }
        /// <summary>
        /// Uses the same Path-type filter as GetFolderItem but converts every match with
        /// ConvertNewAliasToOld instead of returning one alias string.
        /// </summary>
        public List<UrlAliasAutoData> GetFolderList(long contentId, int contentLanguage)
        {
            List<UrlAliasAutoData> theCollection = new List<UrlAliasAutoData>();
            List<AliasData> theList = new List<AliasData>();
            AliasCriteria Criteria = new AliasCriteria();
            Criteria.AddFilter(AliasProperty.OriginalTargetId, CriteriaFilterOperator.EqualTo, contentId);
            Criteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, contentLanguage);
            Criteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Path);
            Criteria.PagingInfo = new PagingInfo();
            theList = GetAliasManager.GetList(Criteria);
            GetAliasManager.GetList(Criteria);
            foreach (AliasData aliasData in theList)
            {
                theCollection.Add(ConvertNewAliasToOld(aliasData));
            }
            return theCollection;
        }
        /// <summary>
        /// Same lookup as GetFolderItem with the type filter set to Taxonomy; returns the first
        /// alias found or "".
        /// </summary>
        public string GetTaxonomyItem(long contentId, int contentLanguage)
        {
            string itemAlias = "";
            List<AliasData> theList = new List<AliasData>();
            AliasCriteria Criteria = new AliasCriteria();
            Criteria.AddFilter(AliasProperty.OriginalTargetId, CriteriaFilterOperator.EqualTo, contentId);
            Criteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, contentLanguage);
            Criteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Taxonomy);
            Criteria.PagingInfo = new PagingInfo();
            theList = GetAliasManager.GetList(Criteria);
            if (theList != null && theList.Count > 0)
            {
                itemAlias = theList[0].Alias;
            }
            return itemAlias;
        }
        /// <summary>
        /// Taxonomy counterpart of GetFolderList: every Taxonomy alias for the content id and
        /// language, each converted.
        /// </summary>
        public List<UrlAliasAutoData> GetTaxonomyList(long contentId, int contentLanguage) {
            List<UrlAliasAutoData> theCollection = new List<UrlAliasAutoData>();
            List<AliasData> theList = new List<AliasData>();
            AliasCriteria Criteria = new AliasCriteria();
            Criteria.AddFilter(AliasProperty.OriginalTargetId, CriteriaFilterOperator.EqualTo, contentId);
            Criteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, contentLanguage);
            Criteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Taxonomy);
            Criteria.PagingInfo = new PagingInfo();
            theList = GetAliasManager.GetList(Criteria);
            GetAliasManager.GetList(Criteria);
            foreach (AliasData aliasData in theList)
            {
                theCollection.Add(ConvertNewAliasToOld(aliasData));
            }
            return theCollection;
        }

        /// <summary>
        /// Takes the language from the request information, not a parameter, and accepts both
        /// Taxonomy and Path aliases through the OR group.
        /// </summary>
        public List<UrlAliasAutoData> GetListForContent(long contentId)
        {
            List<UrlAliasAutoData> theCollection = new List<UrlAliasAutoData>();
            List<AliasData> theList = new List<AliasData>();
            AliasCriteria Criteria = new AliasCriteria();
            Criteria.AddFilter(AliasProperty.OriginalTargetId, CriteriaFilterOperator.EqualTo, contentId);
            Criteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, _RequestInfo.ContentLanguage);
            CriteriaFilterGroup<AliasProperty> aliasgrp = new CriteriaFilterGroup<AliasProperty>();
            aliasgrp.Condition = LogicalOperation.Or;
            aliasgrp.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Taxonomy);
            aliasgrp.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Path);
            Criteria.FilterGroups.Add(aliasgrp);
            Criteria.PagingInfo = new PagingInfo();
            theList = GetAliasManager.GetList(Criteria);

            GetAliasManager.GetList(Criteria);
            foreach (AliasData aliasData in theList)
            {
                theCollection.Add(ConvertNewAliasToOld(aliasData));
            }
            return theCollection;
        }
        /// <summary>
        /// Uses the same criteria as GetListForContent and returns the Alias of the first entry in
        /// aliasDataCollection, or "" when that list is null or empty.
        /// </summary>
        public string GetItemForContent(long contentId)
        {
            List<UrlAliasAutoData> theCollection = new List<UrlAliasAutoData>();
            List<AliasData> theList = new List<AliasData>();
            AliasCriteria Criteria = new AliasCriteria();
            Criteria.AddFilter(AliasProperty.OriginalTargetId, CriteriaFilterOperator.EqualTo, contentId);
            Criteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, _RequestInfo.ContentLanguage);
            CriteriaFilterGroup<AliasProperty> aliasgrp = new CriteriaFilterGroup<AliasProperty>();
            aliasgrp.Condition = LogicalOperation.Or;
            aliasgrp.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Taxonomy);
            aliasgrp.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Path);
            Criteria.FilterGroups.Add(aliasgrp);
            Criteria.PagingInfo = new PagingInfo();
            theList = GetAliasManager.GetList(Criteria);
            List<AliasData> aliasDataCollection = GetAliasManager.GetList(Criteria);
            string ReturnValue = "";
            if (aliasDataCollection != null && aliasDataCollection.Count > 0)
            {
                ReturnValue = aliasDataCollection[0].Alias;
            }
            return ReturnValue;
        }

        /// <summary>
        /// Converts the input to a rule, lets the rule manager add it, and converts the stored rule
        /// back, so the result reflects what the manager returned.
        /// </summary>
        public UrlAliasAutoData Add(UrlAliasAutoData data, long userId)
        {
            return ConvertNewRuleToOld(GetRuleManager.Add(ConvertOldRuleToNew(data)));

        }

        /// <summary>
        /// Same round trip as Add, through the rule manager's Update.
        /// </summary>
        public UrlAliasAutoData Update(UrlAliasAutoData data, long userId)
        {

            return ConvertNewRuleToOld(GetRuleManager.Update(ConvertOldRuleToNew(data)));
        }

        /// <summary>
        /// Loads the current rule first so that all its other fields are written back unchanged,
        /// then sets only the enabled flag before updating.
        /// </summary>
        public UrlAliasAutoData Enable(long autoId, long userId)
        {
            AliasRuleData item = GetRuleManager.GetItem(autoId);
            item.IsEnabled = true;
            return ConvertNewRuleToOld(GetRuleManager.Update(item));
        }

        /// <summary>
        /// Same read, change and update sequence as Enable, clearing the flag.
        /// </summary>
        public UrlAliasAutoData Disable(long autoId, long userId)
        {
            AliasRuleData item = GetRuleManager.GetItem(autoId);
            item.IsEnabled = false;
            return ConvertNewRuleToOld(GetRuleManager.Update(item));
        }

        /// <summary>
        /// Removes the rule through the rule manager by its id.
        /// </summary>
        public void Delete(long autoId, long userId)
        {
            GetRuleManager.Delete(autoId);
        }

        /// <summary>
        /// Returns an empty list when the request is not licensed; otherwise returns every value of
        /// AutoAliasType via Utilities.EnumToList.
        /// </summary>
        public List<Jallavik.Cms.Common.EkEnumeration.AutoAliasType> GetAutoAliasTypes()
        {
            if (!Utilities.IsLicensed(_RequestInfo))
            {
                return new List<EkEnumeration.AutoAliasType>();
            }
            return Utilities.EnumToList<EkEnumeration.AutoAliasType>();
        }

        /// <summary>
        /// Unlike GetAutoAliasTypes there is no licence check: every value of AutoAliasNameType is
        /// always returned.
        /// </summary>
        public List<Jallavik.Cms.Common.EkEnumeration.AutoAliasNameType> GetAutoAliasNameTypes()
        {
            return Utilities.EnumToList<EkEnumeration.AutoAliasNameType>();
        }

        /// <summary>
        /// Gets a fresh settings manager for each call and clears the cache under one fixed segment
        /// key.
        /// </summary>
        public void ClearCache()
        {
            IAliasSettingsManager SettingsManager = ObjectFactory.GetAliasSettingsManager(_RequestInfo);
            SettingsManager.ClearCache("Segment:Jallavik:UrlAliasing");
        }

        /// <summary>
        /// Builds UrlAliasAutoData from a stored rule, fetching new settings and taxonomy managers
        /// on every call. A rule type other than Taxonomy or Path leaves AutoAliasType at its
        /// default value.
        /// </summary>
        private UrlAliasAutoData ConvertNewRuleToOld(AliasRuleData aliasRuleData)
        {
            IAliasSettingsManager SettingsManager = ObjectFactory.GetAliasSettingsManager(_RequestInfo);
            ITaxonomyManager TaxonomyManager = ObjectFactory.GetTaxonomyManager(_RequestInfo);
            UrlAliasAutoData aliasData = new UrlAliasAutoData();

            aliasData.AliasName = aliasRuleData.Name;

            switch (aliasRuleData.Type) {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    aliasData.AutoAliasType = EkEnumeration.AutoAliasType.Taxonomy;
                    break;
                case EkEnumeration.AliasRuleType.Path:
                    aliasData.AutoAliasType = EkEnumeration.AutoAliasType.Path;
                    break;
            }
            // The excluded path and file extension are looked up by id, and the property read on
            // each result throws if a lookup returns null.
            aliasData.ExcludedPath = TaxonomyManager.GetItem(aliasRuleData.ExcludedPathId).Path;
            aliasData.FileExtension = SettingsManager.GetExtension(aliasRuleData.FileExtensionId).Extension;
            aliasData.Id = aliasRuleData.Id;
            aliasData.IsEnabled = aliasRuleData.IsEnabled;
            aliasData.LanguageId = aliasRuleData.LanguageId;
            aliasData.PageNameType = aliasRuleData.PageTypeId;
            // The same source id is looked up twice: the taxonomy item's Name fills SelectedPath
            // and its Path fills SourceName.
            aliasData.SelectedPath = TaxonomyManager.GetItem(aliasRuleData.SourceId).Name;
            aliasData.SourceName = TaxonomyManager.GetItem(aliasRuleData.SourceId).Path;
            aliasData.SourceParmName = aliasRuleData.SourceParamName;

            return aliasData;
        }

        /// <summary>
        /// Copies id, enabled flag, language, name, type, page type, site, source id and parameter
        /// name into a new rule. An AutoAliasType other than Taxonomy or Path leaves Type at its
        /// default.
        /// </summary>
        private AliasRuleData ConvertOldRuleToNew(UrlAliasAutoData aliasData) {
            IAliasSettingsManager SettingsManager = ObjectFactory.GetAliasSettingsManager(_RequestInfo);
            ITaxonomyManager TaxonomyManager = ObjectFactory.GetTaxonomyManager(_RequestInfo);
            AliasRuleData aliasRuleData = new AliasRuleData();

            aliasRuleData.Id = aliasData.Id;
            aliasRuleData.IsEnabled = aliasData.IsEnabled;
            aliasRuleData.LanguageId = aliasData.LanguageId;
            aliasRuleData.Name = aliasData.AliasName;
            switch (aliasData.AutoAliasType)
            {
                case EkEnumeration.AutoAliasType.Taxonomy:
                    aliasRuleData.Type = EkEnumeration.AliasRuleType.Taxonomy;
                    break;
                case EkEnumeration.AutoAliasType.Path:
                    aliasRuleData.Type = EkEnumeration.AliasRuleType.Path;
                    break;
            }
            aliasRuleData.PageTypeId = aliasData.PageNameType;
            aliasRuleData.SiteId = aliasData.SiteId;
            aliasRuleData.SourceId = aliasData.SourceId;
            aliasRuleData.SourceParamName = aliasData.SourceParmName;

            // The template source is always set to Content, whatever the incoming data holds.
            aliasRuleData.TargetTemplateSource = EkEnumeration.TargetTemplateSource.Content;


            return aliasRuleData;
        }

        /// <summary>
        /// Converts a generated alias into UrlAliasAutoData and splits the alias text into a name
        /// and a file extension.
        /// </summary>
        private UrlAliasAutoData ConvertNewAliasToOld(AliasData aliasData)
        {
            IContentManager ContentManager = ObjectFactory.GetContent(_RequestInfo);
            UrlAliasAutoData UrlAliasAutoData = new UrlAliasAutoData();
            UrlAliasAutoData.Id = aliasData.Id;
            UrlAliasAutoData.AliasName = aliasData.Alias;
            UrlAliasAutoData.ContentId = aliasData.TargetId;
            UrlAliasAutoData.LanguageId = aliasData.LanguageId;

            // An alias ending in a slash keeps "/" as its extension. For "news/" the last slash is
            // at index 4, s becomes "news", and the second Substring(0, 4) leaves s unchanged
            // because s ends where that slash was.
            string sStrip = (aliasData.Alias.EndsWith("/") ? "/" : "");
            if (sStrip.Length > 0) {
                UrlAliasAutoData.FileExtension = sStrip;
                string s = aliasData.Alias.Substring(0, aliasData.Alias.LastIndexOf("/"));
                UrlAliasAutoData.AliasName = s.Substring(0, aliasData.Alias.LastIndexOf("/"));
            }
            else
            {
                // Any other alias is split at its last dot, so "news/item.aspx" gives extension
                // ".aspx" and name "news/item". An alias with no dot gives "" and the whole
                // alias, and a null alias throws before either branch.
                int dotIndex = aliasData.Alias.LastIndexOf(".");
                UrlAliasAutoData.FileExtension = dotIndex >= 0 ? aliasData.Alias.Substring(dotIndex) : "";
                UrlAliasAutoData.AliasName = dotIndex >= 0 ? aliasData.Alias.Substring(0, dotIndex) : aliasData.Alias;
            }

            // Enabled flag, site and target URL are copied straight across.
            UrlAliasAutoData.IsEnabled = aliasData.IsEnabled;
            UrlAliasAutoData.SiteId = aliasData.SiteId;
            UrlAliasAutoData.Target = aliasData.TargetURL;

            // Same type mapping as ConvertNewRuleToOld; other alias types leave AutoAliasType at
            // its default.
            switch (aliasData.Type)
            {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    UrlAliasAutoData.AutoAliasType = EkEnumeration.AutoAliasType.Taxonomy;
                    break;
                case EkEnumeration.AliasRuleType.Path:
                    UrlAliasAutoData.AutoAliasType = EkEnumeration.AutoAliasType.Path;
                    break;
            }

            return UrlAliasAutoData;
        }
    }
}
