 namespace Jallavik.Cms.UrlAliasing
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Data;
    using System.Configuration;
    using System.Web;
    using System.Linq;
    
    using ekEnum = Jallavik.Cms.Common.EkEnumeration;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;

    /// <summary>
    /// Business logic for manual URL aliases.
    /// </summary>
    /// <remarks></remarks>
    internal class UrlAliasManualBL
    {
        #region Fields

        private EkRequestInformation _RequestInfo;
        private UrlAliasManualDal _UrlAliasManualDal;
        private UrlAliasSettingsBL _UrlAliasSettingsBL;
        /// <summary>
        /// Guards creation and reset of the shared static alias cache and edits to its per-site
        /// lists, all of which are shared across requests and instances.
        /// </summary>
        private static readonly object padlock = new object();
        /// <summary>
        /// Shared by all instances. Keyed by site name; each value holds the alias rows already
        /// resolved for that site. Null until first use and again after ClearCache.
        /// </summary>
        private static Cache<string, List<UrlAliasManualData>> _Cache;

        /// <summary>
        /// Extension handlers notified around add, update and delete. Loaded once on first use and
        /// then kept for the life of the process.
        /// </summary>
        private static List<UrlAliasingStrategy> _strategies;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Constructs a new instance.
        /// </summary>
        /// <param name="requestInformation"> The request information.</param>
        public UrlAliasManualBL(EkRequestInformation requestInformation)
        {
            // The request information is checked and may be replaced before the data-access object
            // is built from it, so CreateDalInstance must run after this.
            _RequestInfo = requestInformation;
            EkRequestInformation.ValidateRI(ref _RequestInfo);
            CreateDalInstance();
        }

        #endregion Constructors

        #region Properties

        private static List<UrlAliasingStrategy> Strategies
        {
            get
            {
                // Lazy load with no lock. Two threads arriving together may each build the list,
                // and the later assignment wins.
                if ( _strategies == null )
                {
                    _strategies = ObjectFactory.GetStrategyList<UrlAliasingStrategy>( "UrlAliasing" );
                }

                return _strategies;
            }
        }

        #endregion Properties

        #region Public Methods

        /// <summary>
        /// Gets the alias target.
        /// </summary>
        /// <param name="urlAlias">The URL alias.</param>
        /// <param name="host">The host.</param>
        /// <param name="tracing">The tracing.</param>
        /// <returns></returns>
        public string GetTarget(string urlAlias, string host, Tracing tracing)
        {
            // An empty query string means the stored target is returned without any query-string
            // merging.
            return GetTarget(urlAlias, host, tracing, string.Empty);
        }

        /// <summary>
        /// Returns the target for an Alias.
        /// If queryString is passed in, target in the cache or database may be modified.
        /// Then you must use QueryStringAction setting based on how the alias data was retrieved.
        /// <para>If the data was retrieved from the database, use the QueryStringAction value from the row.</para>
        /// <para>If the data was reteieved from the cache, use the QueryStringAction value from the web.config.</para> 
        /// </summary>
        /// <param name="urlAlias">The URL alias.</param>
        /// <param name="host">The host.</param>
        /// <param name="tracing">The Tracing.</param>
        /// <param name="queryString">Query string.</param>
        /// <returns></returns>
        public string GetTarget(string urlAlias, string host, Tracing tracing, string queryString)
        {
            string site;
            string returnValue = string.Empty;
            UrlAliasManualData row = Utilities.NullUrlAliasManualData;
            int languageId;

            // The language is read before the enabled check because the cache and the database
            // lookups are both language specific.
            languageId = Utilities.GetContentLanguage(this._RequestInfo);

            if (!UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                return string.Empty;
            }
            // The host is lower-cased before mapping it to a site, so host case does not change
            // which site is looked up.
            site = Utilities.GetSite(this._RequestInfo, host.ToLower());
            if (UrlAliasSettingsBL.EnableManualCaching)
            {
                // A cache miss returns the null row, whose Target is expected to be empty so that
                // the database lookup below runs.
                row = GetCachedTarget(site, urlAlias, languageId);
                returnValue = row.Target;
                WriteToTrace(tracing, "Cache Target Lookup: " + returnValue);
            }
            // Reached on a cache miss or when caching is off. An empty target means there is no
            // alias, not an error.
            if (returnValue == string.Empty)
            {
                // When language awareness is disabled, the default content language is passed so
                // that the lookup can fall back to it.
                row = this._UrlAliasManualDal.GetTargetUrl(urlAlias, site, languageId, this._RequestInfo.DefaultContentLanguage, UrlAliasSettingsBL.DisableLanguageAwareness);
                returnValue = row.Target;
                if (!string.IsNullOrEmpty(returnValue) && UrlAliasSettingsBL.EnableManualCaching)
                {
                    // The row is marked enabled before caching because only rows the database
                    // resolved as live are stored, and cached lookups rely on that flag.
                    row.IsEnabled = true;
                    // The cache key here is the row's own host name, and AddtoCache lower-cases
                    // it.
                    this.AddtoCache(row.HostName, row);
                }
            }
            if (!string.IsNullOrEmpty(queryString) && !string.IsNullOrEmpty(returnValue))
            {
                ekEnum.QueryStringActionType action = UrlAliasSettingsBL.QueryStringAction;
                // A non-zero action stored on the row overrides the site-wide setting. Zero means
                // "use the setting". For a cache hit the row is the cached copy, so its stored
                // action applies as well.
                if (row.QueryStringAction != 0)
                {
                    action = row.QueryStringAction;
                }
                // The target is split into path and query so that the incoming query string can be
                // merged with the target's own query string. For example, target "page.aspx?id=5"
                // with incoming "x=1" gives path "page.aspx", and the query part is decided by the
                // action.
                var quickLink = new Utilities.QuickLink(returnValue);
                string strQuery = Utilities.QueryAction(queryString, quickLink.Query, action);
                returnValue = quickLink.Path + strQuery;
            }
            return returnValue;
        }

        /// <summary>
        /// Gets the get.
        /// </summary>
        /// <param name="aliasId">The alias id.</param>
        /// <returns></returns>
        public UrlAliasManualData GetItem(long aliasId)
        {
            UrlAliasManualData row;
            List<UrlAliasManualData> rows;
            // PagingInfo(0) is used throughout this class for unpaged reads.
            PagingInfo paging = new PagingInfo(0);
            rows = this.ReadData(paging, 0, aliasId, UrlAliasSettingsBL.PageExtensions);
            if (rows.Count > 0)
            {
                row = rows[0];
            }
            else
            {
                // Returns null when no alias has this id, unlike the other lookups, which return
                // an empty row. Callers such as SetDefault dereference the result directly.
                row = null;
            }
            return row;
        }

        /// <summary>
        /// Gets the item on site.
        /// </summary>
        /// <param name="siteId">The site id.</param>
        /// <param name="aliasName">Name of the alias.</param>
        /// <returns></returns>
        public UrlAliasManualData GetItem(long siteId, string aliasName)
        {
            UrlAliasManualData row;
            List<UrlAliasManualData> rows;
            PagingInfo paging = new PagingInfo(0);
            rows = this.ReadData(paging, 0, SiteId: siteId, AliasName: aliasName, FileExtension: UrlAliasSettingsBL.PageExtensions);
            if (rows.Count > 0)
            {
                row = rows[0];
            }
            else
            {
                // No match yields an empty row with id 0 instead of null.
                row = new UrlAliasManualData(0, 0, string.Empty, string.Empty);
            }
            return row;
        }

        /// <summary>
        /// Gets the primary alias.
        /// </summary>
        /// <param name="contentId">The content id.</param>
        /// <returns></returns>
        public UrlAliasManualData GetPrimaryAlias(long contentId)
        {
            UrlAliasManualData row;
            List<UrlAliasManualData> rows = new List<UrlAliasManualData>();
            PagingInfo paging = new PagingInfo(0);
            int languageId = Utilities.GetContentLanguage(this._RequestInfo);
            
            // The list was just created empty, so this branch always runs.
            if (rows.Count == 0)
            {
                // Only the enabled default alias for the current content language counts as
                // primary.
                rows = this.ReadData(paging, 0, FileExtension: UrlAliasSettingsBL.PageExtensions, ContentId: contentId, IsDefault: true, IsEnabled:true, ContentLanguage: languageId);
            }
            if (rows.Count > 0)
            {
                row = rows[0];
            }
            else
            {
                row = new UrlAliasManualData(0, 0, string.Empty, string.Empty);
            }
            return row;

        }

        /// <summary>
        /// Gets the alias for content.
        /// </summary>
        /// <param name="contentId">The content id.</param>
        /// <returns></returns>
        public string GetAliasForContent(long contentId)
        {
            // This goes straight to data access and does not check whether manual aliasing is
            // enabled, unlike ReadData.
            return _UrlAliasManualDal.GetAlias(contentId, UrlAliasSettingsBL.PageExtensions);
        }

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="paging">The paging.</param>
        /// <param name="orderBy">The order by.</param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            int languageId = Utilities.GetContentLanguage(this._RequestInfo);
            return this.ReadData(paging, orderBy, FileExtension: UrlAliasSettingsBL.PageExtensions, ContentLanguage: languageId);
        }

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="paging">The paging.</param>
        /// <param name="contentId">The content id.</param>
        /// <param name="onlyEnabled">if set to <c>true</c> [only enabled].</param>
        /// <param name="orderBy">The order by.</param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, long contentId, bool onlyEnabled, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            return GetList(paging, contentId, onlyEnabled, true, orderBy);
        }

        /// <summary>
        /// Retrieves a list of all aliases based on the site ID.
        /// </summary>
        /// <param name="paging">The paging.</param>
        /// <param name="siteId">The site ID.</param>
        /// <param name="contentLanguage">The content language filter. If contentLanguage is -1, no filtering criteria.</param>
        /// <param name="orderBy">The order by.</param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, long siteId, int contentLanguage, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            return this.GetList(paging, siteId, contentLanguage, default(EkEnumeration.UrlAliasSearchField), string.Empty, orderBy);
        }

        /// <summary>
        /// Gets a list for a given field-value and contentLanguage with a site ID select criteria
        /// </summary>
        /// <param name="paging">Paging parameters for the select. Optional: if values represent
        /// all rows (start row <= 0 and end row < 0) or number of rows to return is 0 (end row - start row = 0).
        /// (This is for cases when entire table should be returned.)</param>
        /// <param name="siteId">Iste ID criteria</param>
        /// <param name="contentLanguage">Content language of the item for search or -1 for none-specified.</param>
        /// <param name="field">Field where value should be </param>
        /// <param name="value">Value to search for on the given <paramref name="field"/></param>
        /// <param name="orderBy">How results should be ordered.</param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, long siteId, int contentLanguage, EkEnumeration.UrlAliasSearchField field, string value, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            string where;
            int languageId = contentLanguage;
            string condition = string.Empty;
            // -1 means "any language", so the language condition is added only for other values.
            if (contentLanguage != -1)
            {
                condition =  " and ContentLanguage = " + languageId.ToString();
            }
            where = "SiteId = " + siteId.ToString() + condition  + " and FileExtension IN (" + Utilities.GetFileExtSqlFormat(UrlAliasSettingsBL.PageExtensions) + ")";
            where += BuildWhere(field, value);
            // An empty search value selects the plain read. Otherwise the value is passed as free
            // search text to the data layer.
            if (string.IsNullOrEmpty(value))
            {
                return this.ReadData(paging, orderBy, SiteId: siteId, ContentLanguage: languageId);
            }
            else
            {
                return this.ReadDataBySearchText(paging, orderBy, SiteId: siteId, ContentLanguage: languageId, SearchText:value);
            }
        }

        /// <summary>
        /// Retrieves a list of all aliases based on the site ID.
        /// </summary>
        /// <param name="paging">The paging.</param>
        /// <param name="siteId">The site ID.</param>
        /// <param name="orderBy">The order by.</param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, long siteId, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            int languageId = Utilities.GetContentLanguage(this._RequestInfo);
            return this.GetList(paging, siteId, languageId, orderBy);
        }

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="paging">The paging.</param>
        /// <param name="contentId">The content id.</param>
        /// <param name="onlyEnabled">if set to <c>true</c> [only enabled].</param>
        /// <param name="filterExtension">if set to <c>true</c> [filter extension].</param>
        /// <param name="orderBy">The order by.</param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(PagingInfo paging, long contentId, bool onlyEnabled, bool filterExtension, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            int languageId = Utilities.GetContentLanguage(this._RequestInfo);
            // Language 0 means the request has no usable content language. The read is refused
            // rather than matching every language.
            if (languageId == 0)
            {
                throw new Exception("Could not determine the content language");
            }
            // Null leaves the extension filter off, so aliases with any extension are returned.
            string fileExtension = filterExtension ? UrlAliasSettingsBL.PageExtensions : null;
            // Null means "enabled or disabled". Only true is ever passed as a filter, never false.
            bool? enabled = null;
            if (onlyEnabled)
            {
                enabled = true;
            }
            return this.ReadData(paging, orderBy, FileExtension: fileExtension, ContentId: contentId, IsEnabled: enabled, ContentLanguage: languageId);
        }
        /// <summary>
        /// Gets all manual urls for the given content ID and the language ID given
        /// </summary>
        /// <param name="contentId"></param>
        /// <param name="languageId"></param>
        /// <returns></returns>
        public List<UrlAliasManualData> GetList(long contentId, int languageId)
       {
            // Same rule as above: a language of 0 is rejected.
            if (languageId == 0)
            {
                throw new Exception("Could not determine the content language");
            }

            // Order 0 is the enum's default ordering. No extension or enabled filter is applied,
            // so disabled aliases are returned too.
            return this.ReadData(new PagingInfo(0), 0, ContentId : contentId, ContentLanguage : languageId);
        }
        #region Read Data

        /// <summary>
        /// Reads the data.
        /// </summary>
        /// <param name="paging">The paging.</param>
        /// <param name="where">The where.</param>
        /// <param name="orderBy">The order by.</param>
        /// <returns></returns>
        private List<UrlAliasManualData> ReadData(PagingInfo paging, string where, EkEnumeration.UrlAliasingOrderBy orderBy)
        {
            List<UrlAliasManualData> rows = new List<UrlAliasManualData>();
            // When manual aliasing is off, every read yields an empty list, never null.
            if (UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                rows = this._UrlAliasManualDal.GetAliases(paging, where, orderBy);
            }
            return rows;
        }

        /// <summary>
        /// Reads the data.
        /// </summary>
        /// <param name="paging">The paging.</param>
        /// <param name="orderBy">The order by.</param>
        /// <param name="AliasId">The alias id.</param>
        /// <param name="FileExtension">The fileextension.</param>
        /// <param name="SiteId">The site id.</param>
        /// <param name="AliasName">Name of the alias.</param>
        /// <param name="ContentId">The content id.</param>
        /// <param name="IsDefault">The isdefault.</param>
        /// <param name="IsEnabled">The isenabled.</param>
        /// <param name="ContentLanguage">The content language.</param>
        /// <returns></returns>
        private List<UrlAliasManualData> ReadData(PagingInfo paging,
                                            EkEnumeration.UrlAliasingOrderBy orderBy = 0,
                                            long? AliasId = null,
                                            string FileExtension = null,
                                            long? SiteId = null,
                                            string AliasName = null,
                                            long? ContentId = null,
                                            bool? IsDefault = null,
                                            bool? IsEnabled = null,
                                            int? ContentLanguage = null)
        {
            List<UrlAliasManualData> rows = new List<UrlAliasManualData>();
            if (UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                // The trailing null is the search text, which this overload never sends.
                rows = this._UrlAliasManualDal.GetAliases(paging, orderBy, AliasId, FileExtension, SiteId, AliasName, ContentId, IsDefault, IsEnabled, ContentLanguage, null);
            }
            return rows;
        }
        /// <summary>
        /// Reads the data.
        /// </summary>
        /// <param name="paging">The paging.</param>
        /// <param name="orderBy">The order by.</param>
        /// <param name="AliasId">The alias id.</param>
        /// <param name="FileExtension">The fileextension.</param>
        /// <param name="SiteId">The site id.</param>
        /// <param name="AliasName">Name of the alias.</param>
        /// <param name="ContentId">The content id.</param>
        /// <param name="IsDefault">The isdefault.</param>
        /// <param name="IsEnabled">The isenabled.</param>
        /// <param name="ContentLanguage">The content language.</param>
        /// <param name="SearchText">The search text.</param>
        /// <returns></returns>
        private List<UrlAliasManualData> ReadDataBySearchText(PagingInfo paging,
                                            EkEnumeration.UrlAliasingOrderBy orderBy = 0,
                                            long? AliasId = null,
                                            string FileExtension = null,
                                            long? SiteId = null,
                                            string AliasName = null,
                                            long? ContentId = null,
                                            bool? IsDefault = null,
                                            bool? IsEnabled = null,
                                            int? ContentLanguage = null,
                                            string SearchText = null)
        {
            List<UrlAliasManualData> rows = new List<UrlAliasManualData>();
            if (UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                rows = this._UrlAliasManualDal.GetAliases(paging, orderBy, AliasId, FileExtension, SiteId, AliasName, ContentId, IsDefault, IsEnabled, ContentLanguage, SearchText);
            }
            return rows;
        }

        #endregion Read Data

        #region Add Data

        /// <summary>
        /// Adds the alias.
        /// </summary>
        /// <param name="row">The row.</param>
        /// <returns></returns>
        public UrlAliasManualData Add(UrlAliasManualData row)
        {
            // Placeholder result. It is returned only if no exception escapes, and in that case it
            // has been replaced by the re-read row.
            UrlAliasManualData createdRow = new UrlAliasManualData(0, 0, string.Empty, string.Empty);

            // Writes are refused outright when manual aliasing is off, unlike reads, which just
            // return nothing.
            if (!UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                throw new DataException(ErrorMessages.DisableManualAlias);
            }

            using (SqlConnection connection = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                connection.Open();
                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        // Both -1 and 0 mean "not specified" and are replaced with the request's
                        // content language. This must happen before the site and library lookups,
                        // which depend on the language.
                        if (row.ContentLanguage == -1 || row.ContentLanguage == 0)
                        {
                            row.ContentLanguage = Utilities.GetContentLanguage(this._RequestInfo);
                        }
                        // The site is always derived from the content, so any SiteId supplied by
                        // the caller is overwritten.
                        row.SiteId = this._UrlAliasManualDal.GetSiteId(row.ContentId, row.ContentLanguage);

                        // A library id of 0 asks for it to be derived from the content.
                        // ValidateRow still rejects 0 if no library is found.
                        if (row.LibraryId == 0)
                        {
                            row.LibraryId = this._UrlAliasManualDal.GetLibraryId(row.ContentId, row.ContentLanguage);
                        }
                        // Validation runs inside the transaction because it may reset other rows'
                        // default flags. It also normalises the row, trimming leading slashes,
                        // adding "?" to the query string and setting default/enabled flags, before
                        // the before-handlers see it.
                        this.ValidateRow(transaction, EditMode.Inserting, row, null);
                        OnBeforeAddAlias( row );
                        // The insert is expected to set row.Id, which the re-read below depends
                        // on.
                        this._UrlAliasManualDal.CreateRecord(transaction, row);
                        transaction.Commit();
                        // After-handlers run only once the insert is committed. A handler
                        // exception still reaches the generic catch, and at that point the insert
                        // is already durable.
                        OnAfterAddAlias( row );
                        // The row is re-read through a separate read path, so it must come after
                        // the commit to see the new record.
                        createdRow = this.GetItem(row.Id);
                    }
                    catch (SqlException sqlEx)
                    {
                        // 2627 is SQL Server's unique-constraint violation. It is turned into the
                        // duplicate-alias message so callers see the same text as the pre-check in
                        // ValidateRow.
                        if (sqlEx.Number == 2627)
                        {
                            throw new Exception(ErrorMessages.DuplicateManualAlias);
                        }
                        throw;
                    }
                    catch
                    {
                        // Rolling back also disposes the transaction. The enclosing using block
                        // then disposes it a second time.
                        this.RollBackTransaction(transaction);
                        throw;
                    }
                }
            }
            return createdRow;
        }

        /// <summary>
        /// Method to copy the manual URl Alias from the user source content to the target content
        /// </summary>
        /// <param name="sourceContentId"></param>
        /// <param name="targetContentId"></param>
        /// <param name="folderId"></param>
        public void CopyUrlAlias(long sourceContentId, long targetContentId, long folderId, int languageId)
        {
            // Only aliases in the given language are copied, including disabled ones.
            List<UrlAliasManualData> urlAliases = GetList(sourceContentId, languageId);
            string aliasValidationCheck;
            UrlAliasManualData urlAliasManualData;
            foreach(UrlAliasManualData urlAlias in urlAliases)
            {
                // Uniqueness is checked against the site owning the target folder. Names that fail
                // any check are skipped silently rather than stopping the copy.
                aliasValidationCheck = ValidateAliasName(folderId, urlAlias.AliasName, urlAlias.FileExtension, languageId);
                if(string.IsNullOrEmpty(aliasValidationCheck))
                {
                    // This is the same object that was read for the source content, not a copy, so
                    // the source row's fields are changed here before it is added for the target.
                    urlAliasManualData = urlAlias;
                    urlAliasManualData.ContentId = targetContentId;
                    urlAliasManualData.ContentLanguage = languageId;
                    // Zero makes Add look up the library entry for the target content.
                    urlAliasManualData.LibraryId = 0;
                    Add(urlAliasManualData);
                }
            }
        }

        #endregion Add Data

        #region Update Data

        /// <summary>
        /// Updates the alias.
        /// </summary>
        /// <param name="row">The row.</param>
        /// <returns></returns>
        public UrlAliasManualData Update(UrlAliasManualData row)
        {
            UrlAliasManualData beforeRow = null;
            UrlAliasManualData updatedRow;

            if (!UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                throw new DataException(ErrorMessages.DisableManualAlias);
            }
            using (SqlConnection connection = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                connection.Open();
                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        // The stored row is read before validation so that changes to name,
                        // extension, content, library and default/enabled flags can be detected
                        // against it.
                        beforeRow = this.GetItem(row.Id);
                        this.ValidateRow(transaction, EditMode.Updating, row, beforeRow);
                        OnBeforeUpdateAlias( row );
                        // The row written is the one ValidateRow may have changed, for example
                        // with IsDefault cleared or IsEnabled forced on.
                        this._UrlAliasManualDal.UpdateRecord(transaction, row);
                        transaction.Commit();
                        OnAfterUpdateAlias( row );
                        updatedRow = this.GetItem(row.Id);
                    }
                    catch (SqlException sqlEx)
                    {
                        // Rollback must come before the exception is translated, because the new
                        // exception leaves this block.
                        this.RollBackTransaction(transaction);
                        if (sqlEx.Number == 2627)
                        {
                            throw new Exception(ErrorMessages.DuplicateManualAlias);
                        }
                        throw;
                    }
                    catch
                    {
                        this.RollBackTransaction(transaction);
                        throw;
                    }
                }
            }
            return updatedRow;
        }

        /// <summary>
        /// Sets the default.
        /// </summary>
        /// <param name="aliasId">The alias id.</param>
        /// <returns></returns>
        public UrlAliasManualData SetDefault(long aliasId)
        {
            // GetItem returns null for an unknown id, so each of these helpers needs an existing
            // alias id.
            UrlAliasManualData row = null;
            row = this.GetItem(aliasId);
            // Update then resets the other defaults for the same content and language and forces
            // this row enabled.
            row.IsDefault = true;
            return this.Update(row);
        }

        /// <summary>
        /// Enables the alias.
        /// </summary>
        /// <param name="aliasId">The alias id.</param>
        /// <returns></returns>
        public UrlAliasManualData EnableAlias(long aliasId)
        {
            UrlAliasManualData row = null;
            row = this.GetItem(aliasId);
            // The other flags are left as stored, so ValidateRow's default rules still apply on
            // the update.
            row.IsEnabled = true;
            return this.Update(row);
        }

        /// <summary>
        /// Disables the alias.
        /// </summary>
        /// <param name="aliasId">The alias id.</param>
        /// <returns></returns>
        public UrlAliasManualData DisableAlias(long aliasId)
        {
            UrlAliasManualData row = null;
            row = this.GetItem(aliasId);
            // Disabling is refused by ValidateRow when this is the default alias or the only alias
            // for its content.
            row.IsEnabled = false;
            return this.Update(row);
        }

        /// <summary>
        /// Updates the site id.
        /// </summary>
        /// <param name="contentId">The content id.</param>
        public void UpdateSiteId(long contentId)
        {
            try
            {
                // Site membership is recalculated from the content's current location in the
                // request's content language.
                int languageId = Utilities.GetContentLanguage(this._RequestInfo);
                long siteId = this._UrlAliasManualDal.GetSiteId(contentId, languageId);
                this._UrlAliasManualDal.UpdateSiteId(contentId, languageId, siteId);
            }
            catch (SqlException sqlEx)
            {
                // A duplicate means the moved content's aliases would collide on the new site. All
                // of that content's aliases are deleted without the usual checks before the error
                // is raised, so the caller sees the error after the delete.
                if (sqlEx.Number == 2627)
                {
                    this.Delete(contentId, true);
                    throw new Exception(ErrorMessages.DuplicateMoveManualAlias);
                }
                throw;
            }
            catch
            {
                throw;
            }
        }

        #endregion Update Data

        #region Delete Data

        /// <summary>
        /// Deletes the specified alias id.
        /// </summary>
        /// <param name="aliasId">The alias id.</param>
        public void Delete(long aliasId)
        {
            if (!UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                throw new DataException(ErrorMessages.DisableManualAlias);
            }
            using (SqlConnection connection = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                connection.Open();
                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        UrlAliasManualData beforeRow = null;
                        // The stored row supplies the content and default flag that the deletion
                        // rule checks.
                        beforeRow = this.GetItem(aliasId);
                        // Refuses to delete the default alias while other aliases for the same
                        // content and language remain.
                        this.ValidateRow(transaction, EditMode.Deleting, null, beforeRow);
                        // Handlers receive only the id. The row is still present when the
                        // before-handler runs.
                        OnBeforeDeleteAlias( aliasId );
                        this._UrlAliasManualDal.DeleteRecord(transaction, beforeRow);
                        transaction.Commit();
                        OnAfterDeleteAlias( aliasId );
                    }
                    catch
                    {
                        this.RollBackTransaction(transaction);
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// Deletes the specified content id.
        /// </summary>
        /// <param name="contentId">The content id.</param>
        /// <param name="forceDelete">if set to <c>true</c> [force delete].</param>
        public void Delete(long contentId, bool forceDelete)
        {
            UrlAliasManualData beforeRow = null;
            List<UrlAliasManualData> rows;
            PagingInfo paging = new PagingInfo(0);
            // This overload does not check whether manual aliasing is enabled. When it is off, the
            // read below returns nothing and no rows are deleted.
            using (SqlConnection connection = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                connection.Open();
                using (SqlTransaction transaction = connection.BeginTransaction())
                {
                    // All aliases for the content in the request's language are read, enabled or
                    // not, with any file extension.
                    rows = this.GetList(paging, contentId, false, false, 0);
                    foreach (UrlAliasManualData r in rows)
                    {
                        beforeRow = r;
                        // With forceDelete, the default-alias rule is skipped so that every row
                        // can be removed, including the default.
                        if (!forceDelete)
                        {
                            this.ValidateRow(transaction, EditMode.Deleting, null, beforeRow);
                        }
                        OnBeforeDeleteAlias(beforeRow.Id);
                        this._UrlAliasManualDal.DeleteRecord(transaction, beforeRow);
                        // After-handlers run before the commit, so they see the deletion before it
                        // is durable. If the commit fails, they have already been told.
                        OnAfterDeleteAlias(beforeRow.Id);
                    }
                    // There is no catch here. An exception leaves the transaction uncommitted, and
                    // disposing it rolls back the deletes.
                    transaction.Commit();
                }
            }
            // Cache removal comes after the commit, so readers do not drop and then re-cache rows
            // that are still being deleted.
            UrlAliasCache.RemoveCacheForDeletedContent(contentId, this._RequestInfo.ContentLanguage);
        }

        /// <summary>
        /// Deletes the site.
        /// </summary>
        /// <param name="siteId">The site id.</param>
        public void DeleteSite(long siteId)
        {
            if (!UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                throw new DataException(ErrorMessages.DisableManualAlias);
            }
            int results = this._UrlAliasManualDal.DeleteSite(siteId);
            // The shared cache is dropped entirely, not just this site's entry, and only when
            // something was actually deleted.
            if (results > 0)
            {
                this.ClearCache();
            }

        }

        /// <summary>
        /// Used for adding alias from workarea
        /// will delete from manualaliases table using LibraryId 
        /// and AliasName from _RequestInfo
        /// </summary>
        /// <param name="LibraryId">The library id.</param>
        public void DeleteLink(long LibraryId)
        {
            if (!UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                throw new DataException(ErrorMessages.DisableManualAlias);
            }
            int results = this._UrlAliasManualDal.DeleteLink(LibraryId);
            if (results > 0)
            {
                // Same rule: the whole cache is dropped only when rows were removed.
                this.ClearCache();
            }
        }

        #endregion Delete Data

        #region misc

        /// <summary>
        /// CheckUnique
        /// </summary>
        /// <param name="aliasName">The alias name.</param>
        /// <returns></returns>
        public string ValidateName(string aliasName)
        {
            // An empty name counts as valid here. Other callers are responsible for rejecting
            // empty names.
            if (string.IsNullOrEmpty(aliasName))
            {
                return string.Empty;
            }

            if (this.HasInvalidCharacters(aliasName))
            {
                return ErrorMessages.InValidCharactersMessage;
            }

            // The checks run in order and the first failure wins. The last two throw instead of
            // returning a message.
            if (aliasName.EndsWith("/"))
            {
                return ErrorMessages.EndingSlash;
            }

            if (this._UrlAliasManualDal.IsNameUnique(aliasName))
            {
                return ErrorMessages.DuplicateManualAlias;
            }

            if (aliasName.EndsWith("."))
            {
                throw new DataException(ErrorMessages.EndingDot);
            }

            if (aliasName.IndexOf("..") > -1)
            {
                throw new DataException(ErrorMessages.ConsecutivePeriods);
            }

            return string.Empty;
        }

        #region new methods
        /// <summary>
        /// Validates the alias name.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="aliasName">Name of the alias.</param>
        /// <param name="fileExtension">The file extension.</param>
        /// <param name="languageId">The language id.</param>
        /// <returns></returns>
        public string ValidateAliasName(HttpContext context, string aliasName, string fileExtension, int languageId)
        {
            // Follows the same convention as IsValidAliasName: empty means valid, otherwise the
            // text is the reason.
            string returnValue = string.Empty;
            string host = string.Empty;

            // Verify that the alias name is valid via IIS rules
            returnValue = this.IsValidAliasName(aliasName);
            if (string.IsNullOrEmpty(returnValue) == false)
            {
                return returnValue; // Not valid, return string with reason
            }

            // Check if Extension is valid
            if (string.IsNullOrEmpty(fileExtension))
            {
                // An extension is required because uniqueness is checked per name plus extension.
                return ErrorMessages.EmptyFileExtension;
            }

            if (context == null)
            {
                // Without a request there is no host from which to find the site, so validation
                // stops with a message.
                return "context is null";
            }
            // The host is derived from the request URL and the configured site path. The
            // uniqueness check uses the site for that host.
            host = Utilities.GetHost(context.Request.Url, this._RequestInfo.SitePath);

            // Check for Unique Aliasing
            long siteId;
            siteId = this._UrlAliasManualDal.GetSiteId(host);

            if (IsAliasNameUnique(siteId, aliasName, fileExtension, languageId) == false)
            {
                return ErrorMessages.DuplicateManualAlias;
            }

            return returnValue;
        }
        /// <summary>
        /// Same checks as the overload above, but the site is found from a folder instead of the
        /// current request, so this works without an HTTP context.
        /// </summary>
        public string ValidateAliasName(long folderId, string aliasName, string fileExtension, int languageId)
        {
            string returnValue = string.Empty;

            // Verify that the alias name is valid via IIS rules
            returnValue = this.IsValidAliasName(aliasName);
            if (string.IsNullOrEmpty(returnValue) == false)
            {
                return returnValue; // Not valid, return string with reason
            }

            // Check if Extension is valid
            if (string.IsNullOrEmpty(fileExtension))
            {
                return ErrorMessages.EmptyFileExtension;
            }

            // Check for Unique Aliasing
            long siteId;
            siteId = this._UrlAliasManualDal.GetSiteId(folderId);

            if (IsAliasNameUnique(siteId, aliasName, fileExtension, languageId) == false)
            {
                return ErrorMessages.DuplicateManualAlias;
            }

            return returnValue;
        }
        #endregion new methods

        #region Helper Functions

        /// <summary>
        /// Creates the instance.
        /// </summary>
        private void CreateDalInstance()
        {
            this._UrlAliasManualDal = new UrlAliasManualDal( this._RequestInfo );
            // A fresh settings instance per request. The settings this class reads are static
            // members.
            this._UrlAliasSettingsBL = new UrlAliasSettingsBL();
        }

        /// <summary>
        /// Rollbacks the transaction.
        /// </summary>
        /// <param name="transaction">The transaction.</param>
        private void RollBackTransaction(SqlTransaction transaction)
        {
            // Null is tolerated so this can be called on any path. After the call the transaction
            // is disposed and must not be used.
            if (transaction != null)
            {
                transaction.Rollback();
                transaction.Dispose();
            }
        }

        /// <summary>
        /// Closes the transaction.
        /// </summary>
        /// <param name="transaction">The transaction.</param>
        private void CloseTransaction(SqlTransaction transaction)
        {
            // Disposes the whole connection, not just the transaction, and only when it is still
            // open.
            if (transaction != null && transaction.Connection != null && transaction.Connection.State == ConnectionState.Open)
            {
                transaction.Connection.Dispose();
            }
        }

        /// <summary>
        /// Builds the where.
        /// </summary>
        /// <param name="field">The field.</param>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        private string BuildWhere(EkEnumeration.UrlAliasSearchField field, string value)
        {
            string strReturn = string.Empty;
            // Content ID
            if (field == EkEnumeration.UrlAliasSearchField.ContentId)
            {
                // Only numeric text is placed into a ContentId comparison.
                if (Jallavik.Cms.Common.EkFunctions.IsNumeric(value))
                {
                    strReturn = " ContentId = " + value;
                }
                else
                {
                    // A non-numeric id is given a comparison intended to match no rows, so the
                    // search returns nothing rather than everything.
                    strReturn = " ContentId = 99999999999";
                }
            }
            
            // Content Title
            if (field == EkEnumeration.UrlAliasSearchField.ContentTitle)
            {
                strReturn = " ContentTitle Like '%" + value + "%'";
            }
            
            // Target
            if (field == EkEnumeration.UrlAliasSearchField.Target)
            {
                strReturn = " Target Like '%" + value + "%'";
            }
            
            // Alias Name
            if (field == EkEnumeration.UrlAliasSearchField.AliasName)
            {
                strReturn = " DisplayAlias Like '%" + value + "%'";
            }
            
            // Any
            if (field == EkEnumeration.UrlAliasSearchField.Any)
            {
                if (Jallavik.Cms.Common.EkFunctions.IsNumeric(value))
                {
                    // In the "any field" search, a numeric value also matches on content id,
                    // combined by OR with the text matches.
                    strReturn = " ContentId = " + value + " or ";
                }
                strReturn = "(" + strReturn + " ContentTitle Like '%" + value + "%' or " +
                        " Target Like '%" + value + "%' or " +
                        " DisplayAlias Like '%" + value + "%')";
            }

            // The fragment is returned with a leading " and " so that it can be appended directly
            // after an existing condition. An unknown field yields an empty string.
            if (!string.IsNullOrEmpty(strReturn))
            {
                strReturn = " and " + strReturn;
            }
            return strReturn;
        }

        /// <summary>
        /// Writes to trace log
        /// </summary>
        /// <param name="tracing">The tracing.</param>
        /// <param name="text">The text.</param>
        private static void WriteToTrace( Tracing tracing, string text )
        {
            // Tracing is optional, and a null tracer disables output.
            if ( tracing != null )
            {
                tracing.AddLine( text );
            }
        }

        /// <summary>
        /// Returns a list of templates assigned to the content and its selected taxonomies.
        /// </summary>
        /// <param name="contentId">the content ID.</param>
        /// <returns></returns>
        public List<LibraryData> GetTemplateList(long contentId)
        {
            var languageId = Utilities.GetContentLanguage(_RequestInfo);
            return _UrlAliasManualDal.GetTemplateList(contentId, languageId);
        }

        /// <summary>
        /// We return the list of site id/names
        /// </summary>
        public Dictionary<long, string> GetSiteList()
        {
            return _UrlAliasManualDal.GetSiteList();
        }

        /// <summary>
        /// Gets a list of all supported file extensions
        /// </summary>
        /// <returns>Returns a sorted list of file extensions.</returns>
        public List<string> GetFileExtensions()
        {
            // The configured page-extension setting is parsed into a sorted list.
            return Utilities.GetFileExtList(UrlAliasSettingsBL.PageExtensions);
        }

        #endregion Helper Functions
        #region Cache

        /// <summary>
        /// Clears the cache.
        /// </summary>
        public void ClearCache()
        {
            // The next cache access recreates the cache empty and rereads the size and duration
            // settings.
            this.ResetCache();
        }

        /// <summary>
        /// Creates the cache object.
        /// </summary>
        private void CreateCacheObject()
        {
            int cacheSize = 0;
            int cacheDuration = 0;
            // Double-checked creation under the lock, so concurrent first requests build only one
            // cache.
            lock (padlock)
            {
                if (_Cache == null)
                {
                    cacheSize = UrlAliasSettingsBL.ManualCacheSize;
                    cacheDuration = UrlAliasSettingsBL.ManualCacheDuration;
                    // Non-positive settings fall back to defaults: 1000 entries and 3600, which is
                    // one hour if the unit is seconds.
                    if (cacheSize <= 0)
                    {
                        cacheSize = 1000;
                    }
                    if (cacheDuration <= 0)
                    {
                        cacheDuration = 3600;
                    }
                    _Cache = new Cache<string, List<UrlAliasManualData>>(cacheSize, cacheDuration);
                }
            }
        }

        /// <summary>
        /// Gets the cached target.
        /// </summary>
        /// <param name="site">The site.</param>
        /// <param name="aliasName">Name of the alias.</param>
        /// <param name="languageId">The language id.</param>
        /// <returns></returns>
        private UrlAliasManualData GetCachedTarget(string site, string aliasName, int languageId)
        {
            // The match is case sensitive. For example, "About" and "about" are different aliases
            // in the cache.
            CachePredicate predicate = new CachePredicate(aliasName, site, languageId, true); //caseSensitiveSearch
            List<UrlAliasManualData> data = null;
            UrlAliasManualData row = Utilities.NullUrlAliasManualData;
            lock (padlock)
            {
            // Ensures the cache exists, because ResetCache may have set it to null since the last
            // call.
            this.CreateCacheObject();
            // Entries are stored under lower-cased site keys, so the site passed here must already
            // be lower case to hit.
            if (_Cache.ContainsKey(site))
            {
                _Cache.TryGetValue(site, out data);
                // The per-site list is read under the same lock that AddtoCache holds while
                // adding to it.
                if (data != null)
                {
                    UrlAliasManualData found = data.Find(predicate.findTarget);
                    if (found != null)
                    {
                        row = found;
                    }
                }
            }
            }
            return row;
        }

        /// <summary>
        /// Adds the cache.
        /// </summary>
        /// <param name="site">The site.</param>
        /// <param name="data">The data.</param>
        private void AddtoCache(string site, UrlAliasManualData data)
        {
            // The empty list is used only when the site has no entry yet. TryGetValue then swaps
            // in whichever list is actually stored.
            List<UrlAliasManualData> temp = new List<UrlAliasManualData>();
            lock (padlock)
            {
                this.CreateCacheObject();
                // Keys are always lower case, so the same site with different casing shares one
                // list.
                if (!_Cache.ContainsKey(site.ToLower()))
                {
                    _Cache.Add(site.ToLower(), temp);
                }
                _Cache.TryGetValue(site.ToLower(), out temp);
                // The entry can be gone by this point if the cache evicts it, in which case the
                // row is simply not cached.
                if (temp != null)
                {
                    // Rows are appended without checking for duplicates, so repeated misses for
                    // the same alias can add the same alias more than once.
                    temp.Add(data);
                }
            }
        }

        /// <summary>
        /// Resets the cache.
        /// </summary>
        private void ResetCache()
        {
            lock (padlock)
            {
                // Setting the field to null drops every site's list at once. Readers that already
                // hold a list keep using it.
                _Cache = null;
            }
        }
        #endregion Cache

        #region statics
        /// <summary>
        /// Gets the alias for a languageID
        /// </summary>
        /// <param name="contentId">the content ID</param>
        /// <param name="languageId">the language ID</param>
        /// <returns></returns>
        public static string GetAlias( long contentId, int languageId )
        {
            string returnValue = string.Empty;
            // The cache is consulted only when manual aliasing and manual caching are both on.
            // Otherwise the database is always read.
            if ( UrlAliasSettingsBL.IsManualAliasingEnabled && UrlAliasSettingsBL.EnableManualCaching )
            {
                returnValue = UrlAliasCache.GetManualAliasForContent( contentId, languageId );
            }
            
            if ( string.IsNullOrEmpty( returnValue ) )
            {
                // This database read happens even when manual aliasing is disabled.
                UrlAliasManualData data = UrlAliasManualDal.GetDefaultAlias( contentId, languageId );
                // Only a non-empty default alias is cached, so content without an alias is looked
                // up in the database every time.
                if ( ! string.IsNullOrEmpty( data.DisplayAlias ) && UrlAliasSettingsBL.EnableManualCaching )
                {
                    UrlAliasCache.AddToManualCache( data );
                }
                returnValue = data.DisplayAlias;
            }
            return returnValue;
        }

        public static string GetDeviceTemplate(string modelName, string url)
        {
            // Defaults to an empty OS and device type "0".
            return GetDeviceTemplate(modelName, "", "0", url);
        }

        public static string GetDeviceTemplate(string modelName, string modelOs, string deviceType, string url)
        {

            return UrlAliasManualDal.GetDeviceTemplate(modelName, modelOs, deviceType, url);
        }
        /// <summary>
        /// Returns the target for an Alias. The Content Language is set to the content of the alias.
        /// </summary>
        /// <param name="urlAlias">The URL alias.</param>
        /// <param name="host">The complete host name of the request.</param>
        /// <param name="queryString">Query string.</param>
        /// <param name="requestInfo">The request info.</param>
        /// <returns></returns>
        public static string GetTarget(string urlAlias, string host, string queryString, EkRequestInformation requestInfo)
        {
            // Static form of GetTarget. It uses the shared UrlAliasCache instead of this class's
            // per-site cache and logs each step to the trace.
            if (!UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                Utilities.WriteToTrace("Manual UrlAlias is turned off");
                return string.Empty;
            }
            string returnValue = string.Empty;
            string site;
            int languageId;
            // Stays the null row on a cache hit, so only a database result can carry a row-level
            // query-string action.
            UrlAliasManualData row = Utilities.NullUrlAliasManualData;
            languageId = Utilities.GetContentLanguage(requestInfo);
            site = Utilities.GetSite(requestInfo, host.ToLower());
            Utilities.WriteToTrace("Manual Alias GetTarget:Site = "  + site );
            if (UrlAliasSettingsBL.EnableManualCaching)
            {
                Utilities.WriteToTrace("Manual Alias GetTarget:Check the Cache");
                Utilities.WriteToTrace("Manual Alias GetTarget:Cache Parameters UrlAlias = "  + urlAlias);
                Utilities.WriteToTrace("Manual Alias GetTarget:Cache Parameters site = " + site);
                Utilities.WriteToTrace("Manual Alias GetTarget:Cache Parameters languageId = " + languageId.ToString());

                // An empty string marks a miss.
                returnValue = UrlAliasCache.GetManualAliasTarget(urlAlias, site, languageId);

                Utilities.WriteToTrace("Manual Alias GetTarget Cache Value: " + returnValue);
            }
            if (returnValue == string.Empty)
            {
                Utilities.WriteToTrace("Manual Alias GetTarget: Get target from the database using stored procedure GetManualUrlAliasTarget");
                Utilities.WriteToTrace("Manual Alias GetTarget:spParameters UrlAlias = " + urlAlias);
                Utilities.WriteToTrace("Manual Alias GetTarget:spParameters Site = " + site);
                Utilities.WriteToTrace("Manual Alias GetTarget:spParameters LanguageId = " + languageId);
                Utilities.WriteToTrace("Manual Alias GetTarget:spParameters DefaultContentLanguage = " + requestInfo.DefaultContentLanguage.ToString());
                Utilities.WriteToTrace("Manual Alias GetTarget:spParameters DisableLanguageAwareness = " + UrlAliasSettingsBL.DisableLanguageAwareness.ToString());

                row = UrlAliasManualDal.GetTarget(urlAlias, site, languageId, requestInfo.DefaultContentLanguage, UrlAliasSettingsBL.DisableLanguageAwareness);
                returnValue = row.Target;
                Utilities.WriteToTrace("Manual Alias GetTarget: Database Value = " + returnValue);

                if ( ! string.IsNullOrEmpty( returnValue ) && UrlAliasSettingsBL.EnableManualCaching )
                {
                    Utilities.WriteToTrace( "Manual Alias GetTarget:Add the value to the cache." );
                    // Only resolved targets are cached, so unknown aliases are looked up in the
                    // database every time.
                    UrlAliasCache.AddToManualCache( row );
                }
            }

            if ( !string.IsNullOrEmpty( queryString ) && !string.IsNullOrEmpty( returnValue ) )
            {
                ekEnum.QueryStringActionType action = UrlAliasSettingsBL.QueryStringAction;
                
                // On a cache hit, row is still the null row. Its action is presumably 0, so the
                // configured setting is used, as the instance method's summary describes.
                if (row.QueryStringAction != 0)
                {
                    action = row.QueryStringAction;
                }

                var quickLink = new Utilities.QuickLink( returnValue );
                string strQuery = Utilities.QueryAction(queryString, quickLink.Query, action);
                returnValue = quickLink.Path + strQuery;
            }
            Utilities.WriteToTrace( "Manual Alias GetTarget: returnValue = " + returnValue );
            return returnValue;
        }
            #endregion statics

            #region Trigger strategy

        /// <summary>
        /// Used to trigger the create method on the strategy
        /// </summary>
        /// <param name="data"></param>
        private void OnBeforeAddAlias( UrlAliasManualData data )
        {
            foreach ( UrlAliasingStrategy strategy in Strategies )
            {
                // Each handler gets a new event-args object, so one handler's changes to the args
                // are not seen by the next. The data object itself is shared and can be changed.
                strategy.OnBeforeAddManualAlias( data, new CmsEventArgs() );
            }
        }

        /// <summary>
        /// Used to trigger the create method on the strategy
        /// </summary>
        /// <param name="data"></param>
        private void OnAfterAddAlias( UrlAliasManualData data )
        {
            foreach ( UrlAliasingStrategy strategy in Strategies )
            {
                strategy.OnAfterAddManualAlias( data, new CmsEventArgs() );
            }
        }

        /// <summary>
        /// Used to trigger the update method on the strategy
        /// </summary>
        /// <param name="data"></param>
        private void OnBeforeUpdateAlias( UrlAliasManualData data )
        {
            foreach ( UrlAliasingStrategy strategy in Strategies )
            {
                strategy.OnBeforeUpdateManualAlias( data, new CmsEventArgs() );
            }
        }

        /// <summary>
        /// Used to trigger the update method on the strategy
        /// </summary>
        /// <param name="data"></param>
        private void OnAfterUpdateAlias( UrlAliasManualData data )
        {
            foreach ( UrlAliasingStrategy strategy in Strategies )
            {
                strategy.OnAfterUpdateManualAlias( data, new CmsEventArgs() );
            }
        }

        /// <summary>
        /// Used to trigger the delete method on the strategy
        /// </summary>
        /// <param name="id"></param>
        private void OnBeforeDeleteAlias( long id )
        {
            foreach ( UrlAliasingStrategy strategy in Strategies )
            {
                strategy.OnBeforeDeleteManualAlias( id, new CmsEventArgs() );
            }
        }

        /// <summary>
        /// Used to trigger the delete method on the strategy
        /// </summary>
        /// <param name="id"></param>
        private void OnAfterDeleteAlias( long id )
        {
            foreach ( UrlAliasingStrategy strategy in Strategies )
            {
                strategy.OnAfterDeleteManualAlias( id, new CmsEventArgs() );
            }
        }

        #endregion Trigger strategy

        #region Validation Methods
        /// <summary>
        /// Validate row
        /// The following tasks are performed:
        /// 1. If Edit mode -> Inserting, check if LibraryID is set
        /// 2. If Edit mode -> Inserting, reset Default flag
        /// 2. If row is Insertion, check Uniqueness | If row is Updation, check if (a) Uniqueness (b) Content Id Change
        /// 3. For Updation the following check are done
        ///     a. If content has a single row for content Id, and the transction is Deletion, row is marked as default.
        /// </summary>
        private void ValidateRow(SqlTransaction transaction, EditMode editMode, UrlAliasManualData newRow, UrlAliasManualData oldRow)
        {
            // Checks a row against the rules for its edit mode and may change it: the query
            // string, a leading slash, and the default and enabled flags. Some rules also reset
            // other rows' defaults inside the transaction. newRow is null for deletes and oldRow
            // is null for inserts.
            int recordCount;
            char[] delimiterChars = { '/' };
            OperationName operation = OperationName.None;  // flag to indicate special case
            string errorMessage;

            // Updation/Inserion tranasactions
            if (editMode == EditMode.Updating || editMode == EditMode.Inserting)
            {
                // Null is normalised to empty so that later string checks and the insert see a
                // value.
                if (string.IsNullOrEmpty(newRow.QueryString))
                {
                    newRow.QueryString = string.Empty;
                }
                
                if (string.IsNullOrEmpty(newRow.AliasName)) //If row's Alias name is empty.
                {
                    throw new DataException(ErrorMessages.EmptyAliasName);
                }

                if (string.IsNullOrEmpty(newRow.FileExtension))
                {
                    throw new DataException(ErrorMessages.EmptyFileExtension);
                }

                if (newRow.ContentId == 0)
                {
                    throw new DataException(ErrorMessages.EmptyContentId);
                }

                if (newRow.ContentLanguage == 0)
                {
                    throw new DataException(ErrorMessages.EmptyContentLanguage);
                }

                // Any caller that wants the library looked up must do so before this point, as Add
                // does.
                if (newRow.LibraryId == 0)
                {
                    throw new DataException(ErrorMessages.NoLibraryId + newRow.ContentId.ToString() );
                }

                errorMessage = this.IsValidAliasName(newRow.AliasName);
                if (!string.IsNullOrEmpty(errorMessage))
                {
                    throw new DataException(errorMessage);
                }

                if (string.IsNullOrEmpty(newRow.FileExtension))
                {
                    throw new DataException(ErrorMessages.EmptyFileExtension);
                }

                // All leading slashes are removed. For example, "//news/a" is stored as "news/a".
                if (newRow.AliasName.StartsWith("/"))
                {
                    newRow.AliasName = newRow.AliasName.TrimStart(delimiterChars);
                }

                // A non-empty query string is stored with a leading "?". For example, "id=3"
                // becomes "?id=3".
                if (!string.IsNullOrEmpty(newRow.QueryString) && !newRow.QueryString.StartsWith("?"))
                {
                    newRow.QueryString = "?" + newRow.QueryString;
                }

            }

            // Insertion
            if (editMode == EditMode.Inserting)
            {
                // Counted before any change. Zero means this will be the first alias for the
                // content in this language.
                recordCount = this._UrlAliasManualDal.GetRowCountForContent(newRow.ContentId, newRow.ContentLanguage, transaction); // Get the number of rows whose content Id = new Row content ID in the database.
                if (newRow.IsDefault)
                {
                    // Making a new row default clears the default flag on the content's other
                    // aliases, and a default alias is always enabled.
                    this._UrlAliasManualDal.ResetDefaults(transaction, newRow.ContentId, newRow.ContentLanguage);
                    newRow.IsEnabled = true;
                }
                // The first alias of a content item always becomes its default and is enabled,
                // whatever the caller asked for.
                if (recordCount == 0) //For the first row of that content -> make it default and only row.
                {
                    newRow.IsDefault = true;
                    newRow.IsEnabled = true;
                }
                if (!this.IsAliasNameUnique(newRow.SiteId, newRow.AliasName, newRow.FileExtension, newRow.ContentLanguage))
                {
                    throw new DataException(ErrorMessages.DuplicateManualAlias);
                }
            }

            // Updation
            if (editMode == EditMode.Updating) // If Edit mode is update
            {
                long contentId = 0;
                int languageId = 0;
                
                // Check if Uniqueness constraint is met
                if (oldRow.AliasName != newRow.AliasName || oldRow.FileExtension != newRow.FileExtension)
                {                 
                    if (! this.IsAliasNameUnique(newRow.SiteId, newRow.AliasName, newRow.FileExtension, newRow.ContentLanguage))
                    {
                        throw new DataException(ErrorMessages.DuplicateManualAlias);
                    }
                }

                // Check if Content Id was changed
                if (oldRow.LibraryId != newRow.LibraryId)
                {
                    contentId = newRow.ContentId;
                    languageId = newRow.ContentLanguage;
                    operation = OperationName.LibraryUpdate; // Special flag indicating that the content Id was changed.
                }
                else
                {
                    contentId = oldRow.ContentId;
                    languageId = oldRow.ContentLanguage;
                }

                recordCount = this._UrlAliasManualDal.GetRowCountForContent(contentId, languageId, transaction); // Get the number of rows whose content Id = new Row content ID in the database.
                // When only one alias exists for the counted content, it cannot be disabled, and
                // it cannot lose default status unless it is being moved.
                if (recordCount == 1)
                {
                    if (!newRow.IsEnabled)
                    {
                        throw new DataException(ErrorMessages.PrimaryDisable);
                    }
                    else if (!newRow.IsDefault && operation != OperationName.LibraryUpdate)
                    {
                        throw new DataException(ErrorMessages.PrimaryMessage);
                    }
                }

                if (operation == OperationName.LibraryUpdate)
                {
                    
                    // Moving into content with no aliases makes the moved alias its default.
                    if (recordCount == 0) // For the first row of that content -> make it default.
                    {
                        newRow.IsDefault = true;
                    }
                    // Moving into content that already has a default alias clears this alias's
                    // default flag, so the target keeps a single default.
                    if (recordCount >= 1 && this._UrlAliasManualDal.HasPrimary(newRow.ContentId, newRow.ContentLanguage, newRow.Id, transaction) && oldRow.ContentId != newRow.ContentId) // If we are moving a alias from old content id to new content id, and if it has a primary in the new content id, its not default.
                    {
                        if (newRow.IsDefault)
                        {
                            newRow.IsDefault = false;
                        }
                    }
                }

                // The current default alias cannot be disabled. Another alias must be made default
                // first.
                if (oldRow.IsDefault && !newRow.IsEnabled)
                {
                    throw new DataException(ErrorMessages.PrimaryDisable);
                }

                // An alias may be moved only to content on the same site as the alias.
                if (oldRow.ContentId != newRow.ContentId)
                {
                    long siteId = this._UrlAliasManualDal.GetSiteId(newRow.ContentId, newRow.ContentLanguage);
                    if (oldRow.SiteId != siteId)
                    {
                        throw new DataException(ErrorMessages.InvalidSiteContent);
                    }
                }

                if (newRow.IsDefault != oldRow.IsDefault)
                {
                    // Setting a new default resets the others for the content and language, and
                    // forces this alias enabled. Clearing the flag does not pick another default.
                    if (newRow.IsDefault)
                    {
                        this._UrlAliasManualDal.ResetDefaults(transaction, newRow.ContentId, newRow.ContentLanguage);
                        newRow.IsEnabled = true;
                    }
                }

            }

            // Delete transaction
            if (editMode == EditMode.Deleting)
            {
                recordCount = this._UrlAliasManualDal.GetRowCountForContent(oldRow.ContentId, oldRow.ContentLanguage, transaction);
                // The default can be deleted only when it is the last alias for its content and
                // language.
                if (recordCount > 1)
                {
                    if (oldRow.IsDefault)
                    {
                        throw new DataException(ErrorMessages.DeletePrimary);
                    }
                }
            }

        }

        /// <summary>
        /// Check input alias name for invalid characters
        /// </summary>
        /// <param name="aliasName">The alias name.</param>
        /// <returns></returns>
        private bool HasInvalidCharacters(string aliasName)
        {
            bool returnValue = false;
            char[] delimiterChars = { '~' };

            // The invalid-character list is '~'-separated. Each entry is tested as a substring.
            string[] invalidChars = Utilities.InvalidCharacters(true).Split(delimiterChars);
            foreach (string invalid in invalidChars)
            {
                if (aliasName.Contains(invalid))
                {
                    returnValue = true;
                    break;
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Check input alias name for invalid words
        /// </summary>
        /// <param name="aliasName">The alias name.</param>
        /// <returns></returns>
        private bool HasDosReservedWords(string aliasName)
        {
            // Each entry ends with "." so that it matches a reserved name only when a dot follows
            // it. The ek_InvalidAliasWords app setting replaces this list entirely and uses the
            // same comma format.
            const string DOS_RESERVED_WORDS = "NUL.,AUX.,CON.,COM1-4.,LPT1-3.,PRN.";

            bool returnValue = false;
            char[] delimiterChars = { ',' };

            // The comparison is case insensitive because both sides are lower-cased.
            string localAliasName = aliasName.ToLower();

            string temp = DOS_RESERVED_WORDS;
            if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_InvalidAliasWords"]))
            {
                temp = ConfigurationManager.AppSettings["ek_InvalidAliasWords"];
            }
            temp = temp.ToLower();

            string[] InvalidWords = temp.Split(delimiterChars);
            foreach (string invalid in InvalidWords)
            {
                // This is a substring match, so "con." matches anywhere in the name, including
                // inside a longer path segment.
                if (localAliasName.Contains(invalid))
                {
                    returnValue = true;
                    break;
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Are the alias name being entered a DOS Reserved Name
        /// </summary>
        /// <param name="aliasName">The alias name.</param>
        /// <returns></returns>
        private bool IsDosReservedName(string aliasName)
        {
            const string DOS_RESERVED_WORDS = "NUL.,AUX.,CON.,COM1-4.,LPT1-3.,PRN.";

            bool returnValue = false;
            char[] delimiterChars = { ',' };

            string localAliasName = aliasName.ToLower();

            string temp = DOS_RESERVED_WORDS;
            if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_InvalidAliasWords"]))
            {
                temp = ConfigurationManager.AppSettings["ek_InvalidAliasWords"];
            }
            temp = temp.ToLower();

            string[] InvalidWords = temp.Split(delimiterChars);
            foreach (string invalid in InvalidWords)
            {
                // removeing potential ending "." from the key word
                if (localAliasName == invalid.TrimEnd('.'))
                {
                    returnValue = true;
                    break;
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Determines whether the alias name is unique on the site for the language.
        /// </summary>
        /// <param name="siteId">The site id.</param>
        /// <param name="aliasName">The alias name.</param>
        /// <param name="fileExtension">The file extension.</param>
        /// <param name="languageId">The language id.</param>
        /// <returns></returns>
        private bool IsAliasNameUnique(long siteId, string aliasName, string fileExtension, int languageId)
        {
            // The data layer's argument order differs from this method's, so site and name are
            // passed in a different order.
            return this._UrlAliasManualDal.IsAliasNameUnique(aliasName, fileExtension, siteId, languageId);
        }

        /// <summary>
        /// Is Valid Alias name.
        /// </summary>
        /// <param name="aliasName">The alias name of the item to be verified</param>
        /// <returns>Returns an empty string if valid otherwise returns string explaining the issue</returns>
        private string IsValidAliasName(string aliasName)
        {
            string returnValue = string.Empty;
            char[] delimiterChars = { '/' };
            // deal with null or empty lazily
            if (string.IsNullOrEmpty(aliasName))
            {
                return string.Empty;
            }

            // Verify that the alias name is valid. See IIS rules.

            // Check for Invalid Characters

            if (this.HasInvalidCharacters(aliasName))
            {
                return ErrorMessages.InValidCharactersMessage;
            }

            // Cannot have a trailing "/"
            if (aliasName.EndsWith("/"))
            {
                return ErrorMessages.EndingSlash;
            }

            // Cannot have a trailing "."
            if (aliasName.EndsWith("."))
            {
                return ErrorMessages.EndingDot;
            }

            // Cannot have two periods in a row = ".."
            if (aliasName.IndexOf("..") > -1)
            {
                return ErrorMessages.ConsecutivePeriods;
            }

            // We trim the leading "/" then check for other "/" in the text
            returnValue = aliasName.TrimStart(delimiterChars);
            // Cannot have two slashes in a row = "//"
            if (returnValue.IndexOf("//") > -1)
            {
                return ErrorMessages.ConsecutiveSlashes;
            }

            // Check for Dos Reserved Words
            if (HasDosReservedWords(aliasName))
            {
                return ErrorMessages.DosReservedWords;
            }

            // Check for DOS Reserved Names
            if (IsDosReservedName(aliasName))
            {
                return ErrorMessages.DosReservedName;
            }

            return string.Empty;
        }
        #endregion Validation Methods
        #endregion misc
        #endregion Public Methods

        #region Other Supporting Functions

        /// <summary>
        /// Denotes in edit mode taking place
        /// </summary>
        private enum EditMode
        {
            /// <summary>
            /// Selects which rules ValidateRow applies. None matches no branch.
            /// </summary>
            None = 0,
            Inserting = 1,
            Updating = 2,
            Deleting = 3
        }

        /// <summary>
        /// LibraryUpdate marks an update that moves the alias to different content, which relaxes
        /// the rule that a single alias must stay default.
        /// </summary>
        private enum OperationName
        {
            None = 0,
            LibraryUpdate = 1
        }
        #endregion Other Supporting Functions
    }
}
