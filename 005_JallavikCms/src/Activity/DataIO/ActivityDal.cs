/*
 * Reads and writes activity records on SQL Server through stored procedures and views, using the
 * connection string from the request information. Save and SaveActivityMessage either open their
 * own connection or run inside a transaction the caller supplies, and Save writes the
 * database-assigned id and unique id back onto the activity. GetList and GetUserActivityList add
 * language and user filters to the criteria and let the criteria build the paged query. They can
 * append a comment query joined to the same activity set, then read up to three result sets in
 * order: activities, total count and comments. Publish sends an activity as XML from
 * XmlSerializer, GetNextMessage reads XML text back into an ActivityData, and most methods log
 * failures before rethrowing them.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Xml;
using System.Xml.Serialization;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;



namespace Jallavik.Cms.Activity.DataIO
{
    /// <summary>
    /// Each instance is bound to one request's information, which supplies the connection string,
    /// the content language used to filter lists and the context used for time-lapse text.
    /// </summary>
    internal class ActivityDal : BaseBusinessDal
    {

        #region SPROC and View names
        /// <summary>
        /// Names of the stored procedures and views this class calls; the view names are the
        /// sources that criteria queries select from.
        /// </summary>
        private const string Proc_SaveActivity = "cms_SaveActivity";
        private const string Proc_DeleteActivity = "cms_DeleteActivity";
        private const string Proc_AddActivityToStream = "cms_AddActivityToUserStream";
        private const string Proc_DeleteActivityFromStream = "cms_DeleteActivityFromUserStream";
        private const string Proc_SaveActivityMessage = "cms_SaveActivityMessage";
        private const string Proc_AddActivityToUserStream = "cms_AddActivityToUserStream";
        private const string View_ActivityList = "cms_ActivityListView";
        private const string View_UserActivityList = "cms_UserActivityListView";
        private const string View_ActivityWithCommentsList = "cms_ActivityListWithCommentsView";
        private const string View_UserActivityWithCommentsList = "cms_UserActivityListWithCommentsView";
        private const string Proc_SetupDefaultPreferences = "cms_SetupDefaultNotificationPreferences";
        private const string Proc_SendActivityToRegisteredUsers = "cms_SendActivityToRegisteredUserStreams";
        private const string Proc_PurgeActivity = "cms_PurgeActivity";
        private const int CommentNumberPropertyValue = 100;
        #endregion SPROC and View names

        #region Constructors

        /// <summary>
        /// The request information is kept by the base class and read here through
        /// RequestInformation on every call, so one instance always targets the same database and
        /// language.
        /// </summary>
        public ActivityDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion Constructors



        #region CRUD

        /// <summary>
        /// Save the Activty details.  This includes saving all localized messages.
        /// </summary>
        /// <param name="activity"></param>
        public void Save(ActivityData activity)
        {

            // Passing a null transaction makes the other overload create, open and dispose its own
            // connection.
            this.Save(activity, null);

        }

        /// <summary>
        /// Save the Activty details.  This includes saving all localized messages.
        /// </summary>
        /// <param name="activity"></param>
        /// <param name="transaction">An optional transaction for saving activity.</param>
        public void Save(ActivityData activity, DbTransaction transaction)
        {
            // isNew is true when there is no caller transaction: the method then owns a fresh
            // connection; otherwise it runs on the transaction's connection and leaves that
            // connection open for the caller.
            bool isNew = (null == transaction);
            try
            {

                // With a transaction this resource is null, and a using block over null disposes
                // nothing, so the caller's connection is not closed here.
                using (DbConnection connection = isNew ? GetInitializedDBConnection() : null)
                {
                    // The command is also assigned to the Command member, so it stays reachable
                    // there after this method returns, although it has been disposed by then.
                    using (DbCommand command = Command = GetInitializedDBCommand(isNew ? connection : transaction.Connection))
                    {
                        command.CommandText = Proc_SaveActivity;
                        command.CommandType = CommandType.StoredProcedure;
                        // The id is passed in and out, so whatever value the procedure writes back
                        // is copied onto activity.Id after execution.
                        command.Parameters.Add(SqlDbParameter.SqlInOutParameter("activityId", activity.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("activityTypeId", activity.ActivityTypeId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", activity.ObjectId, DbType.Int64, 8));
                        // ActionUser must not be null; if it is, this line throws
                        // NullReferenceException before anything runs, and the exception is logged
                        // and rethrown below.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("actionUserId", activity.ActionUser.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("scopeObjectId", activity.ScopeObjectId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("siteId", activity.SiteId, DbType.Int64, 8));
                        // The unique id is also an in/out parameter and is read back as a Guid
                        // after execution.
                        command.Parameters.Add(SqlDbParameter.SqlInOutParameter("uniqueId", activity.UniqueId, DbType.Guid, 4));

                        if (isNew)
                        {
                            // The connection is opened only after all parameters are built, so a
                            // failure while building parameters never opens a connection.
                            connection.Open();
                        }
                        else
                        {
                            // A command running on a connection that has a pending local
                            // transaction must be enlisted in it; otherwise SqlClient throws
                            // InvalidOperationException at execution.
                            command.Transaction = transaction;
                        }

                        command.ExecuteNonQuery();
                        // These casts unbox the output values; if the procedure leaves either one
                        // as DBNull, the cast throws InvalidCastException, which is then logged
                        // and rethrown.
                        activity.Id = (long)command.Parameters["activityId"].Value;
                        activity.UniqueId = (Guid)command.Parameters["uniqueId"].Value;
                    }
                }

            }
            catch (Exception exception)
            {
                // Any exception is logged and then rethrown with a bare throw, which keeps the
                // original stack trace.
                EkException.LogException(exception);
                throw;
            }

        }

        /// <summary>
        /// Delete the Activity from the activity table
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {

            try
            {
                // Always opens its own connection, with no transaction option, unlike Save.
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_DeleteActivity;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("activityId", id, DbType.Int64, 8));
                        connection.Open();
                        command.ExecuteNonQuery();

                    }
                }

            }
            catch (SqlException exception)
            {
                // Only SqlException is caught and logged here; other exceptions propagate without
                // being logged.
                EkException.LogException(exception);
                throw;
            }

        }

        /// <summary>
        /// Save a localized message for an activity
        /// </summary>
        /// <param name="activityId"></param>
        /// <param name="languageId"></param>
        /// <param name="message"></param>
        public void SaveActivityMessage(long activityId, int languageId, string message)
        {
            // A null transaction makes the other overload open and dispose its own connection.
            this.SaveActivityMessage(activityId, languageId, message, null);
        }

        /// <summary>
        /// Save a localized message for an activity
        /// </summary>
        /// <param name="activityId"></param>
        /// <param name="languageId"></param>
        /// <param name="message"></param>
        /// <param name="transaction">An optional transaction for saving activity.</param>
        public void SaveActivityMessage(long activityId, int languageId, string message, DbTransaction transaction)
        {
            // Uses the same connection ownership rule as Save: its own connection without a
            // transaction, or the transaction's connection left open.
            bool isNew = (null == transaction);
            try
            {
                using (DbConnection connection = isNew ? GetInitializedDBConnection() : null)
                {
                    using (DbCommand command = Command = GetInitializedDBCommand(isNew ? connection : transaction.Connection))
                    {

                        command.CommandText = Proc_SaveActivityMessage;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("activityId", activityId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("languageId", languageId, DbType.Int32, 4));
                        // The message parameter is declared with a size of 3000 characters.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("message", message, DbType.String, 3000));

                        if (isNew)
                        {
                            connection.Open();
                        }
                        else
                        {
                            command.Transaction = transaction;
                        }

                        // Nothing is read back; the activity id and language id sent are what the
                        // procedure receives to place the message.
                        command.ExecuteNonQuery();
                    }
                }

            }
            catch (Exception exception)
            {
                EkException.LogException(exception);
                throw;
            }

        }

        /// <summary>
        /// Places an activty for a user in the User's activity stream
        /// </summary>
        /// <param name="activityId"></param>
        /// <param name="userId"></param>
        public void AddActivityToUserFeed(long activityId, long userId)
        {
            // Every exception type is logged and rethrown here, not only SqlException.
            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_AddActivityToUserStream;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("activityId", activityId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userId", userId, DbType.Int64, 8));
                        connection.Open();
                        command.ExecuteNonQuery();

                    }
                }

            }
            catch (Exception exception)
            {
                EkException.LogException(exception);
                throw;
            }
        }


        /// <summary>
        /// Sets up the default notification preferences for all users
        /// This method uses the comumnds timeout parameter to allow 
        /// for long running operations on systems with large amount 
        /// of users.  
        /// </summary>
        /// <remarks>Added for implementing Activity stream portlet and default notification preferences</remarks>
        public void SetupDefaultPreferencesForAllUsers()
        {

            try
            {
                using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // A CommandTimeout of 0 removes the ADO.NET time limit, so the procedure
                        // can run as long as it needs over a large user base.
                        command.CommandTimeout = 0;
                        command.CommandText = Proc_SetupDefaultPreferences;
                        command.CommandType = CommandType.StoredProcedure;
                        connection.Open();
                        command.ExecuteNonQuery();

                    }
                }

            }
            catch (SqlException exception)
            {
                // This failure is written through Instrumentation.Log rather than EkException, and
                // only SqlException is caught.
                Instrumentation.Log.WriteError("Error occured setting up default notification preferences for all users.\r\n" + exception.ToString());
                throw;
            }


        }

        /// <summary>
        /// Passes the activity and its context to a procedure in one call; there is no catch, so
        /// any failure reaches the caller unlogged.
        /// </summary>
        public void SendActivityToRegisteredUserStreams(long objectId, long activityTypeId, long actionUserId, long actionSourceId, long activityId)
        {

            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = Proc_SendActivityToRegisteredUsers;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("activityTypeId", activityTypeId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", objectId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("actionUserId", actionUserId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("actionSourceId", actionSourceId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("activityId", activityId, DbType.Int64, 8));
                    connection.Open();
                    // The timeout takes effect at execution, so setting it after Open still
                    // applies; 120 seconds replaces the 30-second default.
                    command.CommandTimeout = 120; //2 min
                    command.ExecuteNonQuery();

                }
            }
        }

        /// <summary>
        /// Purges the activity
        /// </summary>
        /// <param name="purgeDate"></param>
        public void PurgeActivity(DateTime purgeDate)
        {
            // The cutoff date is passed straight to the procedure, which decides which rows are
            // removed; errors propagate without logging.
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = Proc_PurgeActivity;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("purgeDate", purgeDate, DbType.DateTime, 8));
                    connection.Open();
                    command.ExecuteNonQuery();

                }
            }

        }

        #endregion CRUD

        #region Read

        /// <summary>
        /// Get a list of Activity with the specified criteria
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<ActivityData> GetList(Jallavik.Cms.Common.Criteria<ActivityProperty> criteria)
        {
            // A count of 0 means no comment query is built; only an ActivityCriteria carries
            // ReturnCommentCount, so a plain Criteria returns activities without comments.
            int commentReturnCount = 0;

            ActivityCriteria activityCriteria = criteria as ActivityCriteria;

            if (activityCriteria != null)
            {
                commentReturnCount = activityCriteria.ReturnCommentCount;
            }

            // A fresh column map is built for each call, so a change to it never carries over to a
            // later call.
            return this.GetList(criteria, View_ActivityList, GetColumnMap(), commentReturnCount, View_ActivityWithCommentsList);
        }

        /// <summary>
        /// Get a list of Activity with the specified criteria from a particular users Activity stream
        /// </summary>
        /// <param name="criteria"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public List<ActivityData> GetUserActivityList(Cms.Common.Criteria<ActivityProperty> criteria, long userId)
        {

            // The UserId column is added only here, because the user stream view exposes it and
            // the general list view is queried without it.
            var activityColumnMap = GetColumnMap();
            activityColumnMap.Add(ActivityProperty.UserId, "UserId");

            // The required filter group is created when missing so that AddFilter has a group to
            // add to.
            if (null == criteria.RequiredFilterGroup)
            {
                criteria.RequiredFilterGroup = new CriteriaFilterGroup<ActivityProperty>();
            }
            // The filter is added to the caller's criteria object itself, so it is still present
            // after this method returns.
            criteria.RequiredFilterGroup.AddFilter(ActivityProperty.UserId, CriteriaFilterOperator.EqualTo, userId);


            int commentReturnCount = 0;

            ActivityCriteria activityCriteria = criteria as ActivityCriteria;

            if (activityCriteria != null)
            {
                commentReturnCount = activityCriteria.ReturnCommentCount;
            }

            return this.GetList(criteria, View_UserActivityList, activityColumnMap, commentReturnCount, View_UserActivityWithCommentsList);
        }

        /// <summary>
        /// commentReturnCount selects the comment behaviour: 0 means no comments, a positive value
        /// keeps comments whose CommentNumber is at most that value, and a negative value keeps
        /// every comment.
        /// </summary>
        private List<ActivityData> GetList(Jallavik.Cms.Common.Criteria<ActivityProperty> criteria, string viewName, Dictionary<ActivityProperty, string> columnMap, long commentReturnCount, string commentViewName)
        {

            // Stays empty when the query returns no rows; the method never returns null.
            List<ActivityData> activityList = new List<ActivityData>();


            //Filter activities for the language passed in with the request
            if ((null == criteria.FindFieldFilter(ActivityProperty.LanguageId))
                && (-1 != RequestInformation.ContentLanguage))
            {
                // A language filter is added only when the caller has not filtered on LanguageId
                // and the request language is not -1; for example, ContentLanguage 2 with no
                // LanguageId filter requires LanguageId = 2, while -1 leaves every language in the
                // result.
                if (null == criteria.RequiredFilterGroup)
                {
                    criteria.RequiredFilterGroup = new CriteriaFilterGroup<ActivityProperty>();
                }
                // The language filter is added to the caller's criteria object, as with the user
                // filter.
                criteria.RequiredFilterGroup.AddFilter(ActivityProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);
            }

            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {

                    // PopulateCommand writes the SQL text and parameters from the criteria, column
                    // map and view name; the reading code below expects activity rows first, then
                    // a result set whose first column holds the total count.
                    criteria.PopulateCommand(command, columnMap, viewName);

                    //Now get any comments for the activities.
                    if (commentReturnCount != 0)
                    {
                        // Newest comments are returned first.
                        string orderByClause = " order by DateCreated desc";
                        // sql is a local copy; command.CommandText keeps the full original text,
                        // which is appended to below.
                        string sql = command.CommandText;

                        //find the last select in the sql without the order by.
                        //Parse backwards from the last character before the orderby.
                        int selectIndex = sql.LastIndexOf("select", sql.Length - 1, StringComparison.OrdinalIgnoreCase);

                        // If the last "select" is at index 0, the SQL has a single select and is
                        // kept whole; otherwise everything from that last select to the end is
                        // removed, so "SELECT a ... SELECT COUNT(*) ..." becomes "SELECT a ...".
                        if (selectIndex > 0)
                        {
                            //Strip off the second select 
                            sql = sql.Remove(selectIndex, sql.Length - selectIndex);
                        }

                        // The trimmed query fills the {0} placeholder as a derived table, so the
                        // inner join keeps only comments that belong to the activities this query
                        // selects.
                        string commentSql = String.Format(GetActivityCommentSql(), sql);

                        //Check for limiting the comments
                        if (commentReturnCount > 0)
                        {
                            // For example, a count of 3 appends " WHERE  CommentNumber <= 3",
                            // keeping only rows whose CommentNumber is 3 or less.
                            commentSql += " WHERE  CommentNumber <= " + commentReturnCount;
                        }

                        commentSql += orderByClause;
                        // The comment query goes after the whole original text, so it arrives as
                        // the third result set, after the activity rows and the count.
                        command.CommandText = command.CommandText + "\r\n" + commentSql;
                    }


                    // Opened only after the command text is final.
                    connection.Open();


                    // CloseConnection closes the connection when the reader is disposed, so the
                    // connection is released as soon as reading ends.
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            // The rows are added in the order the query returns them.
                            activityList.Add(this.GetActivityFromReader(reader));
                        }



                        //Read the record count metadata
                        reader.NextResult();
                        // The return value of Read is not checked; if the count set has no row,
                        // GetInt32 throws InvalidOperationException.
                        reader.Read();
                        // PagingInfo must not be null, because the total record count is written
                        // onto the caller's criteria.
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);

                        //Get the comments if they exist
                        if ((0 != commentReturnCount) && reader.NextResult())
                        {

                            //Read each comment and assign it's piece to the activity it belongs to.
                            while (reader.Read())
                            {

                                // Each comment row is read in the same way and then attached to
                                // its activity below.
                                ActivityCommentData comment = this.GetActivityCommentFromReader(reader);

                                //We need to find the activity that this comment belongs to and add it to the comments collection
                                ActivityData activity = activityList.Find(delegate(ActivityData match)
                                { return (match.Id == comment.ActivityId); });

                                // A comment whose activity is not in the list is dropped; each
                                // lookup is a linear search, so the cost grows with activities
                                // times comments.
                                if (null != activity)
                                {
                                    // Assumes ActivityData creates its Comments collection; a null
                                    // collection would throw here.
                                    activity.Comments.Add(comment);
                                }


                            }
                        }

                    }
                }
            }

            // The total record count is passed back through the criteria, not the return value.
            return activityList;

        }

        /// <summary>
        /// Publish an activity message.  This allows messages to be send without blowing the site up.
        /// </summary>
        /// <param name="activity"></param>
        public void Publish(ActivityData activity)
        {
            // The activity is serialized to XML using its runtime type.
            string serializedActivity = this.SerializeActivity(activity);

            // The procedure receives only the XML text; the database id and unique id are not
            // written back here.
            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = "cms_PublishActivityMessage";
                    command.CommandType = CommandType.StoredProcedure;
                    // The serialized activity parameter is declared with a size of at least 4000
                    // characters, growing to the length of the serialized activity.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("message", serializedActivity, DbType.String, Math.Max(SqlDbParameter.s_Size_String_4000, serializedActivity.Length)));
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }

        }

        /// <summary>
        /// Get the next activity to publish
        /// </summary>
        /// <returns></returns>
        public ActivityData GetNextMessage()
        {
            // Stays empty when there is nothing to read, which leads to a null return below.
            string serializedActivity = string.Empty;
            ActivityData activity = null;

            using (SqlConnection connection = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    command.CommandText = "cms_GetNextActivityMessage";
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();
                    // ExecuteScalar returns null when the procedure yields no rows, and calling
                    // ToString on that throws NullReferenceException; a DBNull value becomes an
                    // empty string instead.
                    serializedActivity = command.ExecuteScalar().ToString();
                }
            }

            // Only non-empty text is deserialized, so an empty result gives null rather than an
            // exception.
            if (!string.IsNullOrEmpty(serializedActivity))
            {
                activity = DeserializeActivity(serializedActivity);
            }

            // Null means no message was available.
            return activity;
        }

        /// <summary>
        /// Serialize an activity
        /// </summary>
        /// <param name="activity"></param>
        protected string SerializeActivity(ActivityData activity)
        {

            // The serializer is built from activity.GetType(), so the members of a derived type
            // are included in the XML.
            XmlSerializer serializer = new XmlSerializer(activity.GetType());

            string serializedActivity = String.Empty;
            using (System.IO.StringWriter writer = new System.IO.StringWriter())
            {
                // Writes the XML into a StringWriter; the resulting text is returned as one
                // string.
                serializer.Serialize(writer, activity);
                serializedActivity = writer.ToString();
            }

            return serializedActivity;
        }

        /// <summary>
        /// Deserialize an activity
        /// </summary>
        /// <param name="activity"></param>
        protected ActivityData DeserializeActivity(string activity)
        {
            try
            {
                // Always deserializes as ActivityData, whatever type produced the XML.
                XmlSerializer serializer = new XmlSerializer(typeof(ActivityData));
                ActivityData deserializedActivity = null;

                using (System.IO.StringReader reader = new System.IO.StringReader(activity))
                {
                    deserializedActivity = (ActivityData)serializer.Deserialize(reader);
                }

                return deserializedActivity;
            }
            catch (Exception exception)
            {
                // Malformed XML reaches here as an InvalidOperationException from XmlSerializer;
                // it is logged and rethrown.
                Instrumentation.Log.WriteError(exception);
                throw;
            }

        }

        /// <summary>
        /// Returns true is the viewer can view the activity stream of the userid 
        /// </summary>
        /// <param name="userId"></param>
        /// <param name="viewerId"></param>
        /// <returns></returns>
        public bool CanViewActivityList(long userId, long viewerId)
        {
            try
            {
                // Viewing a user's activity stream is allowed exactly when CanViewUserProfile
                // allows viewing that user's profile.
                return this.CanViewUserProfile(userId, viewerId);
            }
            catch (SqlException exception)
            {
                EkException.LogException(exception);
                throw;
            }
        }

        #endregion Read

        #region helpers

        /// <summary>
        /// Common code to populate the ActivityData from the reader
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private ActivityData GetActivityFromReader(DbDataReader reader)
        {

            // The column names read here must exist in every view passed to GetList, since every
            // activity row is read through this method.
            ActivityData activity = new ActivityData
            {
                Id = EkFunctions.ReadDbLong(reader["ActivityId"]),
                ActivityTypeId = EkFunctions.ReadDbLong(reader["ActivityTypeId"]),
                ObjectId = EkFunctions.ReadDbLong(reader["ObjectId"]),
                Date = EkFunctions.ReadDbDate(reader["Date"]),
                ScopeObjectId = EkFunctions.ReadDbLong(reader["ScopeObjectId"]),
                LanguageId = EkFunctions.ReadDbWholeNumber(reader["LanguageId"]),
                Message = reader["Message"].ToString(),
                SiteId = EkFunctions.ReadDbLong(reader["SiteId"])
            };

            // TimeLapse is computed from the activity date and the request information when the
            // row is read, not stored in the database.
            activity.TimeLapse = EkFunctions.GetTimeLapse(activity.Date, this.RequestInformation);
            activity.CommentCount = EkFunctions.ReadDbWholeNumber(reader["CommentCount"]);
            // CanComment is set to true for every row read here, whatever the activity type.
            activity.CanComment = true;

            // Assumes ActivityData creates ActionUser; the three user fields are copied onto that
            // existing object.
            activity.ActionUser.Id = EkFunctions.ReadDbLong(reader["ActionUserId"]);
            activity.ActionUser.Avatar = reader["ActionUserAvatar"].ToString();
            activity.ActionUser.DisplayName = reader["ActionUserDisplayName"].ToString();
            // UniqueId is read as text, so a DBNull value becomes an empty string and then
            // Guid.Empty.
            activity.UniqueId = this.ReadDbGuid(reader["UniqueId"].ToString());
            return activity;
        }

        /// <summary>
        /// Common code to populate the ActivityCommentData from the reader
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        private ActivityCommentData GetActivityCommentFromReader(DbDataReader reader)
        {
            // These column names match the select list in GetActivityCommentSql; renaming one
            // requires changing both.
            ActivityCommentData comment = new ActivityCommentData
            {
                Id = EkFunctions.ReadDbLong(reader["CommentId"]),
                ActivityId = EkFunctions.ReadDbLong(reader["ActivityId"]),
                Comment = EkFunctions.ReadDbString(reader["Comment"]),
                UserId = EkFunctions.ReadDbLong(reader["CommentUserId"]),
                UserAvatar = EkFunctions.ReadDbString(reader["CommentUserAvatar"]),
                UserDisplayName = EkFunctions.ReadDbString(reader["CommentUserDisplayName"]),
                DateCreated = EkFunctions.ReadDbDate(reader["DateCreated"])
            };

            // Like activities, the comment's time lapse is computed from DateCreated and the
            // request information.
            comment.TimeLapse = EkFunctions.GetTimeLapse(comment.DateCreated, this.RequestInformation);

            return comment;

        }


        /// <summary>
        /// Maps each ActivityProperty to the view column that criteria filters and sorting use; a
        /// new dictionary is returned on each call so callers can add entries, such as UserId,
        /// safely.
        /// </summary>
        private Dictionary<ActivityProperty, string> GetColumnMap()
        {

            // A property missing from this map has no column for the criteria to refer to.
            return new Dictionary<ActivityProperty, string>
            {
                { ActivityProperty.ActivityId, "ActivityId" },
                { ActivityProperty.ActivityTypeId, "ActivityTypeId" },
                { ActivityProperty.ObjectType, "ObjectType" },
                { ActivityProperty.ObjectId, "ObjectId" },
                { ActivityProperty.Date,  "Date" },
                { ActivityProperty.ActionUserId, "ActionUserId" },
                { ActivityProperty.ActionType, "ActionType" },
                { ActivityProperty.ActionScope, "ActionScope" },
                { ActivityProperty.ScopeObjectId, "ScopeObjectId" },
                { ActivityProperty.LanguageId, "LanguageId" },
                { ActivityProperty.Message, "Message" },
                { ActivityProperty.ActionUserDisplayName, "ActionUserDisplayName" },
                { ActivityProperty.SiteId, "SiteId" },
                { ActivityProperty.CommentCount, "CommentCount" },
                { ActivityProperty.UniqueId, "UniqueId" },
                { ActivityProperty.ActionUserAvatar, "ActionUserAvatar" }

            };

        }

        /// <summary>
        /// The {0} placeholder is filled with the activity query by String.Format in GetList, and
        /// the WHERE and ORDER BY clauses are appended after the join.
        /// </summary>
        private string GetActivityCommentSql()
        {

            // Selects the activity id, the comment fields and CommentNumber, which the optional
            // WHERE clause filters on.
            return @"SELECT a.activityid
       	                    ,c.CommentId
		                    ,c.Comment
		                    ,c.DateCreated
		                    ,c.CommentUserId
		                    ,c.CommentUserAvatar
		                    ,c.CommentUserDisplayName
		                    ,c.CommentNumber
	                    CommentNumber
                    FROM cms_activitylistwithcommentsview c
                    INNER JOIN(
	                    {0}
                    )a on a.activityid = c.activityid";

        }

        /// <summary>
        /// Turns text into a Guid; null, empty or badly formatted text all yield Guid.Empty, for
        /// example "abc" returns Guid.Empty.
        /// </summary>
        private Guid ReadDbGuid(string guidValue)
        {
            Guid value = Guid.Empty;
            if (!string.IsNullOrEmpty(guidValue))
            {
                try
                {
                    // The Guid constructor throws FormatException on bad text; the empty catch
                    // leaves value as Guid.Empty.
                    value = new Guid(guidValue);
                }
                catch
                {
                    //Invalid format so return Guid.Empty
                }
            }

            return value;
        }
        #endregion helpers


    }
}
