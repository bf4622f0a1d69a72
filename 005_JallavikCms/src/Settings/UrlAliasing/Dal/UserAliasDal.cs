/*
 * Runs the stored procedures that build URL aliases for one user or for one alias configuration.
 * Each method opens its own connection, applies UrlAliasingConstants.SqlCommandTimeout and
 * executes the procedure without reading a result. A SqlException is logged through
 * EkException.LogException and then rethrown unchanged, while other exceptions pass through
 * without logging.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    internal class UserAliasDal : BaseBusinessDal
    {
        /// <summary>
        /// Procedure for an alias configuration; the user procedure on the next line serves both
        /// user methods.
        /// </summary>
        private const string Proc_GenerateAliasesForConfig = "cms_UrlAliasMapUser";
        private const string Proc_GenerateAliasesForUser = "cms_UrlAliasAddUser";

        /// <summary>
        /// These supply the starting values of the P_ReturnCd and P_NewId output parameters. No
        /// method in this class assigns them, so the procedure's output values are not copied back
        /// into them.
        /// </summary>
        private int returnCode;
        private long newRowId;
      
        public UserAliasDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
      
        /// <summary>
        /// Runs cms_UrlAliasAddUser with the Int64 user key as input, along with the P_ReturnCd and
        /// P_NewId output parameters.
        /// </summary>
        public void GenerateAliasesForUser(long userId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText          = UserAliasDal.Proc_GenerateAliasesForUser;
                        command.CommandType          = CommandType.StoredProcedure;
                        command.CommandTimeout       = UrlAliasingConstants.SqlCommandTimeout;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasUserId", userId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("P_ReturnCd", returnCode, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("P_NewId", newRowId, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException exception)
            {
                // Only SqlException is logged here, and the bare throw keeps the original stack
                // trace for the caller.
                EkException.LogException(exception);

                throw;
            }
        }
        
        /// <summary>
        /// Calls the same procedure with the same three parameters as GenerateAliasesForUser, so
        /// both methods send the database the same request.
        /// </summary>
        public void UpdateAliasesForUser(long userId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = UserAliasDal.Proc_GenerateAliasesForUser;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasUserId", userId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("P_ReturnCd", returnCode, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("P_NewId", newRowId, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException exception)
            {
                EkException.LogException(exception);

                throw;
            }
        }

        /// <summary>
        /// Runs cms_UrlAliasMapUser with only the Int64 p_AliasConfigId input; unlike the user
        /// methods, it declares no output parameters.
        /// </summary>
        public void GenerateAliasesForConfiguration(long configId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = UserAliasDal.Proc_GenerateAliasesForConfig;
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("p_AliasConfigId", configId, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException exception)
            {
                EkException.LogException(exception);

                throw;
            }
        }
    }
}
