/*
 * Reads and writes notification preferences, default preferences and per-user publish preferences
 * in SQL Server, and lists the users who should receive a given notification. Each method opens
 * its own connection, runs one stored procedure, view query or scalar function, and disposes
 * everything before returning. The list methods let a criteria object build the query against a
 * view through a property-to-column map. They then read the page rows plus a second result set
 * carrying the total count. Recipient rows are rebuilt into user details plus agent settings,
 * which are parsed by the base class's XML deserialization.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.Notifications.Provider;

namespace Jallavik.Cms.Notifications.DataIO
{
    public class NotificationPreferenceDal : NotificationDal
    {
        /// <summary>
        /// These stored procedures and views are called by name, so each string must match the
        /// database object exactly.
        /// </summary>
        private const string Proc_SaveNotificationPreference        = "cms_SaveNotificationPreference";
        private const string Proc_SaveNotificationPreferenceDefault = "cms_SaveNotificationPreferenceDefault";
        private const string Proc_DeleteNotificationPreference = "cms_DeleteNotificationPreference";
        private const string Proc_DeleteDefaultNotificationPreference = "cms_DeleteDefaultNotificationPreference";
        private const string Proc_GetUserForNotification = "cms_GetNotificationUsers";
        private const string Proc_ApplyGroupNotificationDefaults = "cms_ApplyDefaultNotificationPreferencesToGroups";

        /// <summary>
        /// Views queried through the criteria object; the preference views must expose every column
        /// that GetColumnMap and GetPreferenceFromReader name.
        /// </summary>
        private const string View_UserNotifications = "cms_NotificationUserView";
        private const string View_UserPreferences = "cms_NotificationPreferenceView";
        private const string View_UserDefaultPreferences = "cms_DefaultNotificationPreferenceView";

        public NotificationPreferenceDal(Common.EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Inserts or updates a preference and returns its id, which is also written back into
        /// preferenceData.Id.
        /// </summary>
        public long Save(NotificationPreferenceData preferenceData)
        {
            string sproc = Proc_SaveNotificationPreference;
            // A -1 in either UserId or ActionSourceId marks a default preference and routes it to
            // a separate procedure; for example, UserId = -1 with ActionSourceId = 5 still uses
            // the default procedure.
            if (preferenceData.UserId == -1 || preferenceData.ActionSourceId == -1)
            {
                sproc = Proc_SaveNotificationPreferenceDefault;
            }
            
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {

                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = sproc;
                    command.CommandType = CommandType.StoredProcedure;
                    // preferenceId is in-out: the current Id goes in and the stored id comes back,
                    // which is how a new record learns its id.
                    command.Parameters.Add(SqlDbParameter.SqlInOutParameter("preferenceId", preferenceData.Id, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("userId", preferenceData.UserId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("activityTypeId", preferenceData.ActivityTypeId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", preferenceData.ObjectId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("agentId", preferenceData.AgentId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("actionSourceId", preferenceData.ActionSourceId, DbType.Int64, 8));

                    connection.Open();
                    command.ExecuteNonQuery();

                    // Unboxing to long needs a bigint output value; a DBNull output would throw
                    // InvalidCastException.
                    preferenceData.Id = (long)command.Parameters["preferenceId"].Value;
                }
            }
            return preferenceData.Id;
        }

        /// <summary>
        /// Deletes one user preference by id; SQL errors are logged and then rethrown unchanged.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {

                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteNotificationPreference;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("preferenceId", id, DbType.Int64, 8));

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
        /// Same shape as Delete but calls the default-preference delete procedure, so ids from the
        /// default list belong here.
        /// </summary>
        public void DeleteDefaultPreference(long id)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {

                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteDefaultNotificationPreference;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("preferenceId", id, DbType.Int64, 8));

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
        /// Asks the database to apply default notification preferences to groups, passing only the
        /// user id; what gets copied is decided by the procedure.
        /// </summary>
        public void ApplyDefaultToAllUserGroups(long userId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {

                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_ApplyGroupNotificationDefaults;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userId", userId, DbType.Int64, 8));
                      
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
        /// Returns one page of user preferences that match the criteria and records the total match
        /// count in criteria.PagingInfo.
        /// </summary>
        public List<NotificationPreferenceData> GetList(Common.Criteria<NotificationPreferenceProperty> criteria)
        {
            List<NotificationPreferenceData> results = new List<NotificationPreferenceData>();
            Dictionary<NotificationPreferenceProperty, string> columnMap = GetColumnMap();
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // PopulateCommand writes the SQL against the view and uses the column map
                        // to translate criteria properties into view column names.
                        criteria.PopulateCommand(command, columnMap, View_UserPreferences);
                        connection.Open();

                        // CloseConnection makes disposing the reader also close the connection.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                results.Add(GetPreferenceFromReader(reader));
                            }

                            // The total count arrives as a second result set, after all page rows,
                            // because the reader only moves forward.
                            reader.NextResult();
                            reader.Read();

                            // Reading column 0 needs the count row to be present.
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
        /// Same flow as GetList but against the default-preference view, so results are defaults
        /// rather than per-user preferences.
        /// </summary>
        public List<NotificationPreferenceData> GetDefaultPreferenceList(Common.Criteria<NotificationPreferenceProperty> criteria)
        {
            List<NotificationPreferenceData> results = new List<NotificationPreferenceData>();
            Dictionary<NotificationPreferenceProperty, string> columnMap = GetColumnMap();
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        criteria.PopulateCommand(command, columnMap, View_UserDefaultPreferences);
                        connection.Open();

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                results.Add(GetPreferenceFromReader(reader));
                            }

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
        /// Pages through the users who should be notified for the given object, activity type,
        /// acting user and action source, and writes the total into paging.TotalRecords.
        /// </summary>
        public List<UserNotificationData> GetUserListForNotification(long objectId, long activityTypeId, long actionUserId, long actionSourceId, PagingInfo paging)
        {

            List<UserNotificationData> results = new List<UserNotificationData>();
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_GetUserForNotification;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("activityTypeId", activityTypeId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", objectId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("actionUserId", actionUserId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("actionSourceId", actionSourceId, DbType.Int64, 8));
                        // Page size and current page are passed to the procedure exactly as the
                        // caller's PagingInfo holds them.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("pageSize", paging.RecordsPerPage, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("pageIndex", paging.CurrentPage, DbType.Int32, 4));
                        // totalRecords is output only; the 0 passed in is just an initial value.
                        command.Parameters.Add(SqlDbParameter.SqlOutParameter("totalRecords", 0, DbType.Int32, 4));

                        connection.Open();

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                results.Add(GetNotificationUserDataFromReader(reader));
                            }
                        }

                        // SqlCommand fills output parameters only after its reader is closed, so
                        // this check must follow the reader's using block; a DBNull leaves
                        // TotalRecords unchanged.
                        if (command.Parameters["totalRecords"].Value != DBNull.Value)
                        {
                            paging.TotalRecords = (int)command.Parameters["totalRecords"].Value;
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
        /// Maps the six stored preference columns onto a preference object; a missing column throws
        /// from the reader indexer.
        /// </summary>
        private NotificationPreferenceData GetPreferenceFromReader(DbDataReader reader)
        {
            NotificationPreferenceData preference;
            preference = new NotificationPreferenceData
            {
                Id = Common.EkFunctions.ReadDbLong(reader["PreferenceId"]),
                UserId = Common.EkFunctions.ReadDbLong(reader["UserId"]),
                ActivityTypeId = Common.EkFunctions.ReadDbLong(reader["ActivityTypeId"]),
                ObjectId = Common.EkFunctions.ReadDbLong(reader["ObjectId"]),
                AgentId = Common.EkFunctions.ReadDbLong(reader["AgentId"]),
                ActionSourceId = Common.EkFunctions.ReadDbLong(reader["ActionSourceId"]),
            };
            return preference;
        }

        /// <summary>
        /// Builds one recipient from a row that carries the agent name, the user columns and the
        /// settings XML.
        /// </summary>
        private UserNotificationData GetNotificationUserDataFromReader(DbDataReader reader)
        {
            UserNotificationData user = new UserNotificationData();
            user.AgentName = reader["AgentName"].ToString();
            user.User = this.GetUserFromReader(reader);
            // A failure here is logged and swallowed so one bad row does not stop the whole list,
            // and AgentSettings stays unset. DeserializeAgentSettings already absorbs unparseable
            // XML, so this mainly catches errors it rethrows from the agent lookup.
            try
            {
                user.AgentSettings = this.DeserializeAgentSettings(reader["settings"].ToString(), user.AgentName);
            }
            catch (Exception ex)
            {
                EkException.LogException("GetNotificationUserDataFromReader method fail on DeserializeAgentSettings - " + ex.Message);
            }

            return user;
        }

        /// <summary>
        /// A new dictionary is built on each call and handed to PopulateCommand. It also lists
        /// ObjectType, ActionType and ActionScope, which GetPreferenceFromReader never reads back.
        /// </summary>
        private Dictionary<NotificationPreferenceProperty, string> GetColumnMap()
        {
            Dictionary<NotificationPreferenceProperty, string> columnMap = new Dictionary<NotificationPreferenceProperty, string>();
            columnMap.Add(NotificationPreferenceProperty.Id, "PreferenceId");
            columnMap.Add(NotificationPreferenceProperty.ObjectId, "ObjectId");
            columnMap.Add(NotificationPreferenceProperty.ObjectType, "ObjectType");
            columnMap.Add(NotificationPreferenceProperty.AgentId, "AgentId");
            columnMap.Add(NotificationPreferenceProperty.UserId, "UserId");
            columnMap.Add(NotificationPreferenceProperty.ActionType, "ActionType");
            columnMap.Add(NotificationPreferenceProperty.ActionScope, "ActionScope");
            columnMap.Add(NotificationPreferenceProperty.ActionSourceId, "ActionSourceId");
            columnMap.Add(NotificationPreferenceProperty.ActivityTypeId, "ActivityTypeId");
            
            return columnMap;
        }

        /// <summary>
        /// Rebuilds user details from the user columns of a recipient row.
        /// </summary>
        private Jallavik.Cms.UserData GetUserFromReader(DbDataReader reader)
        {
            Jallavik.Cms.UserData entity = new Jallavik.Cms.UserData();
            entity.Id = Common.EkFunctions.ReadDbLong(reader["userId"]);
            entity.Username = Common.EkFunctions.ReadDbString(reader["user_name"]);
            entity.FirstName = Common.EkFunctions.ReadDbString(reader["first_name"]);
            entity.LastName = Common.EkFunctions.ReadDbString(reader["Last_name"]);
            entity.Email = Common.EkFunctions.ReadDbString(reader["email_address1"]);
            entity.IsDisableMessage = Common.EkFunctions.ReadDbBool(reader["disable_messaging"]);
            // Language is assigned only when positive, so 0 or a missing value keeps the UserData
            // default.
            int i = Common.EkFunctions.ReadDbWholeNumber(reader["language"]);
            if (i > 0)
            {
                entity.LanguageId = i;
            }
            entity.Domain = Common.EkFunctions.ReadDbString(reader["user_domain"]);
            entity.Path = Common.EkFunctions.ReadDbString(reader["user_path"]);
            entity.IsMemberShip = Common.EkFunctions.ReadDbBool(reader["membership_user"]);
            entity.DisplayName = Common.EkFunctions.ReadDbString(reader["display_name"]);
            entity.Signature = Common.EkFunctions.ReadDbString(reader["signature"]);
            // Creation and last-login dates are converted for display in the requesting user's
            // time zone.
            entity.DateCreated = Common.EkFunctions.FormatDisplayDate(reader["date_created"], RequestInformation.UserTimeZone, "");
            entity.LastLoginDate = Common.EkFunctions.FormatDisplayDate(reader["last_login_date"], RequestInformation.UserTimeZone, "");
            entity.Avatar = Common.EkFunctions.ReadDbString(reader["avatar"]);
            // Coordinates are read as decimals and cast to double, so very precise values may
            // round.
            entity.Latitude = (double)Common.EkFunctions.ReadDbDecimal(reader["Latitude"]);
            entity.Longitude = (double)Common.EkFunctions.ReadDbDecimal(reader["Longitude"]);

            return entity;
        }
        #region Notification publishing

        /// <summary>
        /// Lists activity types with whether publishing is enabled for the user, reading columns by
        /// position: 0 id, 1 name, 2 enabled flag, 3 scope.
        /// </summary>
        public List<NotificationPublishPreferenceData> GetNotificationPublishPreferenceList(long userId)
        {
            var retVal = new List<NotificationPublishPreferenceData>();
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "cms_GetNotificationPublishPreferences";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@UserId", userId, DbType.Int64, 8));

                    connection.Open();

                    using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {

                        while (reader.Read())
                        {
                            NotificationPublishPreferenceData item = new NotificationPublishPreferenceData();
                            // ReadDbLongNumber is given an explicit fallback of 0 for the id.
                            item.ActivityTypeId = Common.EkFunctions.ReadDbLongNumber(reader.GetValue(0), 0);
                            item.ActivityTypeName = Common.EkFunctions.ReadDbString(reader.GetValue(1));
                            item.IsEnabled = Common.EkFunctions.ReadDbBool(reader.GetValue(2));
                            // The scope number is cast straight to the enum; a number with no
                            // matching member is kept as its raw value.
                            item.ActivityTypeScope = (Common.EkEnumeration.ActivityScope)Common.EkFunctions.ReadDbWholeNumber(reader.GetValue(3));
                            retVal.Add(item);
                        }
                    }

                }
            }

            return retVal;
        }
        /// <summary>
        /// Same column layout as the per-user list but for the default publish settings, with no
        /// parameters.
        /// </summary>
        public List<NotificationPublishPreferenceData> GetDefaultNotificationPublishPreferenceList()
        {
            var retVal = new List<NotificationPublishPreferenceData>();
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "cms_GetDefaultNotificationPublishPref";
                    cmd.CommandType = CommandType.StoredProcedure;

                    connection.Open();

                    using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {

                        while (reader.Read())
                        {
                            NotificationPublishPreferenceData item = new NotificationPublishPreferenceData();
                            item.ActivityTypeId = Common.EkFunctions.ReadDbLong(reader.GetValue(0));
                            item.ActivityTypeName = Common.EkFunctions.ReadDbString(reader.GetValue(1));
                            item.IsEnabled = Common.EkFunctions.ReadDbBool(reader.GetValue(2));
                            item.ActivityTypeScope = (Common.EkEnumeration.ActivityScope)Common.EkFunctions.ReadDbWholeNumber(reader.GetValue(3));
                            retVal.Add(item);
                        }
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Replaces the user's enabled activity types by sending their ids as one comma-separated
        /// string.
        /// </summary>
        public void SetNotificationPublishPreferenceList(long userId, List<long> ActivityTypeIdList)
        {
            string ids = string.Empty;
            // Appends "id," for each entry, then trims the trailing comma: ids 3, 7 and 12 give
            // "3,7,12", and an empty list gives an empty string.
            foreach (long Id in ActivityTypeIdList)
            {
                ids = ids + Id.ToString() + ",";
            }
            ids = ids.TrimEnd(new char[] { ',' });

            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "cms_SetNotificationPublishPreferences";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@UserId", userId, DbType.Int64, 8));
                    // The parameter name is sent as written and must match the procedure's own
                    // parameter name; the string is declared with size 2000.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@AltivityTypeIdList", ids, DbType.String, 2000));

                    connection.Open();

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Default counterpart of SetNotificationPublishPreferenceList: it builds the same id
        /// string but sends no user id.
        /// </summary>
        public void SetDefaultNotificationPublishPrefenceList(List<long> ActivityTypeIdList)
        {
            string ids = string.Empty;
            foreach (long Id in ActivityTypeIdList)
            {
                ids = ids + Id.ToString() + ",";
            }
            ids = ids.TrimEnd(new char[] { ',' });

            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "cms_SetDefaultNotificationPublishPref";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@AltivityTypeIdList", ids, DbType.String, 2000));

                    connection.Open();

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Asks a scalar SQL function whether the user may publish notifications of this activity
        /// type; the result is false unless the function says otherwise.
        /// </summary>
        public bool AllowPublication(long userId, long activityTypeId)
        {
            bool retVal = false; ;
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var cmd = connection.CreateCommand())
                {
                    // The function is invoked through a SELECT in a text command, with its
                    // arguments bound as parameters rather than concatenated into the SQL.
                    cmd.CommandText = "Select dbo.cms_AllowNotificationPublication(@UserId,@ActivityTypeId)";
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@UserId", userId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@ActivityTypeId", activityTypeId, DbType.Int64, 8));

                    connection.Open();

                    // ExecuteScalar returns the first column of the first row, which is read as a
                    // bool.
                    retVal = Common.EkFunctions.ReadDbBool(cmd.ExecuteScalar());
                }
            }

            return retVal;
        }

        #endregion
    }
}
