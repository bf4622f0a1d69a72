/*
 * Turns web search requests into query text and runs them in one of two ways. The Search overloads
 * that take a privateResultTable clean up the request and hand it to the abstract PageSearch
 * methods that derived providers implement. The overloads without that table convert the request
 * with SearchConverter, run it through the search manager from ObjectFactory, and fill resultCount
 * and suggestedResultTable from the response. MakeSearchText, AddMetaDataToText and MakeSearchType
 * build the pieces of the query string. GetPermittedRows narrows result rows to those a stored
 * procedure allows for a user. The page size chosen for each call is stored on the instance in
 * m_pageSize before PageSearch is called.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Diagnostics;
using System.Collections.Generic;
using System.Configuration.Provider;

using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Compatibility;

namespace Jallavik.Cms.WebSearch
{
    public abstract class Provider : ProviderBase
    {
        #region Fields
        protected List<string> m_noiseWordTable;
        protected string m_noiseFilePath;
        protected string m_connectionString;
        protected string m_privateConnectionString;
        protected bool m_enableCustomContent;
        /// <summary>
        /// Page size for the call in progress. Each Search overload and request converter resets
        /// it: to the request's PageSize when that is positive, otherwise to m_origPageSize.
        /// </summary>
        protected int m_pageSize = 10;
        /// <summary>
        /// Default page size that m_pageSize falls back to and that the PageSize property reports.
        /// It starts at 10, so a request with PageSize 0 or -1 gets 10 unless this field is
        /// changed.
        /// </summary>
        protected int m_origPageSize = 10;
        public static string m_noiseCacheKey = "noise.enu";
        #endregion Fields

        #region Members
        /// <summary>
        /// Derived providers run the actual query here. The Search methods in this class call the
        /// overloads that take privateResultTable. The IQuery forms receive a query whose Text and
        /// Typed were set from the final search text.
        /// </summary>
        protected abstract DataTable PageSearch(SearchData.ProviderSearchData searchReqData, System.Web.HttpContext context, ref int resultCount, ref DataTable suggestedResultTable, ref DataTable privateResultTable);
        protected abstract DataTable PageSearch(SearchData.ProviderSearchData searchReqData, HttpContext context, IQuery query, ref int resultCount,
            ref DataTable suggestedResultTable, ref DataTable privateResultTable);
        protected abstract DataTable PageSearch(SearchData.ProviderSearchData searchReqData, System.Web.HttpContext context, ref int resultCount,
            ref DataTable suggestedResultTable);
        protected abstract DataTable PageSearch(SearchData.ProviderSearchData searchReqData, HttpContext context, IQuery query, ref int resultCount, ref DataTable suggestedResultTable);
        /// <summary>
        /// Combines searchText with a category condition joined by taxOperator. The Search
        /// overloads pass the text already wrapped as "( text ) ", so the category applies to the
        /// whole expression.
        /// </summary>
        protected abstract string AddCategoryToSearch(string searchText, string category, SearchData.TaxonomyOperator taxOperator);

        /// <summary>
        /// Searches the configured provider using the provided search data.
        /// </summary>
        public DataTable Search(string text, long userid, System.Web.HttpContext context, ref int resultCount, ref DataTable suggestedResultTable,
            ref DataTable privateResultTable)
        {
            // The fresh request carries only the user id and the text before any "type:" marker;
            // every other field keeps the ProviderSearchData defaults.
            SearchData.ProviderSearchData searchReqData = new SearchData.ProviderSearchData();
            // IndexOf greater than zero means a marker at position 0 is not cut: "type:html" stays
            // whole, while "cats type:html" becomes "cats ".
            if (text.IndexOf("type:") > 0)
            {
                searchReqData._plainSearchText = text.Substring(0, text.IndexOf("type:"));
            }
            else
            {
                searchReqData._plainSearchText = text;
            }
            searchReqData.SearchText = searchReqData._plainSearchText;
            searchReqData.UserId = userid;
            // Plain-text searches always use the default page size, which clears any size left on
            // the instance by an earlier request.
            m_pageSize = m_origPageSize;
            return PageSearch(searchReqData, context, ref resultCount, ref suggestedResultTable, ref privateResultTable);
        }

        /// <summary>
        /// Prepares a provider request for PageSearch: it strips any existing type filter, adds the
        /// category, appends a type suffix for SearchFor, and picks the page size.
        /// </summary>
        public DataTable Search(SearchData.ProviderSearchData searchData, System.Web.HttpContext context, bool addSearchType, ref int resultCount, ref DataTable suggestedResultTable,
            ref DataTable privateResultTable)
        {

            // Any existing "type:" filter is cut off both SearchText and the plain text, and the
            // suffix check further down then appends a fresh one from SearchFor. Example: "cats
            // type:images" with SearchFor images becomes "cats " and then "cats  type:images".
            int indx = searchData.SearchText.IndexOf("type:");
            if (indx != -1)
            {
                searchData.SearchText = searchData._plainSearchText = searchData.SearchText.Substring(0, indx);
                searchData.SearchText.Substring(indx, searchData.SearchText.Length - indx);
            }
            else
            {
                // With no marker, the plain text is filled in only if the caller left it blank, so
                // a plain text already set by MakeSearchText is kept.
                if (searchData._plainSearchText.Trim() == "")
                {
                    searchData._plainSearchText = searchData.SearchText;
                }
            }

            // The whole text is parenthesised before the category is combined, so an and/or inside
            // the text cannot bind to the category term alone.
            if (searchData.Category != "")
            {
                searchData.SearchText = AddCategoryToSearch("( " + searchData.SearchText + " ) ", searchData.Category, searchData.TaxOperator);
            }

            // The suffix from MakeSearchType is appended only when no "type:" marker remains. For
            // SearchDocumentType.all it is empty.
            if (searchData.SearchText.IndexOf("type:") < 0)
            {
                searchData.SearchText += MakeSearchType(searchData.SearchFor);
            }

            // Only a positive PageSize is used: 25 gives 25, while 0 or -1 restores
            // m_origPageSize.
            if (searchData.PageSize != -1 && searchData.PageSize > 0)
            {
                m_pageSize = searchData.PageSize;
            }
            else
            {
                m_pageSize = m_origPageSize;
            }

            return PageSearch(searchData, context, ref resultCount, ref suggestedResultTable, ref privateResultTable);

        }

        public DataTable Search(SearchData.ProviderSearchData searchData, IQuery query, System.Web.HttpContext context,
            bool addSearchType, ref int resultCount, ref DataTable suggestedResultTable, ref DataTable privateResultTable)
        {

            // Unlike the overload without IQuery, SearchText keeps its "type:" suffix here and
            // only the plain text is cut before it. The suffix check below then adds nothing for
            // such text.
            int indx = searchData.SearchText.IndexOf("type:");
            if (indx != -1)
            {
                searchData._plainSearchText = searchData.SearchText.Substring(0, indx);
                searchData.SearchText.Substring(indx, searchData.SearchText.Length - indx);
            }
            else
            {
                searchData._plainSearchText = searchData.SearchText;
            }
            if (searchData.Category != "")
            {
                searchData.SearchText = AddCategoryToSearch("( " + searchData.SearchText + " ) ", searchData.Category, searchData.TaxOperator);
            }

            if (searchData.SearchText.IndexOf("type:") < 0)
            {
                searchData.SearchText += MakeSearchType(searchData.SearchFor);
            }

            // Grouping by TaxCategory without a category wraps the whole text in parentheses.
            // GroupBy is trimmed and lower-cased first, so " TaxCategory " also matches.
            if (searchData.GroupBy.Trim().ToLower() == "taxcategory" && searchData.Category == "")
            {
                searchData.SearchText = " ( " + searchData.SearchText + " ) ";
            }

            if (searchData.PageSize != -1 && searchData.PageSize > 0)
            {
                m_pageSize = searchData.PageSize;
            }
            else
            {
                m_pageSize = m_origPageSize;
            }
            // Text is assigned before Typed is recomputed with GetTyped, so Typed is derived once
            // the text is final.
            query.Text = searchData.SearchText;
            query.Typed = query.GetTyped();

            return PageSearch(searchData, context, query, ref resultCount, ref suggestedResultTable, ref privateResultTable);
        }

        public DataTable Search(SearchData.SearchRequestData requestData,
            System.Web.HttpContext context, ref int resultCount,
            ref DataTable suggestedResultTable, ref DataTable privateResultTable)
        {

            // The size is set here and again when the converted request reaches the
            // ProviderSearchData overload. Both steps see the same value, because
            // MakeProviderFromSearchRequest copies m_pageSize into the request.
            if (requestData.PageSize != -1 && requestData.PageSize > 0)
            {
                m_pageSize = requestData.PageSize;
            }
            else
            {
                m_pageSize = m_origPageSize;
            }

            // The request is converted to provider form, which builds its query text through
            // MakeSearchText. It then goes through the ProviderSearchData overload with
            // addSearchType false.
            SearchData.ProviderSearchData searchReqData = MakeProviderFromSearchRequest(requestData);

            return this.Search(searchReqData, context, false, ref resultCount, ref suggestedResultTable, ref privateResultTable);

        }

        public DataTable Search(SearchData.IndexSearchRequestData requestData,
            System.Web.HttpContext context, ref int resultCount, ref DataTable suggestedResultTable,
            ref DataTable privateResultTable)
        {

            if (requestData.PageSize != -1 && requestData.PageSize > 0)
            {
                m_pageSize = requestData.PageSize;
            }
            else
            {
                m_pageSize = m_origPageSize;
            }

            // Index requests carry their own query in IndexSearchText, and
            // MakeProviderFromIndexSearchRequest joins it to the keyword text.
            SearchData.ProviderSearchData searchReqData = MakeProviderFromIndexSearchRequest(requestData);

            return this.Search(searchReqData, context, false, ref resultCount, ref suggestedResultTable, ref privateResultTable);
        }

        public DataTable Search(SearchData.SearchRequestData searchReqData, IQuery query,
            System.Web.HttpContext context, ref int resultCount, ref DataTable suggestedResultTable,
            ref DataTable privateResultTable)
        {

            if (searchReqData.PageSize != -1 && searchReqData.PageSize > 0)
            {
                m_pageSize = searchReqData.PageSize;
            }
            else
            {
                m_pageSize = m_origPageSize;
            }

            // The converted text goes straight into the query. Only what
            // MakeProviderFromSearchRequest already applied shapes it; the type-stripping and
            // category steps of the other overloads do not run.
            SearchData.ProviderSearchData data = MakeProviderFromSearchRequest(searchReqData);

            query.Text = data.SearchText;
            query.Typed = query.GetTyped();
            return PageSearch(data, context, query, ref resultCount, ref suggestedResultTable, ref privateResultTable);
        }

        public string[] SearchForCategories(SearchData.ProviderSearchData searchReqData,
            System.Web.HttpContext context)
        {
            #region Code

            try
            {
                int resultCount = 0;

                // The caller's request object is changed in place: paging and suggested results
                // are turned off and grouping is forced to TaxCategory. Reusing the object for a
                // normal search afterwards carries these settings with it.
                searchReqData.EnablePaging = false;
                searchReqData.IncludeSuggestedResults = false;
                //search requested
                searchReqData.GroupBy = "TaxCategory";
                //add groupby taxcategory statement
                SearchQueryTypes.MSIndex.MSIndexDialectQuery query = new SearchQueryTypes.MSIndex.MSIndexDialectQuery(searchReqData);

                // Only TaxCategory is set as the select list of the dialect query.
                query.SelectStatement = "TaxCategory";

                DataTable suggestedResultTable = null;

                // Runs through Manager.Provider rather than this instance, using the overload that
                // takes an IQuery and no private result table.
                DataTable dataTable = Manager.Provider.Search(searchReqData, query, context, true,
                     ref resultCount, ref suggestedResultTable);

                if (dataTable != null)
                {
                    resultCount = dataTable.Rows.Count;
                }

                // User searches ask MakeCategorySearchResponseData for its user form (flag true);
                // every other object type passes false.
                if (searchReqData.SearchObjectType == SearchData.SearchForType.User)
                {
                    return Utils.MakeCategorySearchResponseData(dataTable, true);
                }
                else
                {
                    return Utils.MakeCategorySearchResponseData(dataTable, false);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }

            #endregion
        }

        public string[] SearchForCategories(SearchData.SearchRequestData searchReqData,
            System.Web.HttpContext context)
        {
            #region Code

            try
            {
                int resultCount = 0;

                searchReqData.EnablePaging = false;
                searchReqData.IncludeSuggestedResults = false;
                //search requested
                searchReqData.GroupBy = "TaxCategory";
                //add groupby taxcategory statement
                SearchQueryTypes.MSIndex.MSIndexDialectQuery query = new SearchQueryTypes.MSIndex.MSIndexDialectQuery(searchReqData);

                query.SelectStatement = "TaxCategory";

                DataTable suggestedResultTable = null;

                // Same steps as the ProviderSearchData form, but this calls the SearchRequestData
                // overload with an IQuery, which takes no addSearchType argument.
                DataTable dataTable = Manager.Provider.Search(searchReqData, query, context,
                     ref resultCount, ref suggestedResultTable);

                if (dataTable != null)
                {
                    resultCount = dataTable.Rows.Count;
                }

                if (searchReqData.SearchObjectType == SearchData.SearchForType.User)
                {
                    return Utils.MakeCategorySearchResponseData(dataTable, true);
                }
                else
                {
                    return Utils.MakeCategorySearchResponseData(dataTable, false);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }

            #endregion
        }

        /// <summary>
        /// Gives derived providers the stored connection string. GetPermittedRows opens its
        /// database from the Enterprise Library default instead.
        /// </summary>
        protected string ConnectionString
        {
            get { return m_connectionString; }
        }

        protected string PrivateConnectionString
        {
            get { return m_privateConnectionString; }
        }

        /// <summary>
        /// Reports the configured default, not the size chosen for the current call. The
        /// SearchConverter paths are built from this value.
        /// </summary>
        public int PageSize
        {
            get { return m_origPageSize; }
        }

        private static bool EmptyStrings(string s)
        {
            if (s.Length == 0 || s == "")
                return true;    // <-- true if zero length

            else
                return false;   // <-- false if not zero length

        }

        /// <summary>
        /// Returns a table with dataTable's schema that holds only the rows
        /// get_privateassets_foruser permits for userID. The rows keep their original order.
        /// </summary>
        protected DataTable GetPermittedRows(DataTable dataTable, long userID)
        {
            #region Code

            DataTable dtSecure = new DataTable();

            StringBuilder sbContentIDs = new StringBuilder();

            // Rows without ContentID64 are skipped. The others must hold a long ContentID64 and
            // FolderID64 and an int ContentLanguage, or the unboxing casts throw. Each row's
            // PrivateContentData text is appended back to back, with no separator added here.
            for (int i = 0; i < dataTable.Rows.Count; i++)
            {
                if (!Convert.IsDBNull(dataTable.Rows[i]["ContentID64"]))
                {
                    SearchData.PrivateContentData PaData = new SearchData.PrivateContentData();
                    PaData.ContentID = (long)dataTable.Rows[i]["ContentID64"];
                    PaData.ContentLanguage = (int)dataTable.Rows[i]["ContentLanguage"];
                    PaData.FolderID = (long)dataTable.Rows[i]["FolderID64"];

                    sbContentIDs.Append(PaData.ToString());
                }
            }

            // Clone copies the columns and constraints but no rows. If no row has a ContentID64,
            // the method returns this empty table.
            dtSecure = dataTable.Clone();

            if (sbContentIDs.ToString() != "")
            {
                try
                {
                    DataTable dtKeyed = new DataView(dataTable, "ContentID64 IS NOT NULL", "", DataViewRowState.CurrentRows).ToTable();
                    dtKeyed.PrimaryKey = new DataColumn[] { dtKeyed.Columns["ContentID64"], dtKeyed.Columns["ContentLanguage"] };

                    // The database comes from the Enterprise Library default configuration, not
                    // from m_connectionString.
                    DatabaseProviderFactory dpf = new DatabaseProviderFactory();
                    Database db = dpf.CreateDefault();

                    // The procedure receives the user id and the concatenated id list. Its rows
                    // are read as the permitted content_id/content_language pairs.
                    DbCommand objCmd = db.GetStoredProcCommand("get_privateassets_foruser");
                    db.AddInParameter(objCmd, "UserId", DbType.Int64, userID);
                    db.AddInParameter(objCmd, "confollist", DbType.String, sbContentIDs.ToString());

                    object[] KeyVals = new object[2];
                    IDataReader oPermittedResults = null;
                    DataTable dtPermitted = new DataTable();
                    try
                    {
                        oPermittedResults = db.ExecuteReader(objCmd);
                        if (oPermittedResults != null)
                        {
                            dtPermitted.Load(oPermittedResults);
                        }
                        if (dtPermitted != null && dtPermitted.Rows.Count > 0)
                        {
                            // Keying the permitted table on content_id and content_language lets
                            // Rows.Find look up each result row by the same pair, taken from
                            // ContentID64 and ContentLanguage.
                            dtPermitted.PrimaryKey = new DataColumn[] { dtPermitted.Columns["content_id"], dtPermitted.Columns["content_language"] };

                            // Every original row is checked, so if two result rows share a
                            // permitted id and language, both are kept.
                            for (int i = 0; i <= dataTable.Rows.Count - 1; i++)
                            {
                                KeyVals[0] = dataTable.Rows[i]["ContentID64"];
                                KeyVals[1] = dataTable.Rows[i]["ContentLanguage"];
                                DataRow dr = dtPermitted.Rows.Find(KeyVals);
                                if (dr != null)
                                {
                                    dtSecure.ImportRow(dataTable.Rows[i]);
                                }
                            }
                        }
                    }
                    catch
                    {
                        // A failure while reading or matching is logged as two warnings, the
                        // message and the id list. Rows already imported are still returned.
                        string ErrMsg = "Search error - '" + KeyVals[0].ToString();
                        logWarningEvent(ErrMsg);
                        logWarningEvent(sbContentIDs.ToString());
                    }
                    finally
                    {
                        // The reader is closed whether or not loading succeeded.
                        if (oPermittedResults != null)
                        {
                            oPermittedResults.Close();
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Errors that reach this catch are logged the same way. The method still
                    // returns dtSecure as far as it was filled, instead of throwing.
                    string ErrMsg = "Search error - '" + ex.Message;
                    logWarningEvent(ErrMsg);
                    logWarningEvent(sbContentIDs.ToString());
                }
            }
            return dtSecure;

            #endregion
        }

        /// <summary>
        /// Copies a SearchRequestData into a new ProviderSearchData. It builds SearchText from tags
        /// or from MakeSearchText and turns the order direction into "ASC" or "DESC".
        /// </summary>
        protected SearchData.ProviderSearchData MakeProviderFromSearchRequest(SearchData.SearchRequestData requestData)
        {
            #region Code
            SearchData.ProviderSearchData searchReqData = new SearchData.ProviderSearchData();

            string searchText;

            // Tag searches OR together one @docKeyWords term per space-separated word. Example:
            // "red car" gives "(  @docKeyWords red or  @docKeyWords car ) ", because the trailing
            // " or " is cut before the parenthesis is closed.
            if (requestData.SearchFor == SearchDocumentType.tags)
            {
                searchText = "( ";
                string[] keywords = requestData.SearchText.Split(' ');
                foreach (string tag in keywords)
                {
                    searchText = searchText + " @docKeyWords " + tag + " or ";
                }
                if (searchText.EndsWith(" or ", StringComparison.InvariantCultureIgnoreCase))
                {
                    searchText = searchText.Substring(0, searchText.LastIndexOf(" or "));
                }
                searchText = searchText + " ) ";

            }
            else
            {
                searchText = MakeSearchText(requestData);
            }
            // Map requests are flagged IsMap and searched as Map objects, unless they ask for
            // users, which stay User.
            if (requestData is SearchData.MapRequestData)
            {
                searchReqData.IsMap = true;
                if (requestData.SearchObjectType != SearchData.SearchForType.User)
                {
                    searchReqData.SearchObjectType = SearchData.SearchForType.Map;
                }
                else
                {
                    searchReqData.SearchObjectType = SearchData.SearchForType.User;
                }

            }
            else
            {
                searchReqData.SearchObjectType = requestData.SearchObjectType;
            }
            searchReqData.CurrentPage = requestData.CurrentPage;
            searchReqData.FolderId = requestData.FolderID;
            searchReqData.LanguageId = requestData.LanguageID;
            // Tag text gets no type suffix. Other text gets the suffix for SearchFor, e.g. "
            // type:images" for images.
            if (requestData.SearchFor == SearchDocumentType.tags)
            {
                searchReqData.SearchText = searchText;
            }
            else
            {
                searchReqData.SearchText = searchText + MakeSearchType(requestData.SearchFor);
            }

            searchReqData.UserId = requestData.UserId;
            searchReqData.EnablePaging = requestData.EnablePaging;
            searchReqData.Recursive = requestData.Recursive;
            searchReqData.GroupBy = requestData.GroupBy;
            // Same TaxCategory wrapping as in the IQuery Search overload, applied here to the
            // request's GroupBy and Category.
            if (requestData.GroupBy.Trim().ToLower() == "taxcategory" && requestData.Category == "")
            {
                searchReqData.SearchText = " ( " + searchReqData.SearchText + " ) ";
            }
            searchReqData.SearchFor = requestData.SearchFor;
            // Only one ordering is copied: OrderBy when CustomOrderBy is empty, otherwise
            // CustomOrderBy alone.
            if (requestData.CustomOrderBy == "")
            {
                searchReqData.OrderBy = requestData.OrderBy;
            }
            else
            {
                searchReqData.CustomOrderBy = requestData.CustomOrderBy;
            }
            searchReqData.MultipleFolders = requestData.MultipleFolders;
            searchReqData.CustomDirs = requestData.CustomDirs;
            searchReqData.TaxOperator = requestData.TaxOperator;
            searchReqData._plainSearchText = requestData._plainSearchText;
            // Any direction other than Ascending becomes "DESC".
            if (requestData.OrderDirection == SearchData.WebSearchOrderByDirection.Ascending)
            {
                searchReqData.OrderDirection = "ASC";
            }
            else
            {
                searchReqData.OrderDirection = "DESC";
            }
            searchReqData.SearchSynonyms = requestData.SearchSynonyms;
            searchReqData.FriendsOnly = requestData.FriendsOnly;
            searchReqData.IsUserBasicSearch = requestData.IsUserBasicSearch;

            if (requestData.PageSize != -1 && requestData.PageSize > 0)
            {
                m_pageSize = requestData.PageSize;
            }
            else
            {
                m_pageSize = m_origPageSize;
            }
            // The chosen size is stored on the instance and also copied into the request, so both
            // carry the same value.
            searchReqData.PageSize = m_pageSize;
            searchReqData.IncludeSuggestedResults = requestData.IncludeSuggestedResults;
            searchReqData.Category = requestData.Category;

            return searchReqData;
            #endregion
        }

        /// <summary>
        /// Builds a provider request for an index search. It joins the keyword text from
        /// MakeSearchText with the caller's IndexSearchText and sets EnableXMLSearch.
        /// </summary>
        protected SearchData.ProviderSearchData MakeProviderFromIndexSearchRequest(SearchData.IndexSearchRequestData requestData)
        {
            #region Code
            SearchData.ProviderSearchData searchReqData = new SearchData.ProviderSearchData();
            string searchText = "";

            searchText = MakeSearchText(requestData);
            // With keyword text K and index text x, the result is "K and ( x ) ". With no keyword
            // text, the index text is used alone, even when it is empty too.
            if (searchText.Length > 0)
            {
                if (requestData.IndexSearchText.Length > 0)
                {
                    searchReqData.SearchText = searchText + " and ( " + requestData.IndexSearchText + " ) ";
                }
                else
                {
                    searchReqData.SearchText = searchText;
                }
            }
            else
            {
                searchReqData.SearchText = requestData.IndexSearchText;
            }


            // Object type, grouping, category and the search flags are not copied here, so they
            // keep the ProviderSearchData defaults.
            searchReqData.CurrentPage = requestData.CurrentPage;
            searchReqData.FolderId = requestData.FolderID;
            searchReqData.LanguageId = requestData.LanguageID;
            searchReqData.UserId = requestData.UserId;
            searchReqData.EnablePaging = requestData.EnablePaging;
            searchReqData.Recursive = requestData.Recursive;

            if (requestData.CustomOrderBy == "")
            {
                searchReqData.OrderBy = requestData.OrderBy;
            }
            else
            {
                searchReqData.CustomOrderBy = requestData.CustomOrderBy;
            }
            if (requestData.OrderDirection == SearchData.WebSearchOrderByDirection.Ascending)
            {
                searchReqData.OrderDirection = "ASC";
            }
            else
            {
                searchReqData.OrderDirection = "DESC";
            }

            if (requestData.PageSize != -1 && requestData.PageSize > 0)
            {
                m_pageSize = requestData.PageSize;
            }
            else
            {
                m_pageSize = m_origPageSize;
            }
            searchReqData.PageSize = m_pageSize;
            searchReqData.EnableXMLSearch = true;
            return searchReqData;
            #endregion
        }

        private string MakeSearchType(SearchDocumentType docType)
        {
            #region Code
            // Each suffix begins with a space so it can be appended straight to the query text.
            // all, and any value not listed, add nothing.
            switch (docType)
            {
                case SearchDocumentType.all:
                    return "";
                case SearchDocumentType.html:
                    return " type:html";
                case SearchDocumentType.documents:
                    return " type:documents";
                case SearchDocumentType.images:
                    return " type:images";
                case SearchDocumentType.multiMedia:
                    return " type:multiMedia";
                case SearchDocumentType.discussionForum:
                    return " type:discussionForum";
                case SearchDocumentType.products:
                    return " type:products";
                case SearchDocumentType.pageBuilder:
                    return " type:pageBuilder";
                default:
                    return "";
            }
            #endregion
        }

        /// <summary>
        /// Returns the search text rewritten for the request's SearchType, with metadata
        /// conditions, #filename handling and the category applied. It also sets
        /// requestData._plainSearchText to the text before any "type:" marker.
        /// </summary>
        public string MakeSearchText(SearchData.SearchRequestBase requestData)
        {
            #region Code
            SearchData.SearchRequestData srData = null;
            int indx = requestData.SearchText.IndexOf("type:");
            srData = requestData as SearchData.SearchRequestData;

            if (indx != -1)
            {
                requestData._plainSearchText = requestData.SearchText.Substring(0, indx);
                requestData.SearchText.Substring(indx, requestData.SearchText.Length - indx);
            }
            else
            {
                requestData._plainSearchText = requestData.SearchText;
            }
            string searchText = requestData.SearchText;

            LexicalAnalyzer oAnalyzer = new LexicalAnalyzer(searchText);

            if (searchText != "")
            {
                // Non-empty text is wrapped as " ( text ) ". When metadata follows, an extra " ( "
                // is opened here, and the final " ) ) " from AddMetaDataToText closes it.
                searchText = " ( " + searchText + " ) ";

                if (srData != null && srData.MetaDataNameList != null && srData.MetaDataNameList.Length > 0)
                {
                    searchText = " ( " + searchText;
                }


                // Exact searches and user searches keep the wrapped text as it is. The other types
                // split it on single spaces and rebuild it, so the parentheses and the empty
                // strings at the ends become tokens of their own.
                if (requestData.SearchType != SearchData.WebSearchType.exact && requestData.SearchObjectType != SearchData.SearchForType.User)
                {
                    string[] searchWords = searchText.Split(' ');
                    searchText = "";
                    switch (requestData.SearchType)
                    {
                        case SearchData.WebSearchType.and:
                        case SearchData.WebSearchType.or:
                        case SearchData.WebSearchType.near:
                            // Example for and with "red car": tokens "", "(", "red", "car", ")",
                            // "" rebuild as " ( red and car )  ". A joiner follows a word only
                            // when a later token still has a word character and the next token
                            // passes the noise check, so "car" gets a space instead.
                            for (int i = 0; i < searchWords.Length; i++)
                            {
                                if (!IsNoiseWordOrOperator(searchWords[i]))
                                {
                                    if (hasAlphaNum(searchWords[i]))
                                    {
                                        searchText += searchWords[i];
                                        if (requestData.SearchType == SearchData.WebSearchType.and)
                                        {
                                            if (i + 1 < searchWords.Length)
                                            {
                                                if (hasMoreAlphaNum(searchWords, i + 1) && !IsNoiseWordOrOperator(searchWords[i + 1]))
                                                {
                                                    // A word starting with # is followed by a plain
                                                    // space, so no and is inserted between it and the
                                                    // next word.
                                                    if (!searchWords[i].StartsWith("#"))
                                                    {
                                                        searchText += " and ";
                                                    }
                                                    else
                                                    {
                                                        searchText += " ";
                                                    }
                                                }
                                                else
                                                {
                                                    searchText += " ";
                                                }
                                            }
                                        }
                                        else if (requestData.SearchType == SearchData.WebSearchType.or)
                                        {
                                            if (i + 1 < searchWords.Length)
                                            {
                                                if (hasMoreAlphaNum(searchWords, i + 1) && !IsNoiseWordOrOperator(searchWords[i + 1]))
                                                {
                                                    searchText += " or ";
                                                }
                                                else
                                                {
                                                    searchText += " ";
                                                }
                                            }
                                        }
                                        else if (requestData.SearchType == SearchData.WebSearchType.near)
                                        {
                                            if (i + 1 < searchWords.Length)
                                            {
                                                if (hasMoreAlphaNum(searchWords, i + 1) && !IsNoiseWordOrOperator(searchWords[i + 1]))
                                                {
                                                    searchText += " near ";
                                                }
                                                else
                                                {
                                                    searchText += " ";
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // Tokens with no word character, such as "(" or ")", are
                                        // copied with a trailing space.
                                        searchText = searchText + searchWords[i] + " ";
                                    }

                                }
                                else
                                {
                                    // A token for which IsNoiseWordOrOperator returns true is
                                    // dropped, unless it is the literal word and, or or near in
                                    // any letter case; those are kept with spaces around them.
                                    if (searchWords[i].ToLower() == SearchData.WebSearchType.and.ToString().ToLower() || searchWords[i].ToLower() == SearchData.WebSearchType.or.ToString().ToLower() || searchWords[i].ToLower() == SearchData.WebSearchType.near.ToString().ToLower())
                                    {
                                        searchText = searchText + " " + searchWords[i] + " ";
                                    }
                                }
                            }
                            break;
                        case SearchData.WebSearchType.andnot:
                            // The text is already wrapped in parentheses at this point, so any
                            // non-empty text splits into more than one token and this branch runs.
                            if (searchWords.Length > 1)
                            {
                                int andnotindx = 0;
                                for (int i = 0; i < searchWords.Length; i++)
                                {
                                    if (hasAlphaNum(searchWords[i]) && !IsNoiseWordOrOperator(searchWords[i]))
                                    {
                                        // Everything after the first real word is placed inside
                                        // one quoted "and not" phrase.
                                        // Example: tokens "(", "a", "b", ")" give "( a and not
                                        // \"b )\"", since the tokens are joined with spaces.
                                        searchText = searchText + searchWords[i] + " and not \"";
                                        andnotindx = i;
                                        break;
                                    }
                                    else
                                    {
                                        searchText = searchText + searchWords[i] + " ";
                                    }
                                }
                                // The remaining tokens are joined with single spaces, the first
                                // with no leading space, and the closing quote is added after
                                // them.
                                for (int j = andnotindx + 1; j < searchWords.Length; j++)
                                {
                                    searchText += (j > andnotindx + 1 ? " " : "") + searchWords[j];
                                }
                                searchText += "\"";
                            }
                            break;
                        case SearchData.WebSearchType.weighted:
                            int weightindx = 0;
                            // Tokens up to the first real word are copied as they are, and that
                            // word is given weight Weights[0].
                            if (requestData.Weights.Length > 0)
                            {
                                for (int i = 0; i < searchWords.Length; i++)
                                {
                                    if (hasAlphaNum(searchWords[i]) && !IsNoiseWordOrOperator(searchWords[i]))
                                    {
                                        searchText = searchText + searchWords[i] + " weight( " + requestData.Weights[0] + " ) ";
                                        weightindx = i;
                                        break;
                                    }
                                    else
                                    {
                                        searchText = searchText + searchWords[i] + " ";
                                    }
                                }
                            }
                            // The second pass pairs token k of the split text with Weights[k].
                            // Only tokens whose index is below both Weights.Length and the token
                            // count are written.
                            for (int k = weightindx; k < requestData.Weights.Length; k++)
                            {
                                if (k < searchWords.Length)
                                {
                                    if (hasAlphaNum(searchWords[k]))
                                    {
                                        searchText = searchText + " , " + searchWords[k] + " weight( " + requestData.Weights[k] + " ) ";
                                    }
                                    else if (searchWords[k] == "")
                                    {
                                        searchText += " ";
                                    }
                                    else
                                    {
                                        searchText += searchWords[k];
                                    }
                                }
                            }
                            break;
                    }
                }
            }

            // Metadata conditions are added after the keyword rewrite, so they are never split or
            // joined with and/or/near.
            if (srData != null && srData.MetaDataNameList != null && srData.MetaDataNameList.Length > 0)
            {
                searchText = AddMetaDataToText(searchText, srData);
            }

            // Terms containing #filename, in any letter case, are rewritten by Utils.FixFileName
            // and the result is trimmed.
            if (srData != null && searchText.IndexOf("#filename", 0, StringComparison.InvariantCultureIgnoreCase) >= 0)
                searchText = Utils.FixFileName(searchText).Trim();

            // With a category, the method returns AddCategoryToSearch's output directly, without
            // wrapping the text in further parentheses here.
            if (srData != null && srData.Category != "")
                return AddCategoryToSearch(searchText, srData.Category, srData.TaxOperator);

            return searchText;
            #endregion
        }

        /// <summary>
        /// True when any token from startIndex to the end contains a word character (letter, digit
        /// or underscore). IsMatch searches the whole token, so "(x" counts but ")" does not.
        /// </summary>
        private bool hasMoreAlphaNum(string[] searchWords, int startIndex)
        {
            #region Code
            for (int i = startIndex; i < searchWords.Length; i++)
            {
                if (System.Text.RegularExpressions.Regex.IsMatch(searchWords[i], @"\w+"))
                    return true;
            }
            return false;
            #endregion
        }

        /// <summary>
        /// The same word-character test for a single token; an empty string gives false.
        /// </summary>
        private bool hasAlphaNum(string p)
        {
            #region Code
            if (System.Text.RegularExpressions.Regex.IsMatch(p, @"\w+"))
                return true;
            return false;
            #endregion
        }

        public string AddMetaDataToText(string searchText, SearchData.SearchRequestData requestData)
        {
            #region Code
            string originalSearch = searchText;
            int precedence = 0;
            int parenthesisCount = 0;
            bool closeAndOpenParenthesis = false;
            // The first pass sets closeAndOpenParenthesis only when the list mixes string and
            // non-string values and an or was seen after the last and, since an and clears the or
            // flag. Example: [and "x", or 5] sets it, while [or "x", and 5] does not.
            if (requestData.MetaDataNameList.Length > 0)
            {
                int hasString = 0;
                int hasNotString = 0;
                int hasGroupingOR = 0;
                for (int i = 0; i < requestData.MetaDataNameList.Length; i++)
                {
                    SearchData.MetaData metaData = requestData.MetaDataNameList[i];
                    if (metaData.Operator == SearchData.MetaOperator.or)
                        hasGroupingOR = 1;
                    if (metaData.MetaDataValue.GetType().Name == "String")
                        hasString = 1;
                    else
                        hasNotString = 1;
                    if (metaData.Operator == SearchData.MetaOperator.and && hasGroupingOR == 1)
                        hasGroupingOR = 0;
                }
                if (hasString == 1 && hasNotString == 1 && hasGroupingOR == 1)
                    closeAndOpenParenthesis = true;
                for (int i = 0; i < requestData.MetaDataNameList.Length; i++)
                {
                    SearchData.MetaData md = requestData.MetaDataNameList[i];
                    switch (md.Operator)
                    {
                        case SearchData.MetaOperator.and:
                            // The first condition opens a group, joined by and when text already
                            // exists. Later conditions compare their Precedence with the previous
                            // one: a lower value closes one group, a higher one opens a group, and
                            // an equal one adds just @.
                            if (i == 0)
                            {
                                if (searchText == "")
                                    searchText += " ( @";
                                else
                                    searchText += " and ( @";
                            }
                            else
                            {
                                // parenthesisCount is the net number of groups opened after the
                                // first condition's. Example: precedences 0, 1, 0 on A=1, B=2, C=3
                                // (and, or, and) with no text give " ( @A = 1 or  ( @B = 2 )  and
                                // @C = 3 ) ".
                                if (md.Precedence < precedence)
                                {
                                    searchText += " ) ";
                                    parenthesisCount--;
                                }
                                searchText += " and ";
                                if (md.Precedence > precedence)
                                {
                                    searchText += " ( @";
                                    parenthesisCount++;
                                }
                                else
                                    searchText += "@";
                            }
                            break;

                        case SearchData.MetaOperator.andnot:
                            if (i == 0)
                            {
                                if (searchText == "")
                                    searchText += " ( @";
                                else
                                    searchText += " and not ( @";
                            }
                            else
                            {
                                if (md.Precedence < precedence)
                                {
                                    searchText += " ) ";
                                    parenthesisCount--;
                                }
                                searchText += " and not ";
                                if (md.Precedence > precedence)
                                {
                                    searchText += " ( @";
                                    parenthesisCount++;
                                }
                                else
                                    searchText += "@";
                            }
                            break;

                        case SearchData.MetaOperator.or:
                            if (i == 0)
                            {
                                if (searchText == "")
                                    searchText += " ( @";
                                else
                                    searchText += " or ( @";
                            }
                            else
                            {
                                if (md.Precedence < precedence)
                                {
                                    searchText += " ) ";
                                    parenthesisCount--;
                                }
                                searchText += " or ";
                                if (md.Precedence > precedence)
                                {
                                    searchText += " ( @";
                                    parenthesisCount++;
                                }
                                else
                                    searchText += "@";
                            }
                            break;

                    }
                    // Stored so that the next condition's Precedence is compared with this one.
                    precedence = md.Precedence;

                    // temp keeps the original values, because FixDateTypeMetaData turns DateTime
                    // values into strings. The type checks below read temp so they still see
                    // DateTime.
                    SearchData.MetaData temp = new SearchData.MetaData(md);

                    FixDateTypeMetaData(ref md);

                    switch (md.DataComparer)
                    {
                        case SearchData.MetaComparer.equalTo:
                            // An equality on a string value is written with two spaces and no "=",
                            // unless closeAndOpenParenthesis is set. Other types use " = ".
                            // Example: Title "x" gives "@Title  x" and Size 5 gives "@Size = 5".
                            if (temp.MetaDataValue.GetType().Name == "String" && !closeAndOpenParenthesis)
                            {
                                searchText += md.MetaName + "  " + md.MetaDataValue;
                            }
                            else
                                searchText += md.MetaName + " = " + md.MetaDataValue;
                            break;

                        case SearchData.MetaComparer.greaterThan:
                            searchText += md.MetaName + " > " + md.MetaDataValue;
                            break;

                        case SearchData.MetaComparer.greaterThanEqual:
                            searchText += md.MetaName + " >= " + md.MetaDataValue;
                            break;

                        case SearchData.MetaComparer.lessThan:
                            searchText += md.MetaName + " < " + md.MetaDataValue;
                            break;

                        case SearchData.MetaComparer.lessThanEqual:
                            searchText += md.MetaName + " <= " + md.MetaDataValue;
                            break;

                        case SearchData.MetaComparer.notEqualTo:
                            searchText += md.MetaName + " != " + md.MetaDataValue;
                            break;

                        // A range is written as two bounds, with the larger value as the upper one
                        // whatever order the values came in. Example: Int32 values 10 and 3 on
                        // Price give "@Price <= 10 and @Price >= 3". Value types not listed here
                        // add nothing.
                        case SearchData.MetaComparer.range:
                            switch (temp.MetaDataValue.GetType().Name)
                            {
                                case "Double":
                                    if ((double)md.MetaDataValue > (double)md.MetaDataValue2)
                                    {
                                        searchText += md.MetaName + " <= " + temp.MetaDataValue + " and @" + md.MetaName + " >= " + temp.MetaDataValue2;
                                    }
                                    else
                                    {
                                        searchText += md.MetaName + " <= " + temp.MetaDataValue2 + " and @" + md.MetaName + " >= " + temp.MetaDataValue;
                                    }
                                    break;
                                case "Int32":
                                    if ((int)md.MetaDataValue > (int)md.MetaDataValue2)
                                    {
                                        searchText += md.MetaName + " <= " + temp.MetaDataValue + " and @" + md.MetaName + " >= " + temp.MetaDataValue2;
                                    }
                                    else
                                    {
                                        searchText += md.MetaName + " <= " + temp.MetaDataValue2 + " and @" + md.MetaName + " >= " + temp.MetaDataValue;
                                    }
                                    break;
                                case "DateTime":
                                    // DateTime values are compared through temp, because md's
                                    // values are strings by now. When both dates fall on the same
                                    // day, md holds that day and the next at midnight, so the
                                    // range covers the whole day.
                                    if ((DateTime)temp.MetaDataValue > (DateTime)temp.MetaDataValue2)
                                    {
                                        searchText += md.MetaName + " <= " + md.MetaDataValue + " and @" + md.MetaName + " >= " + md.MetaDataValue2;
                                    }
                                    else
                                    {
                                        searchText += md.MetaName + " <= " + md.MetaDataValue2 + " and @" + md.MetaName + " >= " + md.MetaDataValue;
                                    }
                                    break;
                            }
                            break;
                    }
                }
                // Closes the groups still open from rising precedence. A negative count closes
                // none here.
                for (int j = 0; j < parenthesisCount; j++)
                {
                    searchText += " ) ";
                }
            }
            // The final close matches what was opened before the list. It adds one " ) " for the
            // first condition's group when there was no earlier text. It adds two when there was,
            // the second closing the extra " ( " from MakeSearchText. If the count went negative,
            // only non-empty text gets one.
            if (originalSearch == "" && parenthesisCount >= 0)
            {
                searchText += " ) ";
            }
            else if (originalSearch != "" && parenthesisCount >= 0)
            {
                searchText += " ) ) ";
            }
            else if (originalSearch != "")
            {
                searchText += " ) ";
            }

            return searchText;
            #endregion
        }

        /// <summary>
        /// Prepares a metadata entry before it is written. Names with inner spaces get underscores
        /// ("Due Date" becomes "Due_Date"), and DateTime values become invariant yyyy/MM/dd
        /// strings.
        /// </summary>
        private void FixDateTypeMetaData(ref SearchData.MetaData meta)
        {
            char[] space = { ' ' };
            meta.MetaName = meta.MetaName.Trim();
            if (meta.MetaName.Split(space).Length > 1)
            {
                meta.MetaName = meta.MetaName.Replace(' ', '_');
            }
            if (meta.MetaDataValue.GetType().Name == "DateTime")
            {
                // Two equal dates become a one-day span: that day at 00:00:00 and the following
                // day at 00:00:00. Otherwise each date is formatted with no time part.
                if (meta.MetaDataValue != null && meta.MetaDataValue2 != null && (DateTime)meta.MetaDataValue == (DateTime)meta.MetaDataValue2)
                {
                    meta.MetaDataValue = ((DateTime)meta.MetaDataValue).ToString(@"yyyy/MM/dd 00:00:00", System.Globalization.CultureInfo.InvariantCulture);
                    meta.MetaDataValue2 = ((DateTime)meta.MetaDataValue2).AddDays(1).ToString(@"yyyy/MM/dd 00:00:00", System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    if (meta.MetaDataValue != null)
                        meta.MetaDataValue = ((DateTime)meta.MetaDataValue).ToString(@"yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture);
                    if (meta.MetaDataValue2 != null)
                        meta.MetaDataValue2 = ((DateTime)meta.MetaDataValue2).ToString(@"yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture);
                }
            }
        }

        public static bool IsNoiseWordOrOperator(string testString)
        {
            return false;
        }

        public static bool IsNoiseWord(string testString)
        {
            return false;
        }

        /// <summary>
        /// Writes a warning to the Application event log only when the LogLevel trace switch is
        /// Warning, Info or Verbose; Off and Error suppress it. The event source is registered
        /// first if it is missing. A SecurityException is swallowed, while other exceptions reach
        /// the caller.
        /// </summary>
        public static void logWarningEvent(string errmsg)
        {
            string sSource = "CMS400";
            string sLog = "Application";
            try
            {
                TraceSwitch LogLevelTraceSwitch = new TraceSwitch("LogLevel", "Logging Level");
                if (LogLevelTraceSwitch.Level != TraceLevel.Off && LogLevelTraceSwitch.Level != TraceLevel.Error)
                {
                    EventLog eventLog = new EventLog(sLog);
                    eventLog.Source = sSource;
                    if (!EventLog.SourceExists(sSource, "."))
                    {
                        EventLog.CreateEventSource(sSource, sLog);
                    }
                    eventLog.WriteEntry(errmsg, EventLogEntryType.Warning);
                }
            }
            catch (System.Security.SecurityException)
            {
            }
        }

        internal bool IsIndexSearchNoiseWord(string testString)
        {
            return false;
        }

        public DataTable Search(string text, long userid, System.Web.HttpContext context, ref int resultCount, ref DataTable suggestedResultTable)
        {
            #region Code
            // The private result table is a local that is thrown away, so callers that don't need
            // private results can leave it out.
            DataTable privateResultTable = null;
            return this.Search(text, userid, context, ref resultCount, ref suggestedResultTable, ref privateResultTable);
            #endregion
        }

        /// <summary>
        /// Builds KeywordSearchCriteria from the request and runs it through the search manager
        /// from ObjectFactory. resultCount is set from PagingInfo.TotalRecords rather than from the
        /// number of rows returned.
        /// </summary>
        public DataTable Search(SearchData.ProviderSearchData searchData, IQuery query, System.Web.HttpContext context,
            bool addSearchType, ref int resultCount, ref DataTable suggestedResultTable)
        {
            #region Code

            // The converter is built with PageSize, which reports m_origPageSize, not the per-call
            // m_pageSize.
            SearchConverter converter = new SearchConverter(this.PageSize);
            KeywordSearchCriteria criteria = converter.Convert(searchData);

            ISearchManager searchMgr = ObjectFactory.GetSearchManager();

            SearchResponseData searchResponse = searchMgr.Search(criteria);
            resultCount = searchResponse.PagingInfo.TotalRecords;
            suggestedResultTable = converter.ConvertSuggestResultsDataTable(searchResponse.SuggestedResults);
            return converter.ConvertDataTable(searchResponse, searchData.SearchObjectType);
            #endregion
        }

        public DataTable Search(SearchData.ProviderSearchData searchData, System.Web.HttpContext context,
            bool addSearchType, ref int resultCount, ref DataTable suggestedResultTable)
        {
            #region Code

            // Same steps as the IQuery form above; the result table is converted for
            // searchData.SearchObjectType.
            SearchConverter converter = new SearchConverter(this.PageSize);
            KeywordSearchCriteria criteria = converter.Convert(searchData);

            ISearchManager searchMgr = ObjectFactory.GetSearchManager();

            SearchResponseData searchResponse = searchMgr.Search(criteria);
            resultCount = searchResponse.PagingInfo.TotalRecords;
            suggestedResultTable = converter.ConvertSuggestResultsDataTable(searchResponse.SuggestedResults);
            return converter.ConvertDataTable(searchResponse, searchData.SearchObjectType);
            #endregion
        }

        public DataTable Search(SearchData.SearchRequestData requestData, System.Web.HttpContext context, ref int resultCount, ref DataTable suggestedResultTable)
        {
            #region Code

            SearchConverter converter = new SearchConverter(this.PageSize);
            // Converts requestData directly, so the GroupBy, paging and suggestion flags set on
            // the request are the ones the converter receives.
            KeywordSearchCriteria criteria = converter.Convert(requestData);

            ISearchManager searchMgr = ObjectFactory.GetSearchManager();

            SearchResponseData searchResponse = searchMgr.Search(criteria);
            resultCount = searchResponse.PagingInfo.TotalRecords;
            suggestedResultTable = converter.ConvertSuggestResultsDataTable(searchResponse.SuggestedResults);
            // Map requests for content are converted with SearchForType.Map. Map requests for
            // users, and all other requests, use their own SearchObjectType.
            if (requestData is SearchData.MapRequestData && requestData.SearchObjectType == SearchData.SearchForType.Content)
            {
                return converter.ConvertDataTable(searchResponse, SearchData.SearchForType.Map);
            }
            return converter.ConvertDataTable(searchResponse, requestData.SearchObjectType);

            #endregion
        }

        public DataTable Search(SearchData.IndexSearchRequestData requestData, System.Web.HttpContext context, ref int resultCount, ref DataTable suggestedResultTable)
        {
            #region Code

            SearchConverter converter = new SearchConverter(this.PageSize);
            // Index requests take the same converter path, and their results are converted for
            // requestData.SearchObjectType.
            KeywordSearchCriteria criteria = converter.Convert(requestData);

            ISearchManager searchMgr = ObjectFactory.GetSearchManager();

            SearchResponseData searchResponse = searchMgr.Search(criteria);
            resultCount = searchResponse.PagingInfo.TotalRecords;
            suggestedResultTable = converter.ConvertSuggestResultsDataTable(searchResponse.SuggestedResults);
            return converter.ConvertDataTable(searchResponse, requestData.SearchObjectType);
            #endregion
        }

        public DataTable Search(SearchData.SearchRequestData searchReqData, IQuery query, System.Web.HttpContext context,
            ref int resultCount, ref DataTable suggestedResultTable)
        {
            #region Code

            SearchConverter converter = new SearchConverter(this.PageSize);
            // Converts searchReqData directly, so the TaxCategory grouping and the paging and
            // suggestion flags that SearchForCategories puts on a request are what the converter
            // receives.
            KeywordSearchCriteria criteria = converter.Convert(searchReqData);

            ISearchManager searchMgr = ObjectFactory.GetSearchManager();

            SearchResponseData searchResponse = searchMgr.Search(criteria);
            resultCount = searchResponse.PagingInfo.TotalRecords;
            suggestedResultTable = converter.ConvertSuggestResultsDataTable(searchResponse.SuggestedResults);
            return converter.ConvertDataTable(searchResponse, searchReqData.SearchObjectType);

            #endregion
        }
        #endregion Members
    }
}
