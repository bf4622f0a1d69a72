/*
 * Stores and reads the link between an external customer Guid and a CMS user id in SQL Server.
 * SaveCustomerId calls the cms_SaveExactTarget stored procedure with the current request's user
 * id, and GetUserIdByCustomerId runs a parameterized select on exacttarget_tbl. Each call opens
 * and disposes its own connection from the request's connection string. Errors are logged and then
 * rethrown.
 */
using System;
using Jallavik.Cms.Common;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms.Core.Content.DataIO;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using Jallavik.Cms.CampaignManagement;

    internal class ExactTargetDAL : ContentDal, IExactTargetDAL
    {
        #region Constants
        private const string ExactTargetSaveProc = "cms_SaveExactTarget";
        private const string SqlQueryToGetUserId = "select User_Id from exacttarget_tbl where Customer_Id=@ExactTargetCustomerId";
        #endregion

        #region Constructor

        /// <summary>
        /// Useful EkRequestInformation object to access User and Site information.
        /// </summary>
        /// <param name="requestInformation">ExactTargetDAL object</param>
        public ExactTargetDAL(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }    

        #endregion Constructor

        #region Public Methods

        public void SaveCustomerId(ExactTargetData exactTargetData)
        {
            try
            {
                // With no positive user id on the request, nothing is written and the call returns
                // without error.
                if (RequestInformation.UserId > 0)
                {
                    using (var conn = new SqlConnection(RequestInformation.ConnectionString))
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = ExactTargetSaveProc;
                            cmd.CommandType = CommandType.StoredProcedure;
                            // The sizes 8 and 16 are the byte widths of Int64 and Guid.
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@UserId", RequestInformation.UserId, DbType.Int64, 8));
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@CustomerId", exactTargetData.CustomerId, DbType.Guid, 16));
                            
                            conn.Open();
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public long GetUserIdByCustomerId(Guid customerId)
        {
            // Stays 0 when no row matches, which callers read as no linked user.
            long userId = 0;
            try
            {
                using (var conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = SqlQueryToGetUserId;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@ExactTargetCustomerId", customerId, DbType.Guid, 16));
                        conn.Open();
                        var reader = cmd.ExecuteReader();
                        try
                        {
                            if (reader != null)
                            {
                                // If several rows match, the last row's User_Id wins.
                                while (reader.Read())
                                {
                                    // The column check keeps a result without User_Id from
                                    // throwing and leaves userId at 0.
                                    if (reader.HasColumn("User_Id"))
                                    {
                                        userId = EkFunctions.ReadDbLong(reader["User_Id"]);
                                    }
                                }
                            }
                        }
                        finally
                        {
                            // Closed in finally so the reader is released even when reading
                            // throws.
                            reader.Close();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // The bare throw keeps the original exception and stack for callers after logging.
                throw;
            }
            return userId;
        }
        #endregion
    }
}
