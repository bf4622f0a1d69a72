/*
 * A search provider that hands requests to the search manager from ObjectFactory instead of
 * querying an index itself. Its PageSearch overloads funnel into the one taking an IQuery and a
 * private result table. That overload converts the request into KeywordSearchCriteria with
 * SearchConverter, runs it, and converts the results and suggested results back into DataTables.
 * The class also builds taxonomy category clauses for query text, and offers ArrayToDataTable to
 * turn delimited strings into typed rows. Initialize records the configured page size once.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Security;
using System.Security.Principal;
using System.Web;
using System.Web.UI;

using Jallavik.Cms.WebSearch.SearchData;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Compatibility;

namespace Jallavik.Cms.WebSearch.SearchProviders
{
    public class MSIndexDialectProvider : Provider
    {
        public MSIndexDialectProvider() {
        }

        //EP v4.0 SP1
        #region internal protected overrides

        //V2 interface
        protected override DataTable PageSearch(ProviderSearchData searchReqData, HttpContext context, ref int resultCount, ref DataTable suggestedResultTable, ref DataTable privateResultTable)
        {
            DataTable returnDataTable = null;
            try
            {
                // Delegates with a null query. Any exception is logged as a warning and null is
                // returned, and the ref arguments keep whatever the callee had set before it
                // failed.
                returnDataTable = PageSearch(searchReqData, context, null, ref resultCount, ref suggestedResultTable, ref privateResultTable);
            }
            catch (Exception ex)
            {
                logWarningEvent("Error Message:" + ex.Message);

            }
            return returnDataTable;
        }
        protected override string AddCategoryToSearch(string searchText, string category, TaxonomyOperator taxOperator)
        {
            // The category group is joined to existing text with "and", or starts the text when it
            // is empty.
            if (searchText != "")
            {
                searchText += " and ( ";
            }
            else
            {
                searchText += " ( ";
            }

            // TrimEnd removes trailing commas, so "News,Sports," yields two terms rather than an
            // empty third. The loop covers every term except the last and appends the operator
            // after each, which places one operator between each pair of terms.
            string[] catArray = category.TrimEnd(',').Split(',');
            for (int i = 0; i < catArray.Length - 1; ++i)
            {
                switch (taxOperator)
                {
                    case TaxonomyOperator.and:
                        // This version test is true only when the major version is at most 5 and
                        // the minor is 0 (for example 5.0). In that case the term goes out
                        // unquoted with a trailing "*", as in News*. Versions such as 5.1 or 6.x
                        // get the quoted form "News".
                        if (Environment.OSVersion.Version.Major <= 5 && Environment.OSVersion.Version.Minor <= 0)
                        {
                            searchText = searchText + " @TaxCategory  " + catArray[i].Trim() + "* and  ";
                        }
                        else
                        {
                            searchText = searchText + " @TaxCategory  \"" + catArray[i].Trim() + "\" and ";
                        }
                        break;
                    // The operator follows the term, so "A not B" keeps A and excludes B.
                    case TaxonomyOperator.not:
                        if (Environment.OSVersion.Version.Major <= 5 && Environment.OSVersion.Version.Minor <= 0)
                        {
                            searchText = searchText + " @TaxCategory  " + catArray[i].Trim() + "* not ";
                        }
                        else
                        {
                            searchText = searchText + " @TaxCategory  \"" + catArray[i].Trim() + "\" not ";
                        }
                        break;
                    default:
                        if (Environment.OSVersion.Version.Major <= 5 && Environment.OSVersion.Version.Minor <= 0)
                        {
                            searchText = searchText + " @TaxCategory  " + catArray[i].Trim() + "* or ";
                        }
                        else
                        {
                            searchText = searchText + " @TaxCategory  \"" + catArray[i].Trim() + "\" or ";
                        }
                        break;
                }
            }
            // The last term uses the same version test and closes the group. Example: text "x",
            // category "News, Sports", operator and, newer OS gives x and (  @TaxCategory  "News"
            // and  @TaxCategory  "Sports" ). An empty category leaves one empty quoted term.
            if (Environment.OSVersion.Version.Major <= 5 && Environment.OSVersion.Version.Minor <= 0)
            {
                searchText = searchText + " @TaxCategory  " + catArray[catArray.Length - 1].Trim() + "* ) ";
            }
            else
            {
                searchText = searchText + " @TaxCategory  \"" + catArray[catArray.Length - 1].Trim() + "\" ) ";
            }

            return searchText;
        }

        //v2 interface
        protected override DataTable PageSearch(ProviderSearchData searchReqData, HttpContext context, IQuery query, ref int resultCount, ref DataTable suggestedResultTable, ref DataTable privateResultTable)
        {

            // The criteria are built from searchReqData alone. The search runs synchronously
            // through the search manager.
            SearchConverter converter = new SearchConverter();
            KeywordSearchCriteria criteria = converter.Convert(searchReqData);
            ISearchManager sm = ObjectFactory.GetSearchManager();
            var searchResult = sm.Search(criteria);
            // resultCount is the total across all pages from the paging info, not the number of
            // rows in the returned table.
            resultCount = searchResult.PagingInfo.TotalRecords;

            if (searchResult.SuggestedResults != null)
            {
                // Suggested results are converted only when present; otherwise the ref table is
                // set to null, so the caller never keeps a table from an earlier call.
                suggestedResultTable = converter.ConvertSuggestResultsDataTable(searchResult.SuggestedResults);
            }
            else
            {
                suggestedResultTable = null;
            }
            // Results are converted as content results.
            return converter.ConvertDataTable(searchResult, SearchForType.Content);
        }

        /// <summary>
        /// Each non-empty string in arr becomes one row, split on any of the colSep separators with
        /// empty fields kept. Field i goes to column i of dt, so field order must match dt's column
        /// order, and a row with more fields than columns fails at dt.Columns[colIdx]. Fields equal
        /// to nullVal become DBNull. Rows are appended to the caller's dt, which is also returned.
        /// </summary>
        public DataTable ArrayToDataTable(string[] arr, DataTable dt, string nullVal, string[] colSep, int languageId)
        {
            foreach (string row in arr)
            {
                if (row != "")
                {
                    string[] col = row.Split(colSep, StringSplitOptions.None);
                    DataRow dr = dt.NewRow();
                    for (int colIdx = 0; colIdx < col.Length; colIdx++)
                    {
                        if (col[colIdx] == nullVal)
                        {
                            dr[colIdx] = DBNull.Value;
                        }
                        else
                        {
                            // Numeric columns are chosen by column name and parsed with TryParse.
                            // Text that does not parse, such as "abc" in Rank, is stored as 0
                            // instead of raising an error.
                            switch (dt.Columns[colIdx].ColumnName)
                            {

                                case "HitCount":
                                    int hitCount;
                                    if (int.TryParse(col[colIdx], out hitCount))
                                    {
                                        dr[colIdx] = hitCount;
                                    }
                                    else
                                    {
                                        dr[colIdx] = 0;
                                    }
                                    break;

                                case "Rank":
                                    int rank;
                                    if (int.TryParse(col[colIdx], out rank))
                                    {
                                        dr[colIdx] = rank;
                                    }
                                    else
                                    {
                                        dr[colIdx] = 0;
                                    }
                                    break;

                                case "ContentID64":
                                    long contentId;
                                    if (long.TryParse(col[colIdx], out contentId))
                                    {
                                        dr[colIdx] = contentId;
                                    }
                                    else
                                    {
                                        dr[colIdx] = 0;
                                    }
                                    break;

                                case "FolderID64":
                                    long folderId;
                                    if (long.TryParse(col[colIdx], out folderId))
                                    {
                                        dr[colIdx] = folderId;
                                    }
                                    else
                                    {
                                        dr[colIdx] = 0;
                                    }
                                    break;

                                case "CMSSize":
                                    int size;
                                    if (int.TryParse(col[colIdx], out size))
                                    {
                                        dr[colIdx] = size;
                                    }
                                    else
                                    {
                                        dr[colIdx] = 0;
                                    }
                                    break;

                                // Dates are parsed first with the current culture. If that fails,
                                // parsing is retried with the culture whose identifier is
                                // languageId, then the current, installed UI and invariant
                                // cultures. If all fail, the raw string is stored. new
                                // CultureInfo(languageId, true) throws for an unknown identifier,
                                // but it is reached only after the first parse fails.
                                case "DateCreated":
                                    DateTime dateCreated;
                                    if (!DateTime.TryParse(col[colIdx], out dateCreated))
                                    {
                                        System.Globalization.CultureInfo forceCltI = new System.Globalization.CultureInfo(languageId, true);
                                        if (DateTime.TryParse(col[colIdx], forceCltI, System.Globalization.DateTimeStyles.None, out dateCreated))
                                        {
                                            dr[colIdx] = dateCreated;
                                        }
                                        else if (DateTime.TryParse(col[colIdx], System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, out dateCreated))
                                        {
                                            dr[colIdx] = dateCreated;
                                        }
                                        else if (DateTime.TryParse(col[colIdx], System.Globalization.CultureInfo.InstalledUICulture, System.Globalization.DateTimeStyles.None, out dateCreated))
                                        {
                                            dr[colIdx] = dateCreated;
                                        }
                                        else if (DateTime.TryParse(col[colIdx], System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out dateCreated))
                                        {
                                            dr[colIdx] = dateCreated;
                                        }
                                        else
                                        {
                                            dr[colIdx] = col[colIdx];
                                        }
                                    }
                                    else
                                    {
                                        dr[colIdx] = dateCreated;
                                    }
                                    break;

                                // Uses the same fallback chain as DateCreated.
                                case "DateModified":
                                    DateTime dateModified;
                                    if (!DateTime.TryParse(col[colIdx], out dateModified))
                                    {
                                        System.Globalization.CultureInfo forceCltI = new System.Globalization.CultureInfo(languageId, true);
                                        if (DateTime.TryParse(col[colIdx], forceCltI, System.Globalization.DateTimeStyles.None, out dateModified))
                                        {
                                            dr[colIdx] = dateModified;
                                        }
                                        else if (DateTime.TryParse(col[colIdx], System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, out dateModified))
                                        {
                                            dr[colIdx] = dateModified;
                                        }
                                        else if (DateTime.TryParse(col[colIdx], System.Globalization.CultureInfo.InstalledUICulture, System.Globalization.DateTimeStyles.None, out dateModified))
                                        {
                                            dr[colIdx] = dateModified;
                                        }
                                        else if (DateTime.TryParse(col[colIdx], System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out dateModified))
                                        {
                                            dr[colIdx] = dateModified;
                                        }
                                        else
                                        {
                                            dr[colIdx] = col[colIdx];
                                        }
                                    }
                                    else
                                    {
                                        dr[colIdx] = dateModified;
                                    }
                                    break;

                                case "ContentLanguage":
                                    int contentLanguage;
                                    if (int.TryParse(col[colIdx], out contentLanguage))
                                    {
                                        dr[colIdx] = contentLanguage;
                                    }
                                    else
                                    {
                                        dr[colIdx] = 0;
                                    }
                                    break;
                                
                                case "ContentType":
                                    int contentType;
                                    if (int.TryParse(col[colIdx], out contentType))
                                    {
                                        dr[colIdx] = contentType;
                                    }
                                    else
                                    {
                                        dr[colIdx] = 0;
                                    }
                                    break;


                                // Columns without a typed case receive the field text unchanged.
                                default:
                                    dr[colIdx] = col[colIdx];
                                    break;
                            }
                        }

                    }
                    dt.Rows.Add(dr);
                }
            }
            return dt;
        }
        #endregion
        #region public overrides

        //EP v4.0 SP1
        public override void Initialize(String name, System.Collections.Specialized.NameValueCollection config)
        {

            // m_pageSize is read after base.Initialize. m_origPageSize is set only while it is 0,
            // so a repeated Initialize keeps the first recorded size.
            base.Initialize(name, config);
            if (m_origPageSize == 0)
            {
                m_origPageSize = m_pageSize;
            }
        }

        #endregion

        #region WebSearch Dependency

        //EP v4.0 SP1
        protected override DataTable PageSearch(ProviderSearchData searchReqData, HttpContext context, ref int resultCount, ref DataTable suggestedResultTable)
        {
            // A local null table stands in for the private result table; whatever the callee puts
            // there is discarded.
            DataTable returnDataTable = null;
            return PageSearch(searchReqData, context, ref resultCount, ref suggestedResultTable, ref returnDataTable);
        }
        #endregion

        #region MSIndex dependencies

        //EP v4.0 SP1
        protected override DataTable PageSearch(ProviderSearchData searchReqData, HttpContext context, IQuery query, ref int resultCount, ref DataTable suggestedResultTable)
        {
            // Same as above for the overload that takes a query: the private result table is
            // discarded.
            DataTable returnDataTable = null;
            return PageSearch(searchReqData, context, query, ref resultCount, ref suggestedResultTable, ref returnDataTable);
        }

        #endregion

    }
}
