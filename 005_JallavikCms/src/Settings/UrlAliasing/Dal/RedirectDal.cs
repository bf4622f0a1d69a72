/*
 * Stores and queries URL redirect mappings through stored procedures. Each mapping holds a source
 * URL, a target URL, an HTTP status code, a site and an enabled flag, and a paged list query is
 * built by RedirectCriteria. Rows from every query go through one mapper into RedirectData, and
 * GetColumnMap gives the criteria the same column names that mapper reads. Save handles both
 * inserts and updates, treating an Id of 0 as a new row. Most methods log and rethrow a
 * SqlException, but GetTarget only logs it and returns what it has read so far.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System.Data.SqlClient;
using System.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    public class RedirectDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {

        /// <summary>
        /// Table name passed to RedirectCriteria when it builds the list query.
        /// </summary>
        private const string Table_RedirectMappings = "UrlAliasRedirect";

        private const string Proc_GetRedirect = "cms_UrlAliasGetRedirect";
        private const string Proc_GetTarget = "cms_UrlAliasGetRedirectTarget";
        private const string Proc_DeleteRedirect = "cms_UrlAliasRemoveRedirect";
        private const string Proc_DeleteAll = "cms_UrlAliasRemoveRedirectAll";
        private const string Proc_SaveRedirect = "cms_UrlAliasSetRedirect";


        public RedirectDal(Jallavik.Cms.Common.EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        /// <summary>
        /// Inserts when redirect.Id is 0; otherwise it passes the existing id to the same
        /// procedure. On insert, the new id from p_RowAffectedId is written back onto the object
        /// passed in.
        /// </summary>
        public void Save(RedirectData redirect)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_SaveRedirect;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasRedirectId", redirect.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_SiteId", redirect.SiteId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlSourceNm", redirect.SourceURL, DbType.String, 255));

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlTargetNm", redirect.TargetURL, DbType.String, 255));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_HttpStatusCd", redirect.StatusCode, DbType.Int32, 4));
                        // The enabled flag is sent as a one-byte boolean.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_IsEnabled", redirect.Active, DbType.Boolean, 1));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("p_RowAffectedId", redirect.Id, DbType.Int64, 8));


                        connection.Open();
                        command.ExecuteNonQuery();
                        // The id is read back only for new rows, so an update keeps the caller's
                        // id. For example, saving a redirect with Id 0 leaves it holding the id
                        // the procedure reported, such as 42.
                        if (redirect.Id == 0)
                        {
                            redirect.Id = (long)command.Parameters["p_RowAffectedId"].Value;
                        }
                    }
                }
            }
            catch (SqlException e)
            {
                Jallavik.Cms.EkException.LogException(e);
                throw;
            }
        }

        /// <summary>
        /// Removes one redirect by its id.
        /// </summary>
        public void Delete(long Id)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteRedirect;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        // Unlike the other parameters in this class, this one is built directly,
                        // so its SQL type is inferred from the long value as bigint.
                        command.Parameters.Add(new SqlParameter("p_UrlAliasRedirectId", Id));


                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException e)
            {
                Jallavik.Cms.EkException.LogException(e);
                throw;
            }
        }

        /// <summary>
        /// Removes redirects through one procedure call that takes no site or id, so the procedure
        /// alone decides the scope.
        /// </summary>
        public void DeleteAll()
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteAll;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;


                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException e)
            {
                Jallavik.Cms.EkException.LogException(e);
                throw;
            }
        }

        /// <summary>
        /// Fetches one redirect by id. If no row matches, the result is an empty RedirectData
        /// rather than null; if several rows come back, the last one wins.
        /// </summary>
        public RedirectData GetItem(long Id)
        {
            RedirectData redirect = new RedirectData();

            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // No CommandTimeout is set here, so this command uses the SqlCommand
                        // default of 30 seconds rather than
                        // UrlAliasingConstants.SqlCommandTimeout.
                        command.CommandText = Proc_GetRedirect;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasRedirectId", Id, DbType.Int64, 8));


                        connection.Open();

                        using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                redirect = GetRedirectDataFromReader(reader);
                            }
                        }

                    }
                }
            }
            catch (SqlException e)
            {
                Jallavik.Cms.EkException.LogException(e);
                throw;
            }
            return redirect;
        }
        /// <summary>
        /// Resolves a source URL on a site to its redirect, returning null when no row matches.
        /// </summary>
        public RedirectData GetTarget(string url, long siteId)
        {
            RedirectData redirect = null;
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetTarget;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlSourceNm", url, DbType.String, 255));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_SiteId", siteId, DbType.Int64, 8));


                        connection.Open();

                        using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                redirect = GetRedirectDataFromReader(reader);
                            }
                        }

                    }
                }

            }
            catch (SqlException e)
            {
                // Unlike the other methods, the error is only logged and not rethrown, so a
                // database failure looks to the caller like a missing redirect.
                EkException.LogException(e);

            }
            return redirect;
        }

        /// <summary>
        /// Returns one page of redirects selected by the criteria and stores the total match count
        /// in criteria.PagingInfo.TotalRecords.
        /// </summary>
        public List<RedirectData> GetList(RedirectCriteria criteria)
        {

            List<RedirectData> list = new List<RedirectData>();
            Dictionary<RedirectProperty, string> columns = GetColumnMap();


            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        // PopulateCommand sets the command text and parameters from the criteria,
                        // using the column map to turn RedirectProperty values into column names
                        // of the UrlAliasRedirect table.
                        criteria.PopulateCommand(command, columns, Table_RedirectMappings);

                        connection.Open();
                        using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                list.Add(GetRedirectDataFromReader(reader));
                            }
                            // The query must return a second result set whose first row holds the
                            // total count as an int in its first column, because the page rows
                            // alone cannot give that total. For example, 57 matches shown 20 per
                            // page give 20 rows here and 57 in TotalRecords.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (SqlException e)
            {
                Jallavik.Cms.EkException.LogException(e);
                throw;
            }


            return list;
        }

        /// <summary>
        /// Builds a RedirectData from the current row. If a column read fails, the error is logged
        /// and the partly filled object is still returned.
        /// </summary>
        private RedirectData GetRedirectDataFromReader(SqlDataReader reader)
        {
            RedirectData redirect = new RedirectData();

            try
            {


                redirect.Id = EkFunctions.ReadDbLong(reader["UrlAliasRedirectId"]);

                redirect.Active = EkFunctions.ReadDbBool(reader["IsEnabled"]);

                redirect.SiteId = EkFunctions.ReadDbLong(reader["SiteId"]);

                // The stored number is cast to HttpStatusCode, so 301 becomes MovedPermanently and
                // 302 becomes Found. A number with no named member keeps its raw value.
                redirect.StatusCode = (System.Net.HttpStatusCode)EkFunctions.ReadDbWholeNumber(reader["HttpStatusCd"]);
                redirect.TargetURL = EkFunctions.ReadDbString(reader["UrlTargetNm"]);
                redirect.SourceURL = EkFunctions.ReadDbString(reader["UrlSourceNm"]);


            }
            catch (Exception exp)
            {
                Jallavik.Cms.EkException.LogException(exp);
            }

            return redirect;

        }

        /// <summary>
        /// These column names must match the ones read in GetRedirectDataFromReader, because the
        /// criteria use them to build the list query.
        /// </summary>
        private Dictionary<RedirectProperty, String> GetColumnMap()
        {
            return new Dictionary<RedirectProperty, String>() {
                {RedirectProperty.Id, "UrlAliasRedirectId" },
                {RedirectProperty.Active,"IsEnabled"  },
                {RedirectProperty.SourceURL,"UrlSourceNm" },
                {RedirectProperty.SiteId, "SiteId"},
                {RedirectProperty.TargetURL, "UrlTargetNm"},
                {RedirectProperty.StatusCode, "HttpStatusCd"}
            };
        }
    }
}
