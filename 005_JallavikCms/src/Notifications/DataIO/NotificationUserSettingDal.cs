/*
 * Stores and loads each user's settings for a notification agent in SQL Server. Save serializes
 * the agent settings to XML through the base class before calling the save procedure. The list
 * query turns each row's XML back into a settings object of the agent's own type, looked up by the
 * AgentName column. Listing follows the criteria pattern: the criteria object builds SQL against a
 * view through a property-to-column map, and a second result set gives the total count.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Notifications;

namespace Jallavik.Cms.Notifications.DataIO
{
    public class NotificationUserSettingDal : NotificationDal
    {
        private const string Proc_SaveNotificationUserSetting = "cms_SaveNotificationUserSetting";
        private const string Proc_DeleteNotificationUserSetting = "cms_DeleteNotificationUserSetting";

        private const string Table_NotificationUserSetting = "notification_user_settings";
        private const string View_NotificationUserSetting = "cms_notificationUserSettingsView";

        public NotificationUserSettingDal(Common.EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Inserts or updates a user's agent setting and returns its id, which is also stored back
        /// into userSettingData.Id. AgentSettings must be non-null because serialization reads its
        /// runtime type.
        /// </summary>
        public long Save(UserNotificationSettingData userSettingData)
        {
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {

                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = Proc_SaveNotificationUserSetting;
                    command.CommandType = CommandType.StoredProcedure;
                    // userSettingId is in-out, so a new record receives its database id through
                    // it.
                    command.Parameters.Add(SqlDbParameter.SqlInOutParameter("userSettingId", userSettingData.Id, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("userId", userSettingData.UserId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("agentId", userSettingData.AgentId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("verificationCode", userSettingData.VerificationCode, DbType.String, 50));
                    // The settings are serialized to XML and sent with a size of at least 1024,
                    // grown to the length of the XML so the whole document fits the parameter.
                    string settingsXml = this.SerializeAgentSettings(userSettingData.AgentSettings);
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("settings", settingsXml, DbType.String, Math.Max(1024, settingsXml == null ? 0 : settingsXml.Length)));

                    connection.Open();
                    command.ExecuteNonQuery();

                    // Unboxing needs a bigint output value; a DBNull output would throw
                    // InvalidCastException.
                    userSettingData.Id = (long)command.Parameters["userSettingId"].Value;
                }
            }

            return userSettingData.Id;
        }

        /// <summary>
        /// Deletes one user setting by id; SQL errors are logged and then rethrown.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {

                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteNotificationUserSetting;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userSettingId", id, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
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
        /// Returns one page of user settings that match the criteria and stores the total count in
        /// criteria.PagingInfo.TotalRecords.
        /// </summary>
        public List<UserNotificationSettingData> GetList(Common.Criteria<UserNotificationSettingProperty> criteria)
        {
            List<UserNotificationSettingData> results = new List<UserNotificationSettingData>();
            Dictionary<UserNotificationSettingProperty, string> columnMap = GetColumnMap();
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        criteria.PopulateCommand(command, columnMap, View_NotificationUserSetting);
                        connection.Open();

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                results.Add(GetSettingFromReader(reader));
                            }

                            // The count row follows the data rows in a second result set and can
                            // be read only once all rows are consumed.
                            reader.NextResult();
                            reader.Read();

                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return results;
        }

        /// <summary>
        /// Settings XML is parsed for the agent named on the row. An unknown agent leaves
        /// AgentSettings null, and errors rethrown from deserialization reach GetList, which logs
        /// and rethrows them.
        /// </summary>
        private UserNotificationSettingData GetSettingFromReader(DbDataReader reader)
        {
            UserNotificationSettingData setting = new UserNotificationSettingData();
            setting.Id = Common.EkFunctions.ReadDbLong(reader["UserSettingId"]);
            setting.UserId = Common.EkFunctions.ReadDbLong(reader["UserId"]);
            setting.AgentId = Common.EkFunctions.ReadDbLong(reader["AgentId"]);
            setting.IsEnabled = Common.EkFunctions.ReadDbBool(reader["IsEnabled"]);
            setting.VerificationCode = reader["VerificationCode"].ToString();
            setting.AgentSettings = this.DeserializeAgentSettings(reader["Settings"].ToString(), reader["AgentName"].ToString());

            return setting;
        }

        /// <summary>
        /// Maps criteria properties to view columns; Type stands for the agent type here but is not
        /// read by GetSettingFromReader.
        /// </summary>
        private Dictionary<UserNotificationSettingProperty, string> GetColumnMap()
        {
            Dictionary<UserNotificationSettingProperty, string> columnMap = new Dictionary<UserNotificationSettingProperty, string>();
            columnMap.Add(UserNotificationSettingProperty.Id, "UserSettingId");
            columnMap.Add(UserNotificationSettingProperty.UserId, "UserId");
            columnMap.Add(UserNotificationSettingProperty.AgentId, "AgentId");
            columnMap.Add(UserNotificationSettingProperty.VerificationCode, "VerificationCode");
            columnMap.Add(UserNotificationSettingProperty.IsEnabled, "IsEnabled");
            columnMap.Add(UserNotificationSettingProperty.AgentSettings, "Settings");
            columnMap.Add(UserNotificationSettingProperty.AgentType, "Type");
            columnMap.Add(UserNotificationSettingProperty.AgentName, "AgentName");

            return columnMap;
        }
    }
}
