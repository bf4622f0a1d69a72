/*
 * Runs the SQL behind site aliases: listing rows through a stored procedure with a filter built by
 * the caller, replacing a site's whole alias set in one transaction, and looking up a site by id.
 * Each method opens and disposes its own connection from the request's connection string, so the
 * methods share no connection state.
 */
namespace Jallavik.Cms.Settings.UrlAliasing
{
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;

    internal class SiteAliasDal
    {
        #region Members

        private EkRequestInformation _RequestInfo;

        #endregion

        #region Constructors

        public SiteAliasDal(EkRequestInformation requestInfo)
        {
            this._RequestInfo = requestInfo;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Fetches the data for given criteria.
        /// </summary>
        /// <param name="paging">Paging info.</param>
        /// <param name="where">A string denoting the filter for search.</param>
        /// <returns>List of site alias data objects.</returns>
        public List<SiteAliasData> Fetch(PagingInfo paging, string where)
        {
            // Paging values are not sent to the procedure: the row window is fixed at 1 through
            // 1,000,000 and no order string is supplied.
            string orderby = string.Empty;
            List<SiteAliasData> list = new List<SiteAliasData>();
            int startRow = 0;
            int endRow = 0;

            startRow = 1;
            endRow = 1000000;
            using (SqlConnection dbConnection = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand dbCommand = dbConnection.CreateCommand();
                dbCommand.CommandType = System.Data.CommandType.StoredProcedure;
                dbCommand.CommandText = "cms_SiteAliasSelect";
                dbCommand.Parameters.Clear();

                dbCommand.Parameters.Add("@StartRow", System.Data.SqlDbType.Int, 4).Value = startRow;
                dbCommand.Parameters.Add("@EndRow", System.Data.SqlDbType.Int, 4).Value = endRow;

                // The where text arrives already formed by SiteAliasBL, which doubles quotes in
                // site names before building it.
                dbCommand.Parameters.Add("@Where", System.Data.SqlDbType.NVarChar).Value = where;
                dbCommand.Parameters.Add("@OrderBy", System.Data.SqlDbType.NVarChar).Value = orderby;

                dbConnection.Open();

                using (SqlDataReader dataReader = dbCommand.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        SiteAliasData siteAlias = new SiteAliasData();
                        // Columns are read by position: 0 is the site id, 1 the site name and 2
                        // the alias, so the procedure's column order must stay as it is.
                        siteAlias.SiteId = EkFunctions.ReadDbLongNumber(dataReader[0]);
                        siteAlias.SiteAliasName = EkFunctions.ReadDbString(dataReader[2]);
                        siteAlias.SiteName = EkFunctions.ReadDbString(dataReader[1]);
                        list.Add(siteAlias);
                    }
                    // The second result set, holding the page count, is read only when the caller
                    // asked for paging; with RecordsPerPage at zero or below, TotalPages keeps its
                    // previous value.
                    if (paging.RecordsPerPage > 0 && dataReader.NextResult())
                    {
                        dataReader.Read();
                        int totalPages = EkFunctions.ReadDbWholeNumber(dataReader[0]);
                        paging.TotalPages = totalPages;
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Replaces rather than merges: all existing aliases for the site are deleted and the given
        /// list is inserted, so an empty list removes every alias.
        /// </summary>
        public void SaveRecord(long siteId, List<string> aliasList)
        {
            using (SqlConnection dbConnection = new SqlConnection(_RequestInfo.ConnectionString))
            {
                dbConnection.Open();
                using (SqlTransaction commandTransaction = dbConnection.BeginTransaction())
                {
                    using (SqlCommand dbCommand = dbConnection.CreateCommand())
                    {
                        // Both commands join the same transaction; if an insert fails, Commit is
                        // never reached and disposing the uncommitted transaction rolls back the
                        // delete too, leaving the old aliases in place.
                        dbCommand.Transaction = commandTransaction;
                        string deleteCommand = "Delete from SiteAlias_tbl Where SiteId = @SiteId";
                        dbCommand.Parameters.Clear();
                        dbCommand.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt).Value = siteId;
                        dbCommand.CommandText = deleteCommand;
                        dbCommand.ExecuteNonQuery();
                    }
                    using (SqlCommand dbCommand = dbConnection.CreateCommand())
                    {
                        dbCommand.Transaction = commandTransaction;
                        string insertCommand = "insert into SiteAlias_tbl ( SiteId, SiteNameAlias )  Values (@SiteId,@SiteNameAlias)";
                        dbCommand.CommandText = insertCommand;
                        foreach (string alias in aliasList)
                        {
                            // Parameters are cleared and re-added on each pass because the one
                            // command object is reused for every alias.
                            dbCommand.Parameters.Clear();
                            dbCommand.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt).Value = siteId;
                            dbCommand.Parameters.Add("@SiteNameAlias", System.Data.SqlDbType.NVarChar, 255).Value = alias;
                            dbCommand.ExecuteNonQuery();
                        }
                    }
                    commandTransaction.Commit();
                }
            }
        }

        public Dictionary<long, string> GetSite(long siteId)
        {
            Dictionary<long, string> site = new Dictionary<long, string>();
            using (SqlConnection dbConnection = new SqlConnection(_RequestInfo.ConnectionString))
            {
                SqlCommand dbCommand = dbConnection.CreateCommand();
                // siteId is a long, so the concatenated text can hold only digits and an optional
                // minus sign.
                string sqlCommand = "Select SiteId,  SiteName  from SiteView Where SiteId = " + siteId.ToString();
                dbCommand.CommandText = sqlCommand;
                dbCommand.Connection.Open();
                using (SqlDataReader dataReader = dbCommand.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        long ID = EkFunctions.ReadDbLongNumber(dataReader[0]);
                        string siteName = EkFunctions.ReadDbString(dataReader[1]);
                        // Dictionary.Add throws on a repeated key, so two SiteView rows with the
                        // same id would raise an ArgumentException; the caller uses only the
                        // count, which is 0 for an unknown site.
                        site.Add(ID, siteName);
                    }
                }
            }
            return site;
        }
        #endregion
    }
}
