/*
 * Stores hit and conversion counters for page variants in the multivariate_report table. Rows are
 * keyed by a row id, a page id and a combination guid kept as text. Each data method opens its own
 * connection and command, runs one parameterized command and disposes both, so the methods share
 * no state. Create takes its id from a stored procedure in the same batch as the insert.
 * IncrementHits, IncrementConversions and AddHits then raise the counters inside the database,
 * adding to the stored value rather than overwriting it. IsMultivariateAdmin checks the current
 * user's rights rather than the table.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using Jallavik.Cms.DataIO.LicenseManager;

namespace Jallavik.Cms.Widget.Multivariate
{
    /// <summary>
    /// Represents the data model that manages Multivariate report data.
    /// </summary>
    public class SqlMultivariateReportModel : BaseDataModel, IMultivariateReportModel
    {
        #region declarations

        private const string _table = "multivariate_report";

        #endregion

        #region methods

        /// <summary>
        /// creates multivariate report data.
        /// </summary>
        /// <param name="pageId">page id.</param>
        /// <param name="variantGuid">variant guid.</param>
        /// <param name="hits">number of hits for the page.</param>
        /// <param name="conversions">number of conversions for the page.</param>
        /// <returns>Multivariate Report Data.</returns>
        public MultivariateReportData Create(long pageId, Guid variantGuid, int hits, int conversions)
        {
            MultivariateReportData data = null;
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // The procedure writes the next id for this table into @rowid, and the INSERT
                    // in the same batch uses it, so the new row's id comes back without a second
                    // query.
                    cmd.CommandText = "EXEC cms_getnexttableid 'multivariate_report', @newvalue = @rowid output;";
                    cmd.CommandText += "INSERT INTO multivariate_report (id, page_id, combination_guid, hits, conversions) VALUES (@rowid,@page_id,@combination_guid,@hits,@conversions);";
                    cmd.Parameters.Add("@page_id", SqlDbType.BigInt).Value = pageId;
                    // The guid is stored as its default 36-character text of hex groups split by
                    // hyphens, which fits in 50 characters. Every lookup below converts the guid
                    // the same way, so the text comparison matches.
                    cmd.Parameters.Add("@combination_guid", SqlDbType.NVarChar, 50).Value = variantGuid.ToString();
                    cmd.Parameters.Add("@hits", SqlDbType.Int).Value = hits;
                    cmd.Parameters.Add("@conversions", SqlDbType.Int).Value = conversions;
                    cmd.Parameters.Add("@rowid", SqlDbType.BigInt).Direction = ParameterDirection.Output;
                    cmd.ExecuteNonQuery();

                    // Built from the arguments and the new id. The INSERT does not write disabled,
                    // and this object's Disabled is left unassigned.
                    data = new MultivariateReportData();
                    data.ID = (long)cmd.Parameters["@rowid"].Value;
                    data.CombinationGuid = variantGuid;
                    data.PageID = pageId;
                    data.Hits = hits;
                    data.Conversions = conversions;
                }
            }

            return data;
        }

        /// <summary>
        /// updates multivariate report data.
        /// </summary>
        /// <param name="id">id.</param>
        /// <param name="pageId">page id.</param>
        /// <param name="variantGuid">variant guid.</param>
        /// <param name="hits">number of hits for the page.</param>
        /// <param name="conversions">number of conversions for the page.</param>
        /// <param name="disabled">whether the report is disabled.</param>
        /// <returns>Multivariate Report Data.</returns>
        public MultivariateReportData Update(long id, long pageId, Guid variantGuid, int hits, int conversions, bool disabled)
        {
            MultivariateReportData data = null;
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Overwrites every column, including the counters, so a caller must pass the
                    // current hits and conversions to keep them. AddHits and the Increment methods
                    // add to the counts instead.
                    cmd.CommandText = "UPDATE multivariate_report SET page_id = @page_id, combination_guid = @combination_guid, hits = @hits, conversions = @conversions, disabled = @disabled WHERE id = @id;";
                    cmd.Parameters.Add("@page_id", SqlDbType.BigInt).Value = pageId;
                    cmd.Parameters.Add("@combination_guid", SqlDbType.NVarChar, 50).Value = variantGuid.ToString();
                    cmd.Parameters.Add("@hits", SqlDbType.Int).Value = hits;
                    cmd.Parameters.Add("@conversions", SqlDbType.Int).Value = conversions;
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.Parameters.Add("@disabled", SqlDbType.Bit).Value = disabled;
                    cmd.ExecuteNonQuery();

                    // Built from the arguments rather than re-read, so it is returned even when no
                    // row has this id.
                    data = new MultivariateReportData();
                    data.ID = id;
                    data.CombinationGuid = variantGuid;
                    data.PageID = pageId;
                    data.Hits = hits;
                    data.Conversions = conversions;
                    data.Disabled = disabled;
                }
            }

            return data;
        }

        /// <summary>
        /// Gets multivariate report data by id.
        /// </summary>
        /// <param name="id">data id.</param>
        /// <returns>Multivariate Report Data.</returns>
        public MultivariateReportData FindByID(long id)
        {
            // Stays null when no row has this id.
            MultivariateReportData data = null;

            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT page_id, combination_guid, hits, conversions, disabled FROM multivariate_report WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.CommandType = CommandType.Text;
                    // The query ends with a timeout error if it runs longer than 20 seconds.
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();

                    try
                    {
                        if (reader.Read())
                        {
                            data = new MultivariateReportData();
                            data.ID = id;
                            data.PageID = reader.GetInt64(reader.GetOrdinal("page_id"));
                            // The stored text is parsed back into a Guid; text that is not a valid
                            // guid makes the constructor throw FormatException.
                            data.CombinationGuid = new Guid(reader.GetString(reader.GetOrdinal("combination_guid")));
                            data.Hits = reader.GetInt32(reader.GetOrdinal("hits"));
                            data.Conversions = reader.GetInt32(reader.GetOrdinal("conversions"));
                            // GetBoolean reads the bit column. A NULL here throws, as NULLs do in
                            // the other typed reads.
                            data.Disabled = reader.GetBoolean(reader.GetOrdinal("disabled"));
                            reader.Close();
                        }
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }
            return data;
        }

        /// <summary>
        /// Gets all multivariate reports by page id.
        /// </summary>
        /// <param name="pageId">The page id.</param>
        /// <returns>A collection of multivariate report data objects.</returns>
        public List<MultivariateReportData> FindByPageID(long pageId)
        {
            // Starts empty, so a page with no reports yields an empty list, not null.
            List<MultivariateReportData> data = new List<MultivariateReportData>();

            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT id, combination_guid, hits, conversions, disabled FROM multivariate_report WHERE page_id = @page_id;";
                    cmd.Parameters.Add("@page_id", SqlDbType.BigInt).Value = pageId;
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();

                    try
                    {
                        while (reader.Read())
                        {
                            MultivariateReportData row = new MultivariateReportData();
                            row.ID = reader.GetInt64(reader.GetOrdinal("id"));
                            // Filled from the argument, since page_id is not selected.
                            row.PageID = pageId;
                            row.CombinationGuid = new Guid(reader.GetString(reader.GetOrdinal("combination_guid")));
                            row.Hits = reader.GetInt32(reader.GetOrdinal("hits"));
                            row.Conversions = reader.GetInt32(reader.GetOrdinal("conversions"));
                            row.Disabled = reader.GetBoolean(reader.GetOrdinal("disabled"));
                            data.Add(row);
                        }
                        reader.Close();
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }

            return data;
        }

        /// <summary>
        /// Gets a report by guid.
        /// </summary>
        /// <param name="combinationGuid">combination guid.</param>
        /// <returns>Multivariate report data.</returns>
        public MultivariateReportData FindByCombinationGuid(Guid combinationGuid)
        {
            MultivariateReportData data = null;

            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // If several rows share the guid, only the first one returned is used.
                    cmd.CommandText = "SELECT id, page_id, hits, conversions, disabled FROM multivariate_report WHERE combination_guid = @combination_guid;";
                    // Converted with the same ToString format used when rows are written, so the
                    // text comparison can match.
                    cmd.Parameters.Add("@combination_guid", SqlDbType.NVarChar, 50).Value = combinationGuid.ToString();
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();

                    try
                    {
                        if (reader.Read())
                        {
                            data = new MultivariateReportData();
                            data.ID = reader.GetInt64(reader.GetOrdinal("id"));
                            data.PageID = reader.GetInt64(reader.GetOrdinal("page_id"));
                            data.CombinationGuid = combinationGuid;
                            data.Hits = reader.GetInt32(reader.GetOrdinal("hits"));
                            data.Conversions = reader.GetInt32(reader.GetOrdinal("conversions"));
                            data.Disabled = reader.GetBoolean(reader.GetOrdinal("disabled"));
                            reader.Close();
                        }
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }
            return data;
        }

        /// <summary>
        /// GetAll
        /// </summary>
        /// <returns>The list of all MultivariateReports</returns>
        public List<MultivariateReportData> FindAll()
        {
            // Reads the whole table with no filter, so the result grows with every report stored.
            List<MultivariateReportData> data = new List<MultivariateReportData>();

            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    cmd.CommandText = "SELECT id, page_id, combination_guid, hits, conversions, disabled FROM multivariate_report;";
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = 20;
                    SqlDataReader reader = cmd.ExecuteReader();

                    try
                    {
                        while (reader.Read())
                        {
                            MultivariateReportData row = new MultivariateReportData();
                            row.ID = reader.GetInt64(reader.GetOrdinal("id"));
                            row.PageID = reader.GetInt64(reader.GetOrdinal("page_id"));
                            row.CombinationGuid = new Guid(reader.GetString(reader.GetOrdinal("combination_guid")));
                            row.Hits = reader.GetInt32(reader.GetOrdinal("hits"));
                            row.Conversions = reader.GetInt32(reader.GetOrdinal("conversions"));
                            row.Disabled = reader.GetBoolean(reader.GetOrdinal("disabled"));
                            data.Add(row);
                        }
                        reader.Close();
                    }
                    finally
                    {
                        reader.Close();
                    }
                }
            }

            return data;
        }

        /// <summary>
        /// Increment the page "hits" value.
        /// </summary>
        /// <param name="pageId">page id.</param>
        /// <param name="variantGuid">variant guid.</param>
        public void IncrementHits(long pageId, Guid variantGuid)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // The increment happens in the database in one statement, so each concurrent
                    // call adds one instead of overwriting another's value. Rows are matched by
                    // combination guid only, and every row with that guid is incremented.
                    cmd.CommandText = "UPDATE multivariate_report SET hits = hits + 1 WHERE combination_guid = @combination_guid;";
                    cmd.Parameters.Add("@combination_guid", SqlDbType.NVarChar, 50).Value = variantGuid.ToString();
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Increases the page "conversions" value
        /// </summary>
        /// <param name="pageId">page id.</param>
        /// <param name="variantGuid">variant guid.</param>
        public void IncrementConversions(long pageId, Guid variantGuid)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // The same single-statement increment as IncrementHits, applied to the
                    // conversions column.
                    cmd.CommandText = "UPDATE multivariate_report SET conversions = conversions + 1 WHERE combination_guid = @combination_guid;";
                    cmd.Parameters.Add("@combination_guid", SqlDbType.NVarChar, 50).Value = variantGuid.ToString();
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Adds the specified number of hits and conversions to the page report.
        /// </summary>
        /// <param name="pageId">page id.</param>
        /// <param name="variantGuid">variant guid.</param>
        /// <param name="hits">hits.</param>
        /// <param name="conversions">conversions.</param>
        public void AddHits(long pageId, Guid variantGuid, int hits, int conversions)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Adds rather than replaces: a row with hits 10 and conversions 2 becomes 15
                    // and 3 after AddHits with 5 and 1. Negative arguments lower the counts, and a
                    // guid with no row changes nothing.
                    cmd.CommandText = "UPDATE multivariate_report SET hits = hits + @hits, conversions = conversions + @conversions WHERE combination_guid = @combination_guid;";
                    cmd.Parameters.Add("@hits", SqlDbType.Int).Value = hits;
                    cmd.Parameters.Add("@conversions", SqlDbType.Int).Value = conversions;
                    cmd.Parameters.Add("@combination_guid", SqlDbType.NVarChar, 50).Value = variantGuid.ToString();
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Deletes an entry by id.
        /// </summary>
        /// <param name="id">id</param>
        public void Remove(long id)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Deletes the rows with this id; an id with no row is not an error.
                    cmd.CommandText = "DELETE FROM multivariate_report WHERE id = @id;";
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Deletes all entries defined by a given page id.
        /// </summary>
        /// <param name="pageId">page id.</param>
        public void RemoveByPageID(long pageId)
        {
            using (CreateConnection())
            {
                using (SqlCommand cmd = CreateDbCommand())
                {
                    // Removes every report for the page, whatever its combination guid.
                    cmd.CommandText = "DELETE FROM multivariate_report WHERE page_id = @page_id;";
                    cmd.Parameters.Add("@page_id", SqlDbType.BigInt).Value = pageId;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Determines if the user has sufficient permissions to run multivariate tests.
        /// </summary>
        /// <returns>Returns true if user is allowed; Otherwise false.</returns>
        public Boolean IsMultivariateAdmin()
        {
            // Built from the current request's information so that this user's rights can be
            // queried.
            Jallavik.Cms.User.EkUser user = new Jallavik.Cms.User.EkUser(RequestInformation);
            // True for an administrator; otherwise true only if the user belongs to the
            // multivariate testing role. Because || short-circuits, the role lookup runs only for
            // users who are not administrators.
            return (user.IsUserIdAdmin(RequestInformation.UserId) || user.IsARoleMember((long)Common.EkEnumeration.CmsRoleIds.MultivariateTesting, RequestInformation.UserId, false));
        }

        #endregion
    }
}
