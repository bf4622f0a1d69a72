/*
 * Maps between the AliasData records handled by the alias manager and the UrlAliasManualData
 * records returned to callers. Each public call either fetches an AliasData or builds an
 * AliasCriteria, sends it through a manager obtained lazily from ObjectFactory, and converts the
 * results with ConvertNewAliasToOld. Writes go the other way, through ConvertOldAliasToNew. Every
 * list query and the content-wide delete filter on the Manual alias rule type. Target lookup, file
 * extensions, site lists and cache clearing are passed on to the request, settings and site
 * managers, each built from the same request information.
 */
namespace Jallavik.Cms.UrlAliasing
{
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Library;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.Settings;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Site;

    /// <summary>
    /// Every manager this class creates, cached or per call, receives the request information given
    /// to the constructor, so an instance works under that one request context.
    /// </summary>
    public class UrlAliasManualBI
    {
        #region Members

        /// <summary>
        /// Backing field for GetAliasManager; it stays null until the property is first read.
        /// </summary>
        private IAliasManager m_EkUrlAliasManualBL;
        /// <summary>
        /// Backing field for GetRuleManager; it is filled on first access and reused afterwards.
        /// </summary>
        private IAliasRuleManager _aliasRuleManager;
        /// <summary>
        /// Backing field for GetRequestManager; GetTarget uses it to resolve an alias URL.
        /// </summary>
        private IUrlRequestManager _requestManager;
        /// <summary>
        /// This is passed to every ObjectFactory call. Its ContentLanguage also picks the language
        /// in GetTarget and GetDefaultAlias.
        /// </summary>
        private EkRequestInformation _RequestInfo;
        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="requestInformation"></param>
        public UrlAliasManualBI(EkRequestInformation requestInformation)
        {
            // Only stores the request information; no manager is created until a property first
            // reads it.
            _RequestInfo = requestInformation;
        }

        /// <summary>
        /// Gets the alias manager.
        /// </summary>
        /// <value>The get alias manager.</value>
        private IAliasManager GetAliasManager
        {
            get
            {
                // The factory runs at most once per instance, on the first read. Later calls get
                // the same manager object back.
                if (m_EkUrlAliasManualBL == null)
                {
                    m_EkUrlAliasManualBL = ObjectFactory.GetAliasManager(this._RequestInfo);
                }
                return m_EkUrlAliasManualBL;
            }
        }

        /// <summary>
        /// Gets the rule manager.
        /// </summary>
        /// <value>The get rule manager.</value>
        private IAliasRuleManager GetRuleManager
        {
            get
            {
                if (_aliasRuleManager == null)
                {
                    // Same lazy pattern as GetAliasManager: created once on first access, then
                    // reused.
                    _aliasRuleManager = ObjectFactory.GetAliasRuleManager(this._RequestInfo);
                }
                return _aliasRuleManager;
            }
        }

        /// <summary>
        /// Gets the request manager.
        /// </summary>
        /// <value>The get request manager.</value>
        private IUrlRequestManager GetRequestManager
        {
            get
            {
                if (_requestManager == null)
                {
                    // Same lazy pattern: built on first access from the stored request information
                    // and reused for later lookups.
                    _requestManager = ObjectFactory.GetURLRequestManager(this._RequestInfo);
                }
                return _requestManager;
            }
        }

        /// <summary>
        /// Gets the aliased request target.
        /// </summary>
        /// <param name="urlAlias"></param>
        /// <param name="host"></param>
        /// <returns></returns>
        public string GetTarget(string urlAlias, string host)
        {
            // Stays empty when the request manager finds no alias or the match has an empty target
            // URL, so callers get "" rather than null.
            string target = "";
            System.Uri URL;
            URL = new System.Uri(host + "/" + urlAlias);
            // The request's content language is cast to long to match the request manager's
            // signature.
            AliasData aliasData = this.GetRequestManager.GetTarget(URL, (long)_RequestInfo.ContentLanguage);
            if (aliasData != null && !string.IsNullOrEmpty(aliasData.TargetURL))
            {
                target = aliasData.TargetURL;
            }
            return target;
        }

        #region Alias Management

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="aliasId"></param>
        /// <returns></returns>
        public UrlAliasManualData GetItem(long aliasId)
        {
            // The fetched record goes straight into the conversion, which reads its fields and
            // looks up the target content's title.
            return this.ConvertNewAliasToOld(this.GetAliasManager.GetItem(aliasId));
        }

        /// <summary>
        /// Gets the default alias.
        /// </summary>
        /// <param name="contentId"></param>
        /// <returns></returns>
        public UrlAliasManualData GetDefaultAlias(long contentId)
        {
            // Looks up the alias for this content in the request's current content language, with
            // the target type fixed to Content.
            return this.ConvertNewAliasToOld(GetAliasManager.GetAlias(contentId, _RequestInfo.ContentLanguage, EkEnumeration.TargetType.Content));
        }

        /// <summary>
        /// Returns List of Manual Aliases
        /// </summary>
        /// <param name="paging"></param>
        /// <param name="orderBy"></param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            // Each converted record is appended in the order the alias manager returns them, which
            // follows the sort field chosen below.
            List<UrlAliasManualData> aliasList = new List<UrlAliasManualData>();
            AliasCriteria aliasCriteria = new AliasCriteria();
            // Base filters for this overload are a target state equal to 0 and the Manual rule
            // type. The site-based overload below adds its site filter on top of these.
            aliasCriteria.AddFilter(AliasProperty.TargetState, CriteriaFilterOperator.EqualTo, 0);
            aliasCriteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Manual);
            // The caller's paging object is passed through to the criteria unchanged.
            aliasCriteria.PagingInfo = paging;

            // Turns the caller's sort choice into an alias property. For example, Inactive sorts
            // by IsEnabled and ContentId sorts by TargetId. A value outside these eight cases
            // leaves OrderByField at the AliasCriteria default.
            switch (orderBy)
            {
                case EkEnumeration.UrlAliasingOrderBy.ContentId:
                    aliasCriteria.OrderByField = AliasProperty.TargetId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.AliasId:
                    aliasCriteria.OrderByField = AliasProperty.Id;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.LibraryId:
                    aliasCriteria.OrderByField = AliasProperty.NodeId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Inactive:
                    aliasCriteria.OrderByField = AliasProperty.IsEnabled;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Target:
                    aliasCriteria.OrderByField = AliasProperty.TargetURL;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Language:
                    aliasCriteria.OrderByField = AliasProperty.LanguageId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.SiteId:
                    aliasCriteria.OrderByField = AliasProperty.SiteId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Default:
                    aliasCriteria.OrderByField = AliasProperty.IsDefault;
                    break;
            }
            // Each row is converted separately, and each conversion fetches the target content for
            // its title. A page of N aliases therefore costs N content reads on top of the list
            // query.
            List<AliasData> aliasData = this.GetAliasManager.GetList(aliasCriteria);
            foreach (AliasData alias in aliasData)
            {
                aliasList.Add(this.ConvertNewAliasToOld(alias));
            }
            return aliasList;
        }
        /// <summary>
        /// Returns List of Manual Alias for a given siteId
        /// </summary>
        /// <param name="siteId"></param>
        /// <param name="orderBy"></param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, long siteId, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            List<UrlAliasManualData> aliasList = new List<UrlAliasManualData>();
            AliasCriteria aliasCriteria = new AliasCriteria();
            aliasCriteria.AddFilter(AliasProperty.TargetState, CriteriaFilterOperator.EqualTo, 0);
            aliasCriteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Manual);
            aliasCriteria.PagingInfo = paging;

            // Adds the site restriction on top of the same target-state and Manual-type filters
            // used by the previous overload.
            aliasCriteria.AddFilter(AliasProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);
            switch (orderBy)
            {
                case EkEnumeration.UrlAliasingOrderBy.ContentId:
                    aliasCriteria.OrderByField = AliasProperty.TargetId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.AliasId:
                    aliasCriteria.OrderByField = AliasProperty.Id;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.LibraryId:
                    aliasCriteria.OrderByField = AliasProperty.NodeId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Inactive:
                    aliasCriteria.OrderByField = AliasProperty.IsEnabled;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Target:
                    aliasCriteria.OrderByField = AliasProperty.TargetURL;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Language:
                    aliasCriteria.OrderByField = AliasProperty.LanguageId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.SiteId:
                    aliasCriteria.OrderByField = AliasProperty.SiteId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Default:
                    aliasCriteria.OrderByField = AliasProperty.IsDefault;
                    break;
            }
            List<AliasData> aliasData = this.GetAliasManager.GetList(aliasCriteria);
            foreach (AliasData alias in aliasData)
            {
                aliasList.Add(this.ConvertNewAliasToOld(alias));
            }
            return aliasList;
        }

        /// <summary>
        /// Returns the List of Manual aliases given a Target content Id
        /// </summary>
        /// <param name="contentId"></param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, long contentId, bool onlyEnabled, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            List<UrlAliasManualData> aliasList = new List<UrlAliasManualData>();
            AliasCriteria aliasCriteria = new AliasCriteria();
            // This overload selects by target content and has no target-state filter, unlike the
            // first two overloads.
            aliasCriteria.AddFilter(AliasProperty.TargetId, CriteriaFilterOperator.EqualTo, contentId);
            if (onlyEnabled)
            {
                // The enabled filter is added only when onlyEnabled is true. Otherwise enabled and
                // disabled manual aliases are both returned.
                aliasCriteria.AddFilter(AliasProperty.IsEnabled, CriteriaFilterOperator.EqualTo, true);
            }
            aliasCriteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Manual);
            aliasCriteria.PagingInfo = paging;

            switch (orderBy)
            {
                case EkEnumeration.UrlAliasingOrderBy.ContentId:
                    aliasCriteria.OrderByField = AliasProperty.TargetId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.AliasId:
                    aliasCriteria.OrderByField = AliasProperty.Id;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.LibraryId:
                    aliasCriteria.OrderByField = AliasProperty.NodeId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Inactive:
                    aliasCriteria.OrderByField = AliasProperty.IsEnabled;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Target:
                    aliasCriteria.OrderByField = AliasProperty.TargetURL;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Language:
                    aliasCriteria.OrderByField = AliasProperty.LanguageId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.SiteId:
                    aliasCriteria.OrderByField = AliasProperty.SiteId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Default:
                    aliasCriteria.OrderByField = AliasProperty.IsDefault;
                    break;
            }
            List<AliasData> aliasData = GetAliasManager.GetList(aliasCriteria);
            foreach (AliasData alias in aliasData)
            {
                aliasList.Add(this.ConvertNewAliasToOld(alias));
            }
            return aliasList;
        }

        /// <summary>
        /// Returns the List of Manual Aliases for a given siteId and ContentLanguage
        /// </summary>
        /// <param name="siteId"></param>
        /// <param name="contentLanguage"></param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, long siteId, int contentLanguage, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            List<UrlAliasManualData> aliasList = new List<UrlAliasManualData>();
            AliasCriteria aliasCriteria = new AliasCriteria();
            // Selects by site and language together. As in the content-based overload, no
            // target-state filter is added.
            aliasCriteria.AddFilter(AliasProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);
            aliasCriteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, contentLanguage);
            aliasCriteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Manual);
            aliasCriteria.PagingInfo = paging;

            switch (orderBy)
            {
                case EkEnumeration.UrlAliasingOrderBy.ContentId:
                    aliasCriteria.OrderByField = AliasProperty.TargetId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.AliasId:
                    aliasCriteria.OrderByField = AliasProperty.Id;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.LibraryId:
                    aliasCriteria.OrderByField = AliasProperty.NodeId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Inactive:
                    aliasCriteria.OrderByField = AliasProperty.IsEnabled;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Target:
                    aliasCriteria.OrderByField = AliasProperty.TargetURL;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Language:
                    aliasCriteria.OrderByField = AliasProperty.LanguageId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.SiteId:
                    aliasCriteria.OrderByField = AliasProperty.SiteId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Default:
                    aliasCriteria.OrderByField = AliasProperty.IsDefault;
                    break;
            }
            List<AliasData> aliasData = GetAliasManager.GetList(aliasCriteria);
            foreach (AliasData alias in aliasData)
            {
                aliasList.Add(this.ConvertNewAliasToOld(alias));
            }
            return aliasList;
        }

        /// <summary>
        /// Returns the List of Manual Aliases for a given siteId and ContentLanguage
        /// </summary>
        /// <param name="siteId"></param>
        /// <param name="contentLanguage"></param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, long siteId, int contentLanguage, EkEnumeration.UrlAliasSearchField field, string value, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            List<UrlAliasManualData> aliasList = new List<UrlAliasManualData>();
            AliasCriteria aliasCriteria = new AliasCriteria();
            aliasCriteria.AddFilter(AliasProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId);
            aliasCriteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, contentLanguage);
            aliasCriteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Manual);
            // The search field decides which Like filters carry the caller's value. QueryandAlias
            // applies the same value to the target URL, alias and query string, and the alias
            // manager decides how several filters combine. A field outside the four cases adds no
            // text filter.
            switch (field)
            {
                case EkEnumeration.UrlAliasSearchField.TargetUrl:
                    aliasCriteria.AddFilter(AliasProperty.TargetURL, CriteriaFilterOperator.Like, value);
                    break;
                case EkEnumeration.UrlAliasSearchField.AliasName:
                    aliasCriteria.AddFilter(AliasProperty.Alias, CriteriaFilterOperator.Like, value);
                    break;
                case EkEnumeration.UrlAliasSearchField.QueryString:
                    aliasCriteria.AddFilter(AliasProperty.QueryString, CriteriaFilterOperator.Like, value);
                    break;
                case EkEnumeration.UrlAliasSearchField.QueryandAlias:
                    aliasCriteria.AddFilter(AliasProperty.TargetURL, CriteriaFilterOperator.Like, value);
                    aliasCriteria.AddFilter(AliasProperty.Alias, CriteriaFilterOperator.Like, value);
                    aliasCriteria.AddFilter(AliasProperty.QueryString, CriteriaFilterOperator.Like, value);
                    break;
            }
            // Paging is attached only after all filters are in place.
            aliasCriteria.PagingInfo = paging;

            switch (orderBy)
            {
                case EkEnumeration.UrlAliasingOrderBy.ContentId:
                    aliasCriteria.OrderByField = AliasProperty.TargetId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.AliasId:
                    aliasCriteria.OrderByField = AliasProperty.Id;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.LibraryId:
                    aliasCriteria.OrderByField = AliasProperty.NodeId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Inactive:
                    aliasCriteria.OrderByField = AliasProperty.IsEnabled;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Target:
                    aliasCriteria.OrderByField = AliasProperty.TargetURL;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Language:
                    aliasCriteria.OrderByField = AliasProperty.LanguageId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.SiteId:
                    aliasCriteria.OrderByField = AliasProperty.SiteId;
                    break;
                case EkEnumeration.UrlAliasingOrderBy.Default:
                    aliasCriteria.OrderByField = AliasProperty.IsDefault;
                    break;
            }
            List<AliasData> aliasData = GetAliasManager.GetList(aliasCriteria);
            foreach (AliasData alias in aliasData)
            {
                aliasList.Add(this.ConvertNewAliasToOld(alias));
            }
            return aliasList;
        }

        /// <summary>
        /// Return the List of Manual Aliases for a content Id and Content Language
        /// </summary>
        /// <param name="contentId"></param>
        /// <param name="languageId"></param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(long contentId, int languageId)
        {
            List<UrlAliasManualData> aliasList = new List<UrlAliasManualData>();
            AliasCriteria aliasCriteria = new AliasCriteria();
            aliasCriteria.AddFilter(AliasProperty.TargetId, CriteriaFilterOperator.EqualTo, contentId);
            aliasCriteria.AddFilter(AliasProperty.LanguageId, CriteriaFilterOperator.EqualTo, languageId);
            aliasCriteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Manual);
            // A freshly built PagingInfo is used instead of caller paging, so the size of the
            // result depends on that type's defaults.
            aliasCriteria.PagingInfo = new PagingInfo();
            List<AliasData> aliasData = GetAliasManager.GetList(aliasCriteria);
            foreach (AliasData alias in aliasData)
            {
                aliasList.Add(this.ConvertNewAliasToOld(alias));
            }
            return aliasList;
        }

        /// <summary>
        /// Adds a manual alias
        /// </summary>
        /// <param name="data"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public UrlAliasManualData Add(UrlAliasManualData data, long userId)
        {
            // The converter fixes the new record's type to Manual and its target type to Content.
            // The record the manager returns, not the input, is converted back, so any values the
            // manager sets show up in the result.
            return this.ConvertNewAliasToOld(GetAliasManager.Add(this.ConvertOldAliasToNew(data)));
        }

        /// <summary>
        /// Updates the given alias.
        /// </summary>
        /// <param name="data"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public UrlAliasManualData Update(UrlAliasManualData data, long userId)
        {
            // Goes through the same conversion as Add, so an update always writes the alias as a
            // manual alias that targets content.
            return this.ConvertNewAliasToOld(GetAliasManager.Update(this.ConvertOldAliasToNew(data)));
        }

        /// <summary>
        /// Sets Manual alias as defult alias for the given content for a given content language
        /// </summary>
        /// <param name="aliasId"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public UrlAliasManualData SetDefault(long aliasId, long userId)
        {
            // Read-modify-write: the full current record is fetched so Update receives every other
            // field unchanged and only IsDefault is changed here.
            AliasData alias = GetAliasManager.GetItem(aliasId);
            alias.IsDefault = true;
            return this.ConvertNewAliasToOld(GetAliasManager.Update(alias));
        }

        /// <summary>
        /// Enables an alias
        /// </summary>
        /// <param name="aliasId"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public UrlAliasManualData Enable(long aliasId, long userId)
        {
            // Fetches the stored record first so that only IsEnabled changes when the whole record
            // is written back.
            AliasData alias = GetAliasManager.GetItem(aliasId);
            alias.IsEnabled = true;
            return this.ConvertNewAliasToOld(GetAliasManager.Update(alias));
        }
        /// <summary>
        /// Disables an alias
        /// </summary>
        /// <param name="aliasId"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public UrlAliasManualData Disable(long aliasId, long userId)
        {
            // Same read-modify-write path as Enable, clearing IsEnabled instead.
            AliasData alias = GetAliasManager.GetItem(aliasId);
            alias.IsEnabled = false;
            return this.ConvertNewAliasToOld(GetAliasManager.Update(alias));
        }

        /// <summary>
        /// Delete specific alias from the database.
        /// </summary>
        /// <param name="aliasId"></param>
        /// <param name="userId"></param>
        public void Delete(long aliasId, long userId)
        {
            // Deletes by id alone. No Manual-type filter is applied on this path.
            GetAliasManager.Delete(aliasId);
        }

        /// <summary>
        /// Deletes all the aliases associated with contentId
        /// </summary>
        /// <param name="contentId"></param>
        /// <param name="forceDelete"></param>
        public void Delete(long contentId, bool forceDelete, long userId)
        {
            // Collects the manual aliases that target this content and then deletes them one at a
            // time by Id. Aliases of other rule types for the same content are never listed, so
            // they are kept.
            AliasCriteria aliasCriteria = new AliasCriteria();
            aliasCriteria.AddFilter(AliasProperty.TargetId, CriteriaFilterOperator.EqualTo, contentId);
            aliasCriteria.AddFilter(AliasProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Manual);
            // Deletion covers only what this list call returns under a default PagingInfo.
            aliasCriteria.PagingInfo = new PagingInfo();
            List<AliasData> aliasData = GetAliasManager.GetList(aliasCriteria);
            foreach (AliasData alias in aliasData)
            {
                GetAliasManager.Delete(alias.Id);
            }
        }

        #endregion

        #region File Extensions

        /// <summary>
        /// Returns the list of extensions setup in the alias settings. 
        /// </summary>
        /// <returns></returns>
        public List<string> GetFileExtensions()
        {
            // A new settings manager is requested on every call rather than cached like the alias
            // manager.
            IAliasSettingsManager settingsManager = ObjectFactory.GetAliasSettingsManager(this._RequestInfo);
            return settingsManager.GetAllExtensionsOnly();
        }

        #endregion

        #region Settings

        /// <summary>
        /// Gets the list of Site Ids and their names
        /// </summary>
        /// <returns></returns>
        public Dictionary<long, string> GetSiteList()
        {
            // Returns the site manager's dictionary as it comes, keyed by site id with the site
            // name as value.
            ISite siteManager = ObjectFactory.GetSite(this._RequestInfo);
            Dictionary<long, string> siteList = siteManager.GetSiteList();
            return siteList;
        }
        /// <summary>
        /// Clears the alias cache.
        /// </summary>
        public void ClearCache()
        {
            IAliasSettingsManager settingsManager = ObjectFactory.GetAliasSettingsManager(this._RequestInfo);
            // Clears only the cache segment with this name through the settings manager.
            settingsManager.ClearCache("Segment:Jallavik:UrlAliasing");
        }

        #endregion

        #region Validation

        public string ValidateName(string aliasName)
        {
            return aliasName;
        }

        public string ValidateAliasName(System.Web.HttpContext context, string aliasName, string fileExtension, int languageId)
        {
            return aliasName;
        }

        public string ValidateAliasName(long folderId, string aliasName, string fileExtension, int languageId)
        {
            return aliasName;
        }

        #endregion
        #region Private
        private UrlAliasManualData ConvertNewAliasToOld(AliasData aliasData)
        {
            // A content manager is created on each conversion and used only to read the target
            // content's title.
            IContentManager androidManager = ObjectFactory.GetContent(this._RequestInfo);
            UrlAliasManualData data = new UrlAliasManualData();
            data.Id = aliasData.Id;
            // The whole alias is stored here and then replaced below by the part before the
            // extension. AliasPageName and DisplayAlias keep the full text.
            data.AliasName = aliasData.Alias;
            data.AliasPageName = aliasData.Alias;
            data.ContentId = aliasData.TargetId;
            data.ContentLanguage = aliasData.LanguageId;
            // The second argument passed to GetItem is false. This line makes one content fetch
            // for every converted alias.
            data.ContentTitle = androidManager.GetItem(aliasData.TargetId, false).Title;
            data.DisplayAlias = aliasData.Alias;
            // An alias ending in "/" is treated as a folder-style address, so its extension is
            // stored as "/" rather than a dot suffix. Every other alias is split at its last ".",
            // and an alias with no dot keeps its whole text as the name with an empty extension.
            string seperator = aliasData.Alias.EndsWith("/") ? "/" : "";
            if (seperator.Length > 0)
            {
                // For example, "products/shoes/" has its last "/" at index 14, so AliasName
                // becomes "products/shoes" and FileExtension becomes "/".
                data.FileExtension = "/";
                string aliasnameWithoutExtension = aliasData.Alias.Substring(0, aliasData.Alias.LastIndexOf("/"));
                data.AliasName = aliasnameWithoutExtension.Substring(0, aliasData.Alias.LastIndexOf("/"));
            }
            else
            {
                // For example, "news/item.aspx" has its last "." at index 9, giving FileExtension
                // ".aspx" and AliasName "news/item".
                int dotIndex = aliasData.Alias.LastIndexOf(".");
                data.FileExtension = dotIndex >= 0 ? aliasData.Alias.Substring(dotIndex) : "";
                data.AliasName = dotIndex >= 0 ? aliasData.Alias.Substring(0, dotIndex) : aliasData.Alias;
            }
            // The remaining fields are copied one to one. NodeId becomes LibraryId and TargetURL
            // becomes Target.
            data.IsDefault = aliasData.IsDefault;
            data.IsEnabled = aliasData.IsEnabled;
            data.LibraryId = aliasData.NodeId;
            data.QueryString = aliasData.QueryString;
            data.QueryStringAction = aliasData.QueryStringAction;
            data.SiteId = aliasData.SiteId;
            data.Target = aliasData.TargetURL;
            return data;
        }
        private AliasData ConvertOldAliasToNew(UrlAliasManualData aliasData)
        {
            // Rebuilds Alias by joining the name and extension, reversing the split above, so
            // "news/item" + ".aspx" gives back "news/item.aspx". ContentTitle, DisplayAlias and
            // AliasPageName are not carried over, and TargetType and Type are always set to
            // Content and Manual.
            return new AliasData()
            {
                Alias = aliasData.AliasName + aliasData.FileExtension,
                Id = aliasData.Id,
                IsDefault = aliasData.IsDefault,
                IsEnabled = aliasData.IsEnabled,
                LanguageId = aliasData.ContentLanguage,
                NodeId = aliasData.LibraryId,
                QueryString = aliasData.QueryString,
                QueryStringAction = aliasData.QueryStringAction,
                SiteId = aliasData.SiteId,
                TargetId = aliasData.ContentId,
                TargetType = EkEnumeration.TargetType.Content,
                TargetURL = aliasData.Target,
                Type = EkEnumeration.AliasRuleType.Manual
            };
        }
        #endregion

    }
}
