/*
 * Reads and writes notification agent records in SQL Server. Save and Delete call stored
 * procedures, while GetList has a criteria object build the query against the notification_agent
 * table using a property-to-column map. GetList turns each row into a NotificationAgentData
 * through GetAgentDataFromReader, then reads a second result set for the paging total. Each call
 * opens and disposes its own connection from the request's connection string, so no connection
 * state is kept between calls.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Framework;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using System.Data.SqlClient;
using System.Data;
using Jallavik.Cms.Widget;

namespace Jallavik.Cms.Notifications.DataIO
{
    /// <summary>
    /// Data Access Methods for NotificationAgent
    /// </summary>
    public class NotificationAgentDal : NotificationDal
    {
        /// <summary>
        /// The request information handed to the base class supplies the connection string that
        /// every method here reads.
        /// </summary>
        public NotificationAgentDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        private const string Proc_SaveNotificationAgent = "cms_SaveNotificationAgent";
        private const string Proc_DeleteNotificationAgent = "cms_DeleteNotificationAgent";
        private const string Table_NotificationAgent = "notification_agent";

        /// <summary>
        /// Save Notification Agent
        /// </summary>
        /// <param name="agentData">NotificationAgentData type to save</param>
        public long Save(NotificationAgentData agentData)
        {
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = Proc_SaveNotificationAgent;
                    cmd.CommandType = CommandType.StoredProcedure;
                    // agentId is an in/out parameter: the record's current Id is sent, and the
                    // procedure's value is read back after execution. The cast to long there needs
                    // the procedure to leave a non-null Int64 in it.
                    cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("agentId", agentData.Id, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("name", agentData.Name, DbType.String, 50));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("description", agentData.Description, DbType.String, 512));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("type", agentData.TypeName, DbType.String, 128));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("isEnabled", agentData.IsEnabled, DbType.Boolean, 2));
                    conn.Open();
                    cmd.ExecuteNonQuery();
                    // Writing the id back onto agentData means a caller passing a new record sees
                    // its stored id on the same object, as well as in the return value.
                    agentData.Id = (long)cmd.Parameters["agentId"].Value;
                }
            }
            return agentData.Id;
        }

        /// <summary>
        /// Delete Notification Agent
        /// </summary>
        /// <param name="id">specifies id to del</param>
        public void Delete(long id)
        {
            // Only SqlException is logged here, then rethrown with a bare throw, which keeps the
            // original stack trace; other exceptions pass up without logging.
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = Proc_DeleteNotificationAgent;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("agentId", id, DbType.Int64, 8));
                        conn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of NotificationAgents filtered by the specified criteria.
        /// </summary>
        /// <param name="criteria">Contains parameters that determine which notifications agents to get.</param>
        /// <returns>A list of NotificationAgentData objects.</returns>
        public List<NotificationAgentData> GetList(Criteria<NotificationAgentProperty> criteria)
        {
            List<NotificationAgentData> resultList = new List<NotificationAgentData>();
            // The map is rebuilt on each call and handed to the criteria, which uses it to turn
            // NotificationAgentProperty-based conditions into column names.
            Dictionary<NotificationAgentProperty, string> columnMap = GetColumnMap();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // PopulateCommand fills in the command text and parameters. The code below
                        // relies on that command returning two result sets: first the matching
                        // rows, then a row whose first column is the total record count.
                        criteria.PopulateCommand(cmd, columnMap, Table_NotificationAgent);
                        conn.Open();
                        // CloseConnection makes disposing the reader close the connection as well.
                        using (System.Data.Common.DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                resultList.Add(GetAgentDataFromReader(reader));
                            }
                            // Moves past the data rows to the count result set. The total goes
                            // onto the criteria's PagingInfo for the caller, while resultList
                            // holds only the rows the query returned.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one from PopulateCommand, is logged and then rethrown
                // unchanged.
                EkException.LogException(ex);
                throw;
            }
            return resultList;
        }

        /// <summary>
        /// Column names must match those in GetColumnMap. A null Name, Description or Type becomes
        /// an empty string, because DBNull.ToString returns an empty string.
        /// </summary>
        private NotificationAgentData GetAgentDataFromReader(System.Data.Common.DbDataReader reader)
        {
            return new NotificationAgentData()
            {
                Id = EkFunctions.ReadDbLong(reader["AgentId"]),
                Name = reader["Name"].ToString(),
                Description = reader["Description"].ToString(),
                IsEnabled = EkFunctions.ReadDbBool(reader["IsEnabled"]),
                TypeName = reader["Type"].ToString(),
            };
        }

        /// <summary>
        /// Keys are the properties a criteria may filter on; each maps to the column of the same
        /// name in notification_agent.
        /// </summary>
        private Dictionary<NotificationAgentProperty, string> GetColumnMap()
        {
            Dictionary<NotificationAgentProperty, string> returnValue = new Dictionary<NotificationAgentProperty, string>();
            returnValue.Add(NotificationAgentProperty.AgentId, "AgentId");
            returnValue.Add(NotificationAgentProperty.Name, "Name");
            returnValue.Add(NotificationAgentProperty.Description, "Description");
            returnValue.Add(NotificationAgentProperty.Type, "Type");
            returnValue.Add(NotificationAgentProperty.IsEnabled, "IsEnabled");
            return returnValue;
        }
    }
}
