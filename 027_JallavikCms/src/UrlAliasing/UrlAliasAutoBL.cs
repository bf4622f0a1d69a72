/*
 * Resolves incoming URL aliases to real page targets through automatic (taxonomy or
 * folder/collection based) alias rules, and manages those rules: reading, adding, updating,
 * enabling, disabling and deleting. Lookups try a cache first and then build SQL where-clauses
 * that the data-access object runs. Writes validate the row, call every registered aliasing
 * strategy before and after the database change, then clear the target cache. The strategy list
 * and the target cache are static and shared by every instance, and all cache access goes through
 * one lock. When auto aliasing is turned off in the settings, reads return empty lists and writes
 * throw a DataException.
 */
using System;
using Jallavik.Cms.Common;
using Enums = Jallavik.Cms.Common.EkEnumeration;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text.RegularExpressions;
using System.IO;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;

namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>
    /// Each instance keeps its own request context and data-access object, while the strategies and
    /// the instance-level target cache below are static and shared across all instances and
    /// requests.
    /// </summary>
    internal class UrlAliasAutoBL
    {
        #region Members

        /// <summary>
        /// Supplies the site, content language and default language used to build queries; it is
        /// passed to the data-access object when that object is created.
        /// </summary>
        private EkRequestInformation _RequestInfo;
        private UrlAliasAutoDal _UrlAliasAutoDal;
        private UrlAliasSettingsBL _UrlAliasSettingsBL;
        /// <summary>
        /// Filled on the first read of Strategies and then reused by every instance for the life of
        /// the process.
        /// </summary>
        static List<UrlAliasingStrategy> _strategies;
        /// <summary>
        /// Set in ValidateRow only for taxonomy rows; for collection rows the value already held by
        /// this instance is written into the row, which is 0 on a fresh instance.
        /// </summary>
        private int _LanguageId;
        #endregion
        #region Constructors
        public UrlAliasAutoBL(EkRequestInformation requestInformation)
        {
            _RequestInfo = requestInformation;
            // Passed by ref, so the field keeps whatever ValidateRI leaves in it; this runs before
            // CreateRWinstance so the data-access object receives that value.
            EkRequestInformation.ValidateRI(ref _RequestInfo);
            CreateRWinstance();
        }

        #endregion
        #region private implementation
        private static List<UrlAliasingStrategy> Strategies
        {
            get
            {
                // Loaded lazily from the object factory under the "UrlAliasing" key; there is no
                // lock around this check.
                if (_strategies == null)
                {
                    _strategies = ObjectFactory.GetStrategyList<UrlAliasingStrategy>("UrlAliasing");
                }
                return _strategies;
            }
        }
        private void CreateRWinstance()
        {
            _UrlAliasAutoDal = new UrlAliasAutoDal(_RequestInfo);
            _UrlAliasSettingsBL = new UrlAliasSettingsBL();
        }
        #endregion

        #region Target Call

        /// <summary>
        /// Tries the taxonomy rules first and falls back to collection rules only when taxonomy
        /// yields nothing, so a taxonomy match always wins; no incoming query string is merged.
        /// </summary>
        public string GetTarget(string urlAlias, string host, Tracing tracing)
        {
            string target = string.Empty;
            target = GetTarget(urlAlias, host, Enums.AutoAliasType.Taxonomy, tracing, string.Empty);
            if (string.IsNullOrEmpty(target))
            {
                target = GetTarget(urlAlias, host, Enums.AutoAliasType.Collection, tracing, string.Empty);
            }
            return target;
        }

        /// <summary>
        /// Same taxonomy-then-collection order as the overload above, but the incoming query string
        /// is merged into whichever target is found.
        /// </summary>
        public string GetTarget(string urlAlias, string host, Tracing tracing, string queryString)
        {
            string target = string.Empty;
            target = GetTarget(urlAlias, host, Enums.AutoAliasType.Taxonomy, tracing, queryString);
            if (string.IsNullOrEmpty(target))
            {
                target = GetTarget(urlAlias, host, Enums.AutoAliasType.Collection, tracing, queryString);
            }
            return target;
        }

        /// <summary>
        /// The cache key joins site and alias with a bar, so site "main" and alias "news/item" give
        /// "main|news/item"; a null site gives "|news/item". The cache is read only when
        /// EnableAutoCaching is on, but a found target is added to it either way. Only the branch
        /// for the requested alias type queries the database, and only when the cache gave nothing.
        /// </summary>
        public string GetTarget(string urlAlias, string host, EkEnumeration.AutoAliasType autoAliasType, Tracing tracing, string queryString)
        {
            string target = string.Empty;
            string site = Utilities.GetSite(_RequestInfo, host);
            string cacheKey = (site ?? string.Empty) + "|" + urlAlias;
            if (UrlAliasSettingsBL.EnableAutoCaching)
            {
                target = GetCachedTarget(cacheKey);
                Utilities.WriteToTrace(tracing, " Target from auto aliasing cache: " + target);
            }
            if (autoAliasType == EkEnumeration.AutoAliasType.Taxonomy && string.IsNullOrEmpty(target))
            {
                target = GetTaxonomyItem(urlAlias, site, tracing);
                if (!string.IsNullOrEmpty(target))
                {
                    AddToCache(cacheKey, target);
                }
            }
            if (autoAliasType == EkEnumeration.AutoAliasType.Collection && string.IsNullOrEmpty(target))
            {
                target = GetFolderItem(urlAlias, site, tracing);
                if (!string.IsNullOrEmpty(target))
                {
                    AddToCache(cacheKey, target);
                }
            }
            // QuickLink splits the stored target into path and query; QueryAction combines the
            // incoming query with the target's own query according to the QueryStringAction
            // setting, and the result is appended to the path.
            if (!string.IsNullOrEmpty(queryString) && !string.IsNullOrEmpty(target))
            {
                Utilities.QuickLink ql = new Utilities.QuickLink(target);
                string qs = Utilities.QueryAction(queryString, ql.Query, UrlAliasSettingsBL.QueryStringAction);
                target = ql.Path + qs;
            }
            return target;
        }
        #endregion
        #region Read UrlAiasAuto
        /// <summary>
        /// Returns null when no row has this id, and also whenever auto aliasing is disabled,
        /// because ReadData then returns an empty list.
        /// </summary>
        public UrlAliasAutoData GetItem(long autoId)
        {
            List<UrlAliasAutoData> items;
            var where = "AutoId = " + autoId.ToString();
            items = ReadData(new PagingInfo(), where, EkEnumeration.AutoAliasOrderBy.Id);
            if (items.Count > 0)
            {
                return (items[0]);
            }
            return null;
        }
        /// <summary>
        /// Never returns null: when no row is flagged IsDefault, a new UrlAliasAutoData built from
        /// 0, Collection, 0 and an empty string is returned instead.
        /// </summary>
        public UrlAliasAutoData GetDefaultItem()
        {
            List<UrlAliasAutoData> items;
            string where;
            PagingInfo paging = new PagingInfo();
            where = " IsDefault = 1 ";
            items = ReadData(paging, where, EkEnumeration.AutoAliasOrderBy.Id);
            if (items.Count > 0)
            {
                return items[0];
            }
            return new UrlAliasAutoData(0, Enums.AutoAliasType.Collection, 0, string.Empty);
        }
        /// <summary>
        /// A ContentLanguage of -1 leaves the where-clause empty so rules of every language are
        /// listed; otherwise, for language 1033, the clause is " LanguageId IN (0, 1033)", which
        /// includes language-neutral rows too.
        /// </summary>
        public List<UrlAliasAutoData> GetList(PagingInfo paging, Enums.AutoAliasOrderBy orderBy)
        {
            int contentLang = 0;
            string languageClause = string.Empty;
            contentLang = _RequestInfo.ContentLanguage;
            if (contentLang != -1)
            {
                languageClause = " LanguageId IN (0, " + contentLang.ToString() + ")";
            }
            return ReadData(paging, languageClause, orderBy);
        }
        /// <summary>
        /// Builds a clause such as "SiteId IN (-1, 5) and LanguageId IN (0, 1033) and FileExtension
        /// IN (...)" for site 5, then appends BuildWhere's search filter; SiteId -1 rows appear for
        /// every site, and ValidateRow gives taxonomy rows SiteId -1.
        /// </summary>
        public List<UrlAliasAutoData> GetList(PagingInfo paging, long siteId, int contentLanguage, Enums.AutoAliasSearchField field, string value, Enums.AutoAliasOrderBy orderBy)
        {
            string where;
            int tempLanguage = contentLanguage;
            string languageClause = string.Empty;
            if (contentLanguage != -1)
            {
                languageClause = " and LanguageId IN (0, " + tempLanguage.ToString() + ")";
            }
            where = "SiteId IN (-1, " + siteId.ToString() + ")" + languageClause + " and FileExtension IN (" + Utilities.GetFileExtSqlFormat(UrlAliasSettingsBL.PageExtensions) + ")";
            where += BuildWhere(field, value);
            return ReadData(paging, where, orderBy);
        }
        /// <summary>
        /// All rule listings pass through here, so disabling auto aliasing makes every reader see
        /// an empty result rather than an error.
        /// </summary>
        private List<UrlAliasAutoData> ReadData(PagingInfo paging, string where, EkEnumeration.AutoAliasOrderBy orderBy)
        {
            List<UrlAliasAutoData> items;
            if (UrlAliasSettingsBL.IsAutoAliasingEnabled)
            {
                items = _UrlAliasAutoDal.Fetch(paging, where, orderBy);
            }
            else
            {
                items = new List<UrlAliasAutoData>();
            }
            return items;
        }
        //Returns the target of the first item that matches the alias
        private string GetFolderItem(string urlAlias, string site, Tracing tracing)
        {
            List<UrlAliasAutoData> items;
            string whereClause;
            string target = string.Empty;
            // Single quotes are doubled so an alias such as O'Brien becomes O''Brien and stays
            // inside the SQL string literal built below; the site gets the same treatment, and a
            // null site becomes empty.
            string pattern = "[']";
            urlAlias = Regex.Replace(urlAlias, pattern, "''");
            site = Regex.Replace(site ?? string.Empty, pattern, "''");
            // Matches the exact alias for rows bound to no host (null or empty
            // productionhost_domain_name) or to the current site, limited to the configured page
            // extensions.
            whereClause = "Alias = '" + urlAlias + "' and isnull(productionhost_domain_name, '') IN ('','" + site + "') and FileExtension IN (" + Utilities.GetFileExtSqlFormat(UrlAliasSettingsBL.PageExtensions) + ")";
            Utilities.WriteToTrace(tracing, " Query for folder aliasing " + whereClause);
            items = ReadFolder(whereClause, string.Empty);
            if (items.Count > 0)
            {
                // Only the first row's Target is used; the order is empty, so which matching row
                // comes first is left to the data-access query.
                target = items[0].Target;
            }
            return target;
        }
        //Returns the first item that belongs to a content
        public string GetFolderItem(long contentId, int contentLanguage)
        {
            List<UrlAliasAutoData> items;
            string aliasName;
            // Selects enabled folder alias rows for one content item in one language, limited to
            // the configured page extensions.
            string where = " Content_Id = " + contentId.ToString() + " and content_language = " + contentLanguage.ToString() + " and IsEnabled = 1  and FileExtension IN (" + Utilities.GetFileExtSqlFormat(UrlAliasSettingsBL.PageExtensions) + ")";
            items = ReadFolder(where, string.Empty);
            if (items.Count > 0)
            {
                aliasName = items[0].AliasName;
                // A row whose target has an image extension yields an empty alias name, so callers
                // such as GetItemForContent treat it as if nothing were found.
                if (EkFunctions.IsImage(Path.GetExtension(items[0].Target)))
                {
                    aliasName = string.Empty;
                }
            }
            else
            {
                aliasName = string.Empty;
            }
            return aliasName;
        }
        /// <summary>
        /// Same filter as GetFolderItem(long, int), but every matching row is returned, with later
        /// rows dropped when they repeat an alias name.
        /// </summary>
        public List<UrlAliasAutoData> GetFolderList(long contentId, int contentLanguage)
        {
            string where = " Content_Id = " + contentId.ToString() + " and content_language = " + contentLanguage.ToString() + " and IsEnabled = 1  and FileExtension IN (" + Utilities.GetFileExtSqlFormat(UrlAliasSettingsBL.PageExtensions) + ")";
            return removeDuplicates(ReadFolder(where, string.Empty));
        }

        /// <summary>
        /// An empty orderBy string is passed through to the data-access object; when auto aliasing
        /// is disabled no query runs and an empty list is returned.
        /// </summary>
        private List<UrlAliasAutoData> ReadFolder(string where, string orderBy)
        {
            List<UrlAliasAutoData> items;
            if (UrlAliasSettingsBL.IsAutoAliasingEnabled)
            {
                items = _UrlAliasAutoDal.FetchFolderList(where, orderBy);
            }
            else
            {
                items = new List<UrlAliasAutoData>();
            }
            return items;
        }

        //Returns the target of the first item that matches the alias
        private string GetTaxonomyItem(string urlAlias, string site, Tracing tracing)
        {
            string whereClause;
            string target = string.Empty;
            List<UrlAliasAutoData> items;
            string pattern = "[']";
            urlAlias = Regex.Replace(urlAlias, pattern, "''");
            site = Regex.Replace(site ?? string.Empty, pattern, "''");
            // Same where-clause shape as the folder lookup; the difference is that ReadTaxonomy
            // queries the taxonomy alias list.
            whereClause = "Alias = '" + urlAlias + "' and isnull(productionhost_domain_name, '') IN ('','" + site + "') and FileExtension IN (" + Utilities.GetFileExtSqlFormat(UrlAliasSettingsBL.PageExtensions) + ")";
            Utilities.WriteToTrace(tracing, " Query for taxonomy aliasing " + whereClause);
            items = ReadTaxonomy(whereClause, string.Empty);
            if (items.Count > 0)
            {
                target = items[0].Target;
            }
            return target;
        }
        //Returns the first item that belongs to a content
        public string GetTaxonomyItem(long contentId, int contentLanguage)
        {
            List<UrlAliasAutoData> items;
            string aliasName;
            string where = " Content_Id = " + contentId.ToString() + " and content_language = " + contentLanguage.ToString() + " and IsEnabled = 1  and FileExtension IN (" + Utilities.GetFileExtSqlFormat(UrlAliasSettingsBL.PageExtensions) + ")";
            items = ReadTaxonomy(where, string.Empty);
            if (items.Count > 0)
            {
                aliasName = items[0].AliasName;
                if (EkFunctions.IsImage(Path.GetExtension(items[0].Target)))
                {
                    aliasName = string.Empty;
                }
            }
            else
            {
                aliasName = string.Empty;
            }
            return aliasName;
        }

        /// <summary>
        /// Duplicate alias names are removed only within this taxonomy list, keeping the first row
        /// for each name.
        /// </summary>
        public List<UrlAliasAutoData> GetTaxonomyList(long contentId, int contentLanguage)
        {
            string where = " Content_Id = " + contentId.ToString() + " and content_language = " + contentLanguage.ToString() + " and IsEnabled = 1  and FileExtension IN (" + Utilities.GetFileExtSqlFormat(UrlAliasSettingsBL.PageExtensions) + ")";
            return removeDuplicates(ReadTaxonomy(where, string.Empty));
        }

        /// <summary>
        /// Mirrors ReadFolder but reads taxonomy alias rows; empty when auto aliasing is disabled.
        /// </summary>
        private List<UrlAliasAutoData> ReadTaxonomy(string where, string orderBy)
        {
            List<UrlAliasAutoData> items;
            if (UrlAliasSettingsBL.IsAutoAliasingEnabled)
            {
                items = _UrlAliasAutoDal.FetchTaxonomyList(where, orderBy);
            }
            else
            {
                items = new List<UrlAliasAutoData>();
            }
            return items;
        }
        /// <summary>
        /// Taxonomy rows come first, then folder rows, both for the request's content language;
        /// each list is de-duplicated on its own, so one alias name can still appear once from each
        /// source.
        /// </summary>
        public List<UrlAliasAutoData> GetListForContent(long contentId)
        {
            List<UrlAliasAutoData> taxonomyItems;
            List<UrlAliasAutoData> folderItems;
            List<UrlAliasAutoData> items = new List<UrlAliasAutoData>();
            int contentLanguage = Utilities.GetContentLanguage(_RequestInfo);
            taxonomyItems = GetTaxonomyList(contentId, contentLanguage);
            items.AddRange(taxonomyItems);
            folderItems = GetFolderList(contentId, contentLanguage);
            items.AddRange(folderItems);
            return items;
        }
        /// <summary>
        /// Prefers the taxonomy alias and asks for the folder alias only when the taxonomy result
        /// is empty, which includes the case of an image target.
        /// </summary>
        public string GetItemForContent(long contentId)
        {
            string aliasName = string.Empty;
            int contentLanguage = Utilities.GetContentLanguage(_RequestInfo);
            aliasName = GetTaxonomyItem(contentId, contentLanguage);
            if (string.IsNullOrEmpty(aliasName))
            {
                aliasName = GetFolderItem(contentId, contentLanguage);
            }
            return aliasName;
        }
        #endregion
        #region CUD Operation
        /// <summary>
        /// The steps run in a fixed order: enabled check, ValidateRow (which fills defaults,
        /// language and SelectedPath), before-hooks, insert, after-hooks. A strategy that throws in
        /// a before-hook stops the insert.
        /// </summary>
        public UrlAliasAutoData Add(UrlAliasAutoData data)
        {
            UrlAliasAutoData addedData;
            
            try
            {
                if (!UrlAliasSettingsBL.IsAutoAliasingEnabled)
                {
                    throw new DataException(ErrorMessages.DisableAutoAlias);
                }
                ValidateRow(Enums.EditMode.Add, data, null);
                OnBeforeAddAlias(data);
                _UrlAliasAutoDal.CreateRecord(data);
                OnAfterAddAlias(data);
            }
            catch (SqlException sqlException)
            {
                // SQL Server error 2627 is a primary or unique key violation; it is turned into
                // the duplicate auto alias message, and any other SQL error is rethrown unchanged.
                if (sqlException.Number == 2627) // handle duplicate key
                {
                    throw new Exception(ErrorMessages.DuplicateAutoAlias);
                }
                throw;
            }
            // The row is read back by data.Id, so the caller gets the stored state; this is null
            // if no row with that id can be read.
            addedData = GetItem(data.Id);
            return addedData;
        }
        /// <summary>
        /// The stored row is read first so ValidateRow can carry its SelectedPath forward.
        /// After-hooks and the cache clear run only when the update reports at least one affected
        /// row.
        /// </summary>
        public UrlAliasAutoData Update(UrlAliasAutoData data)
        {
            UrlAliasAutoData oldData = null;
            UrlAliasAutoData updatedData;
            int rowsAffected;
            try
            {
                if (!UrlAliasSettingsBL.IsAutoAliasingEnabled)
                {
                    throw new DataException(ErrorMessages.DisableAutoAlias);
                }
                oldData = GetItem(data.Id);
                ValidateRow(Enums.EditMode.Update, data, oldData);
                OnBeforeUpdateAlias(data);
                rowsAffected = _UrlAliasAutoDal.Update(data);
                if (rowsAffected > 0)
                {
                    OnAfterUpdateAlias(data);
                    ClearCache();
                }

            }
            catch (SqlException sqlException)
            {
                if (sqlException.Number == 2627) // handle duplicate key
                {
                    throw new Exception(ErrorMessages.DuplicateAutoAlias);
                }
                throw;
            }
            updatedData = GetItem(data.Id);
            return updatedData;
        }

        /// <summary>
        /// Goes through Update rather than writing the flag directly, so validation, strategy hooks
        /// and the cache clear all run.
        /// </summary>
        public UrlAliasAutoData Enable(long autoId)
        {
            UrlAliasAutoData data = null;
            data = GetItem(autoId);
            data.IsEnabled = true;
            return Update(data);
        }

        public UrlAliasAutoData Disable(long autoId)
        {
            UrlAliasAutoData data = null;
            data = GetItem(autoId);
            data.IsEnabled = false;
            return Update(data);
        }

        /// <summary>
        /// The stored row is loaded first and handed to ValidateRow as the old row with no new row;
        /// in Delete mode ValidateRow changes nothing. Strategies receive only the id.
        /// </summary>
        public void Delete(long autoId)
        {
            int rowsDeleted = 0;
            if (!UrlAliasSettingsBL.IsAutoAliasingEnabled)
            {
                throw new DataException(ErrorMessages.DisableAutoAlias);
            }
            UrlAliasAutoData data = null;
            data = GetItem(autoId);
            // Delete mode matches none of ValidateRow's branches, so the null new row is never
            // touched.
            ValidateRow(Enums.EditMode.Delete, null, data);
            OnBeforeDeleteAlias(autoId);
            rowsDeleted = _UrlAliasAutoDal.Delete(data);
            if (rowsDeleted > 0)
            {
                OnAfterDeleteAlias(autoId);
                ClearCache();
            }
        }
        /// <summary>
        /// Delete auto alias based on content id or folder id
        /// </summary>
        /// <param name="sourceId"></param>
        public void Delete(long sourceId, Enums.AutoAliasType autoAliasType)
        {
            int rowsDeleted = 0;
            if (!UrlAliasSettingsBL.IsAutoAliasingEnabled)
            {
                throw new DataException(ErrorMessages.DisableAutoAlias);
            }
            // Bulk removal by content or folder id: no per-row validation and no strategy hooks
            // run, only the cache clear when rows were removed.
            rowsDeleted = _UrlAliasAutoDal.Delete(sourceId, autoAliasType);
            if (rowsDeleted > 0)
            {
                ClearCache();
            }
        }
        /// <summary>
        /// Delete Auto aliases created for a particular site
        /// </summary>
        public void DeleteSite(long siteId)
        {
            int rowsDeleted = 0;
            if (!UrlAliasSettingsBL.IsAutoAliasingEnabled)
            {
                throw new DataException(ErrorMessages.DisableAutoAlias);
            }
            // Uses the single-id Delete overload of the data-access object, which removes the
            // rules created for this site id.
            rowsDeleted = _UrlAliasAutoDal.Delete(siteId);
            if (rowsDeleted > 0)
            {
                ClearCache();
            }
        }
        #endregion
        #region Controls Fill
        /// <summary>
        /// AutoAliasType taxonomy, Source dropdown fill
        /// </summary>
        public List<TaxonomyData> GetTaxonomySource(int languageId)
        {
            // Passes straight through to the data-access object; the auto aliasing setting is not
            // checked for these dropdown sources.
            return _UrlAliasAutoDal.GetTaxonomySource(languageId);
        }

        /// <summary>
        /// AutoAliasType Collection, Source dropdown fill
        /// </summary>
        public List<FolderData> GetFolderSource(long siteId)
        {
            return _UrlAliasAutoDal.GetFolderSource(siteId);
        }
        /// <summary>
        /// AutoAlias Types
        /// </summary>
        public List<Enums.AutoAliasType> GetAutoAliasTypes()
        {
            // Lists every value of the enum, for filling a type selector.
            return Utilities.EnumToList<Enums.AutoAliasType>();
        }
        /// <summary>
        /// AutoAlias Name Types
        /// </summary>
        public List<Enums.AutoAliasNameType> GetAutoAliasNameTypes()
        {
            return Utilities.EnumToList<Enums.AutoAliasNameType>();
        }

        #endregion
        #region Helper
        /// <summary>
        /// Rolls the transaction back and then disposes it; a null transaction is ignored.
        /// </summary>
        private void RollBackTransaction(SqlTransaction transaction)
        {
            if (transaction != null)
            {
                transaction.Rollback();
                transaction.Dispose();
            }

        }
        /// <summary>
        /// Disposes the connection only when it is still open; the transaction object itself is
        /// left as it is.
        /// </summary>
        private void CloseTransaction(SqlTransaction transaction)
        {
           if (transaction != null && transaction.Connection != null && transaction.Connection.State == ConnectionState.Open) 
           {
              transaction.Connection.Dispose();
           }
        }
        /// <summary>
        /// Both the Name and Id fields search SourceName with a contains match: value "news" gives
        /// " and  SourceName Like '%news%'". Other fields add nothing, and a null value becomes
        /// "%%".
        /// </summary>
        private string BuildWhere(Enums.AutoAliasSearchField field, string value)
        {
            string where = string.Empty;
            if (field == Enums.AutoAliasSearchField.Name || field == Enums.AutoAliasSearchField.Id)
            {
                where = " SourceName Like '%" + (value ?? string.Empty).Replace("'", "''") + "%'";
            }
            if (!string.IsNullOrEmpty(where))
            {
                where = " and " + where;
            }
            return where;
        }
        /// <summary>
        /// Keeps the first row for each AliasName and preserves the input order; Dictionary keys
        /// compare case-sensitively here, so "News" and "news" both stay, and a null AliasName
        /// makes ContainsKey throw ArgumentNullException.
        /// </summary>
        private static List<UrlAliasAutoData> removeDuplicates(List<UrlAliasAutoData> inputList)
        {
            Dictionary<string, UrlAliasAutoData> dictionary = new Dictionary<string, UrlAliasAutoData>();
            List<UrlAliasAutoData> outputList = new List<UrlAliasAutoData>();

            foreach (UrlAliasAutoData item in inputList)
            {
                if (!dictionary.ContainsKey(item.AliasName))
                {
                    dictionary.Add(item.AliasName, item);
                    outputList.Add(item);
                }
            }
            return outputList;
        }
        #endregion
        #region Cache
        /// <summary>
        /// Guards every creation, read, write and reset of _Cache.
        /// </summary>
        private static readonly object padlock = new object();
        /// <summary>
        /// Shared target cache for the instance GetTarget path, keyed by "site|alias"; null until
        /// first used and again after each ClearCache.
        /// </summary>
        private static Cache<string, string> _Cache = null;
        /// <summary>
        /// Falls back to 1000 entries and a duration of 3600 when the settings are zero or
        /// negative, so a fresh or missing setting still gives a working cache.
        /// </summary>
        private void CreateCache()
        {
            int cacheSize = UrlAliasSettingsBL.AutoCacheSize;
            int cacheDuration = UrlAliasSettingsBL.AutoCacheDuration;
            if (cacheSize <= 0)
            {
                cacheSize = 1000;
            }
            if (cacheDuration <= 0)
            {
                cacheDuration = 3600;
            }

            // Callers already hold padlock; lock in C# is re-entrant for the same thread, so
            // taking it again here does not block.
            lock (padlock)
            {
                if (_Cache == null)
                {
                    _Cache = new Cache<string, string>(cacheSize, cacheDuration);
                }
            }

        }

        /// <summary>
        /// Creates the cache on demand and returns string.Empty when the key is absent; the key is
        /// looked up exactly as passed.
        /// </summary>
        private string GetCachedTarget(string aliasName)
        {
            string target = string.Empty;
            lock (padlock)
            {
                CreateCache();
                if (_Cache.ContainsKey(aliasName))
                {
                    _Cache.TryGetValue(aliasName, out target);
                }
            }
            return target;
        }
        /// <summary>
        /// Entries are stored under the lower-cased key, and an existing entry is never
        /// overwritten, so a changed target only appears after ClearCache.
        /// </summary>
        private void AddToCache(string aliasName, string target)
        {

            lock (padlock)
            {
                CreateCache();
                if (!_Cache.ContainsKey(aliasName.ToLower()))
                {
                    _Cache.Add(aliasName.ToLower(), target);
                }
            }

        }
        /// <summary>
        /// Clear the alias cache
        /// </summary>
        public void ClearCache()
        {
            // Dropping the whole instance, rather than its entries, means the next lookup rebuilds
            // it with the size and duration settings current at that moment.
            lock (padlock)
            {
                if (_Cache != null)
                {
                    _Cache = null;
                }
            }
        }

        #endregion
        #region GetAlias - Called by Taxonomy API
        /// <summary>
        /// Used by the taxonomy side to find a content item's alias: the alias cache is consulted
        /// only when both auto aliasing and caching are on, otherwise the default alias is read
        /// from the database.
        /// </summary>
        public static string GetAlias(long contentId, int languageId)
        {
            string aliasName = string.Empty;
            if (UrlAliasSettingsBL.IsAutoAliasingEnabled && UrlAliasSettingsBL.EnableAutoCaching)
            {
                aliasName = UrlAliasCache.GetAutoAliasForContent(contentId, languageId);
            }
            if (string.IsNullOrEmpty(aliasName))
            {
                UrlAliasAutoData result = UrlAliasAutoDal.GetDefaultAlias(contentId, languageId);
                // A result with an alias name is added to the taxonomy or folder cache according
                // to its type, so the next call for this content can be answered from the cache.
                if (!string.IsNullOrEmpty(result.AliasName) && UrlAliasSettingsBL.EnableAutoCaching)
                {
                    if (result.AutoAliasType == Enums.AutoAliasType.Taxonomy)
                    {
                       UrlAliasCache.AddToTaxonomyCache(result);
                       
                    }
                    if (result.AutoAliasType == Enums.AutoAliasType.Collection)
                    {
                          UrlAliasCache.AddToFolderCache(result);
                    }
                }
                aliasName = result.AliasName;
            }
            return aliasName;
        }
        #endregion
        #region GetTarget - Called by IIS Module
        /// <summary>
        /// Static request-path lookup that uses UrlAliasCache rather than this class's own cache,
        /// and takes the site and content language into account.
        /// </summary>
        public static string GetTarget(string urlAlias, string host, string queryString, string fileExtension, EkRequestInformation requestInfo)
        {
            
            string target = string.Empty;
            string site = string.Empty;
            site = Utilities.GetSite(requestInfo, host);
            // The language comes from the request information, so the same alias can resolve to
            // different targets per language.
            int contentLanguage = Utilities.GetContentLanguage(requestInfo);
            Utilities.WriteToTrace("Auto Alias GetTarget:LanguageId = " + contentLanguage.ToString());
            if (UrlAliasSettingsBL.EnableAutoCaching)
            {
                Utilities.WriteToTrace("Auto Alias GetTarget: Get the value from the cache");
                Utilities.WriteToTrace("Auto Alias GetTarget:Cache Parameters UrlAlias = " + urlAlias);
                Utilities.WriteToTrace("Auto Alias GetTarget:Cache Parameters Site = " + site);
                Utilities.WriteToTrace("Auto Alias GetTarget:Cache Parameters LanguageId = " + contentLanguage);
                Utilities.WriteToTrace("Auto Alias GetTarget:Cache Parameters LanguageId = " + contentLanguage);
                target = UrlAliasCache.GetAutoAliasTarget(urlAlias, site, contentLanguage, fileExtension);
                Utilities.WriteToTrace("Auto Alias GetTarget: CacheValue = " + target);
               
            }
            if (string.IsNullOrEmpty(target))
            {
                Utilities.WriteToTrace("Auto Alias GetTarget: Get target from the database using Stored Procedure cms_UrlAliasAutoTarget");
                Utilities.WriteToTrace("Auto Alias GetTarget:spParameters UrlAlias = " + urlAlias);
                Utilities.WriteToTrace("Auto Alias GetTarget:spParameters Site = " + site);
                Utilities.WriteToTrace("Auto Alias GetTarget:spParameters LanguageId = " + contentLanguage);
                Utilities.WriteToTrace("Auto Alias GetTarget:spParameters DefaultContentLanguage = " + requestInfo.DefaultContentLanguage.ToString());
                // DisableLanguageAwareness and the default content language are passed on, so the
                // data-access lookup decides whether and how to fall back between languages.
                UrlAliasAutoData spItem = UrlAliasAutoDal.GetTarget(urlAlias, site, contentLanguage, requestInfo.DefaultContentLanguage, UrlAliasSettingsBL.DisableLanguageAwareness);
                // When caching is on, the item is added to the cache of its own type without
                // checking whether its Target is empty.
                if (UrlAliasSettingsBL.EnableAutoCaching && spItem.AutoAliasType == Enums.AutoAliasType.Taxonomy)
                {
                    Utilities.WriteToTrace("Auto Alias GetTarget: Add the taxonomy Alias to the cache");
                    UrlAliasCache.AddToTaxonomyCache(spItem);
                }
                if (UrlAliasSettingsBL.EnableAutoCaching && spItem.AutoAliasType == Enums.AutoAliasType.Collection)
                {
                    Utilities.WriteToTrace("Auto Alias GetTarget: Add the folder Alias to the cache");
                    UrlAliasCache.AddToFolderCache(spItem);
                }
                target = spItem.Target;
                Utilities.WriteToTrace("Auto Alias GetTarget: Database Value = " + target);
            }
            // Same query-string merge as the instance GetTarget: the target's path is kept and its
            // query combined with the incoming one according to QueryStringAction.
            if (!string.IsNullOrEmpty(queryString) && !string.IsNullOrEmpty(target))
            {
                Utilities.QuickLink ql = new Utilities.QuickLink(target);
                string qs = Utilities.QueryAction(queryString, ql.Query, UrlAliasSettingsBL.QueryStringAction);
                target = ql.Path + qs;
            }
            Utilities.WriteToTrace("Auto Alias GetTarget: returnValue = " + target);
            return target;
        }
        #endregion

        #region Events

        /// <summary>
        /// Each strategy is called in list order with a new CmsEventArgs; an exception from one
        /// stops the remaining strategies and the calling operation.
        /// </summary>
        private void OnBeforeAddAlias(UrlAliasAutoData data)
        {
            foreach (UrlAliasingStrategy strategy in Strategies)
            {
                strategy.OnBeforeAddAutoAlias(data, new CmsEventArgs());
            }
        }
        private void OnAfterAddAlias(UrlAliasAutoData data)
        {
            foreach (UrlAliasingStrategy strategy in Strategies)
            {
                strategy.OnAfterAddAutoAlias(data, new CmsEventArgs());
            }
        }
        private void OnBeforeUpdateAlias(UrlAliasAutoData data)
        {
            foreach (UrlAliasingStrategy strategy in Strategies)
            {
                strategy.OnBeforeUpdateAutoAlias(data, new CmsEventArgs());
            }
        }
        private void OnAfterUpdateAlias(UrlAliasAutoData data)
        {
            foreach (UrlAliasingStrategy strategy in Strategies)
            {
                strategy.OnAfterUpdateAutoAlias(data, new CmsEventArgs());
            }
        }
        private void OnBeforeDeleteAlias(long id)
        {
            foreach (UrlAliasingStrategy strategy in Strategies)
            {
                strategy.OnBeforeDeleteAutoAlias(id, new CmsEventArgs());
            }
        }
        private void OnAfterDeleteAlias(long id)
        {
            foreach (UrlAliasingStrategy strategy in Strategies)
            {
                strategy.OnAfterDeleteAutoAlias(id, new CmsEventArgs());
            }
        }
        #endregion
        #region Private Methods
        /// <summary>
        /// Checks and completes a row before it is written: rejects missing sources and bad
        /// separators, fills the replacement character, sets language and site for taxonomy rows,
        /// and works out SelectedPath.
        /// </summary>
        private void ValidateRow(Enums.EditMode editMode, UrlAliasAutoData newRow, UrlAliasAutoData oldRow)
        {
            if (editMode == Enums.EditMode.Add || editMode == Enums.EditMode.Update)
            {
                // A SourceId of -1 means no taxonomy or folder was chosen, and each type reports
                // its own error message.
                if (newRow.AutoAliasType == Enums.AutoAliasType.Taxonomy && newRow.SourceId == -1)
                {
                    throw new DataException(ErrorMessages.InvalidTaxonomy);
                }
                if (newRow.AutoAliasType == Enums.AutoAliasType.Collection && newRow.SourceId == -1)
                {
                    throw new DataException(ErrorMessages.InvalidFolder);
                }
                // An empty replacement character defaults to "_" before the separator check, so
                // the check never sees an empty string.
                if (string.IsNullOrEmpty(newRow.ReplacementCharacter))
                {
                    newRow.ReplacementCharacter = "_";
                }
                if (!IsValidSeperator(newRow.ReplacementCharacter))
                {
                    throw new DataException(ErrorMessages.InValidSeperator);
                }
                if (newRow.PageNameType == Enums.AutoAliasNameType.None)
                {
                    throw new DataException("The PageNameType property is required");
                }
                // Taxonomy rules take the request's content language and SiteId -1, which makes
                // them match every site in the list queries.
                if (newRow.AutoAliasType == Enums.AutoAliasType.Taxonomy)
                {
                    _LanguageId = Utilities.GetContentLanguage(_RequestInfo);
                    newRow.SiteId = -1;
                }
                newRow.LanguageId = _LanguageId;
            }

            // On update the stored SelectedPath is kept unless the source changed, in which case
            // the path is looked up again for the new taxonomy (in the row's language) or folder.
            if (editMode == Enums.EditMode.Update)
            {
                newRow.SelectedPath = oldRow.SelectedPath;
                if (newRow.SourceId != oldRow.SourceId)
                {
                    if (newRow.AutoAliasType == Enums.AutoAliasType.Taxonomy)
                    {
                        newRow.SelectedPath = _UrlAliasAutoDal.GetTaxonomyPath(newRow.SourceId, newRow.LanguageId);
                    }
                    if (newRow.AutoAliasType == Enums.AutoAliasType.Collection)
                    {
                        newRow.SelectedPath = _UrlAliasAutoDal.GetFolderPath(newRow.SourceId);
                    }
                }
            }
            // On add the path is always looked up, since there is no stored row to copy it from.
            if (editMode == Enums.EditMode.Add)
            {
                if (newRow.AutoAliasType == Enums.AutoAliasType.Taxonomy)
                {
                    newRow.SelectedPath = _UrlAliasAutoDal.GetTaxonomyPath(newRow.SourceId, newRow.LanguageId);
                }
                if (newRow.AutoAliasType == Enums.AutoAliasType.Collection)
                {
                    newRow.SelectedPath = _UrlAliasAutoDal.GetFolderPath(newRow.SourceId);
                }
            }
        }
        private int GetRowCount()
        {
            int rowCount = 0;            
            return rowCount;
        }
        /// <summary>
        /// The replacement character is rejected only when it exactly equals one of the listed
        /// values, so "-" passes, "/" fails and a longer string such as "//" passes.
        /// </summary>
        private bool IsValidSeperator(string charSeperator)
        {
            bool isValidSeperator = true;
            char[] seperator = new char[] { '~' };
            // Split on '~' this yields the values [ , \ < > space : | ? ' ] # * & % / . and a
            // final empty string.
            string seperators = @"[~,~\~<~>~ ~:~|~?~'~]~#~*~&~%~/~.~";
            string[] seperatorArray;
            seperatorArray = seperators.Split(seperator);
            foreach (string seperatorItem in seperatorArray)
            {
                if (charSeperator.Equals(seperatorItem))
                {
                    isValidSeperator = false;
                    break;
                }
            }
            return isValidSeperator;
        }
        #endregion
    }
}
