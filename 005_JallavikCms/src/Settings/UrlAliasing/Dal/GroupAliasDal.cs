/*
 * Triggers alias generation in the database for an alias group or an alias configuration, by
 * calling stored procedures that take only an id. Each call opens its own connection from the
 * request information, and any SqlException is logged and rethrown. The two group methods send
 * identical commands, and no method reads a result back from the database.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    internal class GroupAliasDal : BaseBusinessDal
    {
        private const string Proc_GenerateAliasesForConfig = "cms_UrlAliasMapGroup";
        private const string Proc_GenerateAliasesForGroup = "cms_UrlAliasAddGroup";

        /// <summary>
        /// These are the initial values for the output parameters below. Whatever the procedure
        /// writes back stays in the command's parameters and is not copied into these fields.
        /// </summary>
        int returnCode=0;
        long newRowId =0;

        public GroupAliasDal(EkRequestInformation requestInformation)
        : base(requestInformation)
        {
        }
        /// <summary>
        /// Asks cms_UrlAliasAddGroup to build aliases for the group. The return code and new id the
        /// procedure produces are not inspected, so only a SqlException signals a failure to the
        /// caller.
        /// </summary>
        public void GenerateAliasesForGroup(long groupId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GenerateAliasesForGroup;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasGroupId", groupId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("P_ReturnCd", returnCode, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("P_NewId", newRowId, DbType.Int64, 8));
                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException e)
            {
                // Logs the error through the fully qualified EkException, then rethrows it with
                // its original stack trace.
                Jallavik.Cms.EkException.LogException(e);
                throw;
            }

        }
        /// <summary>
        /// Sends the same procedure with the same parameters as GenerateAliasesForGroup, so at this
        /// layer updating a group's aliases is the same operation as generating them.
        /// </summary>
        public void UpdateAliasesForGroup(long groupId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GenerateAliasesForGroup;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasGroupId", groupId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("P_ReturnCd", returnCode, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("P_NewId", newRowId, DbType.Int64, 8));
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
        /// Builds aliases for one alias configuration through cms_UrlAliasMapGroup, passing only
        /// the configuration id.
        /// </summary>
        public void GenerateAliasesForConfiguration(long configId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GenerateAliasesForConfig;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_AliasConfigId", configId, DbType.Int64, 8));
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
    }
}
