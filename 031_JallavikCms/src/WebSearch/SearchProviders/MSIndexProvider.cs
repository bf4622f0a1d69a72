/*
 * A search provider that runs SQL-style queries over OLE DB against two indexes: a public one
 * through m_connectionString and a private one through m_privateConnectionString. The overloads
 * without a query build an MSIndexQuery, or an MSIndexMapQuery for map requests, and every path
 * reaches the PageSearch that takes a query. There each statement is assembled from the query's
 * select, typed, command and order-by parts. For signed-in users with paging, private hits are
 * counted, filtered through GetPermittedRows and cached for 180 seconds per search text and user.
 * They are then appended after the public results, so the pages list public hits first and private
 * hits after them.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Security;
using System.Security.Principal;
using System.Web;
using System.Web.Caching;
using System.Web.UI;

using Jallavik.Cms.WebSearch.SearchQueryTypes;
using Jallavik.Cms.WebSearch.SearchData;


namespace Jallavik.Cms.WebSearch.SearchProviders
{
    public class MSIndexProvider : Provider
    {

        public MSIndexProvider()
            {
            }

        //V2 interface
        protected override DataTable PageSearch(ProviderSearchData searchReqData, HttpContext context, ref int resultCount, ref DataTable suggestedResultTable, ref DataTable privateResultTable)
        {
            // The private result table is dropped; this forwards to the overload without it.
            return PageSearch(searchReqData, context, ref resultCount, ref suggestedResultTable);
        }

        protected override DataTable PageSearch(ProviderSearchData searchReqData, HttpContext context, ref int resultCount, ref DataTable suggestedResultTable)
        {
            MSIndexQuery query;

            //Check if the search request is a routemap request
            if (searchReqData.IsMap == true)
            {
                // Map requests get the map query type. Both types are used through the
                // MSIndexQuery members below.
                query = new MSIndexMapQuery(searchReqData, context);
            }
            else
            {
                query = new MSIndexQuery(searchReqData, context);
            }

            query.Text = searchReqData.SearchText;
            // Typed is computed once here, after Text is set, and every statement built below
            // concatenates it.
            query.Typed = query.GetTyped();

            return PageSearch(searchReqData, context, query, ref resultCount, ref suggestedResultTable);
        }

        //V2 interface
        protected override DataTable PageSearch(ProviderSearchData searchReqData, HttpContext context, IQuery query, ref int resultCount, ref DataTable suggestedResultTable, ref DataTable privateResultTable)
        {
            return PageSearch(searchReqData, context, query, ref resultCount, ref suggestedResultTable);
        }

        protected override DataTable PageSearch(ProviderSearchData searchReqData, HttpContext context, IQuery query, ref int resultCount, ref DataTable suggestedResultTable)
        {
            int privateResults = 0;
            DataTable[] d = null;
            string SQL = "";
            string conn = "";

            // Page 0 is treated as page 1, so the offset (CurrentPage - 1) * m_pageSize is never
            // negative.
            if (searchReqData.CurrentPage == 0)
                searchReqData.CurrentPage = 1;

            // Empty search text returns null without touching either index.
            if (searchReqData.SearchText.Length > 0)
            {
                // There are separate adapter, command and connection sets for the public and
                // private indexes. Fill opens each connection as needed, and the finally block
                // closes both.
                OleDbDataAdapter data = new OleDbDataAdapter();
                OleDbCommand command = new OleDbCommand();
                OleDbConnection connection = new OleDbConnection();
                data.SelectCommand = command;
                command.Connection = connection;

                OleDbDataAdapter Privatedata = new OleDbDataAdapter();
                OleDbCommand Privatecommand = new OleDbCommand();
                OleDbConnection Privateconnection = new OleDbConnection();
                Privatedata.SelectCommand = Privatecommand;
                Privatecommand.Connection = Privateconnection;

                connection.ConnectionString = m_connectionString;
                Privateconnection.ConnectionString = m_privateConnectionString;

                try
                {
                    // A one-element array because Fill(start, max, tables) takes an array of
                    // tables.
                    d = new DataTable[1];
                    d[0] = new DataTable("Results");

                    if (searchReqData.EnablePaging == true)
                    {
                        // The private result count and rows are cached per search text and user.
                        string privateCacheKey = searchReqData.SearchText + "|" + searchReqData.UserId.ToString();
                        //if this is a new query and the result number has not been set, do a seperate count query
                        //in order to produce the full number of results
                        if (resultCount == 0)
                        {
                            // The count is taken by filling every row that the count statement
                            // returns and counting them. A non-zero resultCount passed in by the
                            // caller skips this.
                            DataTable dCount = new DataTable("Count");
                            SQL = query.SelectCountStatement + query.Typed + query.GetCommand() + query.OrderByStatement;
                            conn = m_connectionString;

                            data.SelectCommand.CommandText = SQL;
                            data.Fill(dCount);

                            resultCount = dCount.Rows.Count;

                        }

                        if (searchReqData.UserId > 0)
                        {

                            //If the number of private results is not already stored in the cache, do a search to get the
                            //number, and then add it to the cache
                            if (context.Cache[privateCacheKey] == null ||
                                ((int)context.Cache[privateCacheKey]) == 0)
                            {

                                DataTable dCount = new DataTable("Count");
                                SQL = query.SelectCountStatement + query.Typed + query.GetCommand() + query.OrderByStatement;
                                conn = m_connectionString;

                                data.SelectCommand.CommandText = SQL;
                                data.Fill(dCount);

                                resultCount = dCount.Rows.Count;

                                DataTable dCountPrivate = new DataTable("Count");
                                // PrivateSearch is switched on only to build the private statement
                                // and switched back off at once, so later statements target the
                                // public index again.
                                query.PrivateSearch = true;
                                SQL = query.SelectCountStatement + query.Typed + query.GetCommand() + query.OrderByStatement;
                                conn = m_privateConnectionString;

                                Privatedata.SelectCommand.CommandText = SQL;
                                Privatedata.Fill(dCountPrivate);

                                privateResults = dCountPrivate.Rows.Count;
                                resultCount = resultCount + dCountPrivate.Rows.Count;

                                dCountPrivate = null;
                                query.PrivateSearch = false;


                                // Absolute expiry after 180 seconds with no sliding renewal.
                                context.Cache.Add(privateCacheKey, privateResults, null,
                                    System.DateTime.UtcNow.AddSeconds(180), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.Normal, null);

                                // A permitted-rows table cached under the old count is removed, so
                                // it is rebuilt to match the new count.
                                if (context.Cache[privateCacheKey + "table"] != null)
                                {
                                    context.Cache.Remove(privateCacheKey + "table");
                                }
                            }
                        }
 
                        if (searchReqData.UserId > 0)
                        {
                            privateResults = (int)context.Cache[privateCacheKey];

                            // A public page exists while its offset is below the public count.
                            // With m_pageSize 10, 45 total and 5 private, page 4 has offset 30 <
                            // 40 and is filled with public rows 30–39. Page 5 has offset 40, which
                            // is not below 40, so the public fill is skipped.
                            if (((searchReqData.CurrentPage - 1) * m_pageSize) < resultCount - privateResults)
                            {

                                SQL = query.SelectStatement + query.Typed + query.GetCommand() + query.OrderByStatement;
                                conn = m_connectionString;

                                data.SelectCommand.CommandText = SQL;
                                data.Fill((searchReqData.CurrentPage - 1) * m_pageSize, m_pageSize, d);
                            }
                            // A partly filled public page is topped up with permitted private
                            // rows, taken from the start of the private list. With 35 public hits,
                            // page 4 holds 5 public rows, fillPageSize is 5, and private rows 0–4
                            // are imported.
                            if (d[0].Rows.Count < m_pageSize && d[0].Rows.Count > 0)
                            {
                                int fillPageSize = (int)(m_pageSize - d[0].Rows.Count);
                                DataTable dPrivatePermitted = (DataTable)context.Cache[privateCacheKey + "table"];
                                if (dPrivatePermitted == null)
                                {
                                    DataTable[] dp = new DataTable[1];
                                    dp[0] = new DataTable("Results");

                                    query.PrivateSearch = true;
                                    SQL = query.SelectStatement + query.Typed + query.GetCommand() + query.OrderByStatement;
                                    conn = m_privateConnectionString;

                                    Privatedata.SelectCommand.CommandText = SQL;
                                    // Reads up to the cached private count, then keeps only the
                                    // rows GetPermittedRows allows for this user. The result is
                                    // cached beside the count with the same 180-second expiry.
                                    Privatedata.Fill(0, privateResults, dp);
                                    dPrivatePermitted = GetPermittedRows(dp[0], searchReqData.UserId);
                                    context.Cache.Add((privateCacheKey + "table"), dPrivatePermitted,
                                             null, System.DateTime.UtcNow.AddSeconds(180), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.Normal, null);
                                }

                                if (dPrivatePermitted.Rows.Count > 0)
                                {
                                    // Stops at whichever is smaller: the free slots on the page or
                                    // the number of permitted rows.
                                    for (int idx = 0; (idx < fillPageSize) && (idx < dPrivatePermitted.Rows.Count); idx++)
                                    {
                                        d[0].ImportRow(dPrivatePermitted.Rows[idx]);
                                    }
                                }
                            }
                            else if (d[0].Rows.Count == 0)
                            {
                                int resultsFromPublic = resultCount - privateResults;
                                // The offset into the private list is the page offset minus the
                                // public hits. With 35 public hits and m_pageSize 10, page 5 has
                                // skipRows 40 - 35 = 5 and shows private rows 5–14, continuing
                                // after rows 0–4 used on page 4.
                                int skipRows = ((searchReqData.CurrentPage - 1) * m_pageSize) - resultsFromPublic;

                                DataTable PrivatePermitted = (DataTable)context.Cache[privateCacheKey + "table"];
                                if (PrivatePermitted == null)
                                {
                                    DataTable[] dp = new DataTable[1];
                                    dp[0] = new DataTable("Results");

                                    query.PrivateSearch = true;
                                    SQL = query.SelectStatement + query.Typed + query.GetCommand() + query.OrderByStatement;
                                    conn = m_privateConnectionString;

                                    Privatedata.SelectCommand.CommandText = SQL;
                                    Privatedata.Fill(0, privateResults, dp);
                                    PrivatePermitted = GetPermittedRows(dp[0], searchReqData.UserId);
                                    context.Cache.Add((privateCacheKey + "table"), PrivatePermitted,
                                             null, System.DateTime.UtcNow.AddSeconds(180), System.Web.Caching.Cache.NoSlidingExpiration, CacheItemPriority.Normal, null);
                                }

                                if (PrivatePermitted.Rows.Count > 0)
                                {
                                    // Clone copies only the schema, so the page takes the private
                                    // table's columns before rows are imported.
                                    d[0] = PrivatePermitted.Clone();
                                    for (int idx = skipRows; (idx < skipRows + m_pageSize) && (idx < PrivatePermitted.Rows.Count); idx++)
                                    {
                                        d[0].ImportRow(PrivatePermitted.Rows[idx]);
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Users with UserId 0 or below see only the requested public page.
                            SQL = query.SelectStatement + query.Typed + query.GetCommand() + query.OrderByStatement;
                            conn = m_connectionString;

                            data.SelectCommand.CommandText = SQL;
                            data.Fill((searchReqData.CurrentPage - 1) * m_pageSize, m_pageSize, d);
                        }
                    }
                    else
                    {
                        SQL = query.SelectStatement + query.Typed + query.GetCommand() + query.OrderByStatement;
                        conn = m_connectionString;
                        //Significant Job
                        data.SelectCommand.CommandText = SQL;
                        // Without paging, every public row is loaded and resultCount becomes the
                        // number of rows loaded.
                        data.Fill(d[0]);
                        resultCount = d[0].Rows.Count;
                        
                        //Significant Job Done
                        string keywords = searchReqData.SearchText;
                        int idx = searchReqData.SearchText.IndexOf("type:");
                        if (idx > 0)
                        {
                            keywords = keywords.Substring(0, idx);
                            keywords = keywords.Trim();
                        }
                    }
                }
                catch (Exception ex)
                {
                    // The failing SQL and the connection string in use are logged as a warning.
                    // The method still returns d[0], which holds whatever rows were filled before
                    // the failure.
                    string mes = "Search error - '" + ex.Message + "' using query: " + SQL + " on connection: " + conn;
                    logWarningEvent(mes);
                }
                finally
                {
                    connection.Close();
                    Privateconnection.Close();
                }
                
                return d[0];

            }

            return null;
        }

        protected override string AddCategoryToSearch(string searchText, string category, TaxonomyOperator taxOperator)
        {
            if (searchText != "")
            {
                searchText += " and ( ";
            }
            else
            {
                searchText += " ( ";
            }

            // There is no TrimEnd here, so a trailing comma produces an empty last term.
            string[] catArray = category.Split(',');
            for (int i = 0; i < catArray.Length - 1; ++i)
            {
                switch (taxOperator)
                {
                    case TaxonomyOperator.and:
                        searchText = searchText + " @TaxCategory  \"" + catArray[i].Trim() + "\" and ";
                        break;
                    case TaxonomyOperator.not:
                        searchText = searchText + " @TaxCategory  \"" + catArray[i].Trim() + "\" not ";
                        break;
                    default:
                        searchText = searchText + " @TaxCategory  \"" + catArray[i].Trim() + "\" or ";
                        break;
                }
            }
            // Unlike the earlier terms, the last one uses "@TaxCategory =". Example: text "x",
            // category "News,Sports", operator or gives x and (  @TaxCategory  "News" or
            // @TaxCategory = "Sports" ).
            searchText = searchText + " @TaxCategory = \"" + catArray[catArray.Length - 1].Trim() + "\" ) ";

            return searchText;
        }

        /// <summary>
        /// Adds nothing beyond the base initialization.
        /// </summary>
        public override void Initialize(String name, System.Collections.Specialized.NameValueCollection config)
        {

            base.Initialize(name, config);
        }
        

    }
}
