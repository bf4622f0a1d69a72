/*
 * Loads paged task lists from the cms_TaskListView view and turns each row into a TaskData object.
 * GetList gives a TaskCriteria a map from TaskProperty values to column names so it can build the
 * query. It then reads the task rows and writes the total count from a second result set into the
 * criteria's PagingInfo. Priority codes are turned into enum values, and created and modified
 * dates get display strings formatted with the requesting user's time zone.
 */
namespace Jallavik.Cms.BusinessObjects.Settings.DataIO
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Settings;

    /// <summary>
    /// Task data access layer.
    /// </summary>
    internal class TaskManagerDal : BaseBusinessDal
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TaskManagerDal">TaskManagerDal</see> class
        /// </summary>
        private TaskManagerDal() : base(null) { }

        /// <summary>
        /// Initializes a new instance of the TaskManagerDal class
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation data object reference</param>
        public TaskManagerDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Retrieves a List of TaskData objects
        /// </summary>
        /// <param name="criteria">An instance of TaskCriteria used to constrain the query.</param>
        /// <returns>List of TaskData objects</returns>
        public List<TaskData> GetList(TaskCriteria criteria)
        {
            // Returned empty, not null, when the view yields no matching tasks.
            List<TaskData> tasks = new List<TaskData>();
            // The criteria uses this map to turn TaskProperty values into the view's column names.
            Dictionary<TaskProperty, string> columnMap = this.GetColumnMap();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // Rows are queried from the view cms_TaskListView rather than a table; the
                        // loop below expects task rows followed by a count result set.
                        criteria.PopulateCommand(command, columnMap, "cms_TaskListView");
                        connection.Open();
                        // The timeout is set before ExecuteReader, which is the call it limits;
                        // opening the connection first does not affect it.
                        command.CommandTimeout = EkConstants.SqlCommandTimeout;

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                tasks.Add(this.GetTaskDataFromReader(reader));
                            }

                            // The total comes from the first column of the second result set's
                            // first row and is stored on the caller's criteria, so paging code
                            // reads it from there after the call returns.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                // Rethrows the original exception unchanged, keeping its stack trace.
                throw;
            }

            return tasks;
        }

        /// <summary>
        /// Populates a new TaskData object with the current values of the SQL Server datareading
        /// </summary>
        /// <param name="reader">SQL Server datareader</param>
        /// <returns>A task data object</returns>
        private TaskData GetTaskDataFromReader(DbDataReader reader)
        {
            // Columns under "required" and "optional" below are all read through the name indexer,
            // so every one must exist in the result set or the indexer throws.
            TaskData data = new TaskData();

            // required tasks tbl
            data.TaskID = EkFunctions.ReadDbLong(reader["task_id"]);
            data.TaskTitle = EkFunctions.ReadDbString(reader["task_title"]);
            data.AssignedToUserID = EkFunctions.ReadDbLong(reader["assigned_to_user_id"]);
            data.AssignToUserGroupID = EkFunctions.ReadDbLong(reader["assigned_to_usergroup_id"]);
            data.AssignedByUserID = EkFunctions.ReadDbString(reader["assigned_by_user_id"]);
            data.ContentID = EkFunctions.ReadDbLong(reader["content_id"]);
            data.ContentLanguage = EkFunctions.ReadDbWholeNumber(reader["content_language"]);
            data.LanguageID = EkFunctions.ReadDbWholeNumber(reader["language_id"]);
            // The as-cast turns a database null or a non-string value into null, which
            // GetTaskPriority maps to Normal.
            data.Priority = this.GetTaskPriority(reader["priority"] as string);

            // optional params
            data.CreatedByUser = EkFunctions.ReadDbString(reader["createdbyuser"]);
            data.AssignedToUserGroup = EkFunctions.ReadDbString(reader["AssignedToUserGroup"]);
            data.AssignedByUser = EkFunctions.ReadDbString(reader["assignedbyuser"]);
            data.AssignedToUser = EkFunctions.ReadDbString(reader["assignedtouser"]);
            data.Description = EkFunctions.ReadDbString(reader["description"]);
            data.StartDate = EkFunctions.ReadDbString(reader["start_date"]);
            data.DueDate = EkFunctions.ReadDbString(reader["due_date"]);

            data.DateCreated = EkFunctions.ReadDbString(reader["date_created"]);
            // This line needs DateCreated and LanguageID, which are assigned above; moving it
            // earlier would format empty values.
            data.DisplayDateCreated = EkFunctions.FormatDisplayDate(data.DateCreated, data.LanguageID, this.RequestInformation.UserTimeZone);

            data.DateModified = EkFunctions.ReadDbString(reader["date_modified"]);
            // Same ordering rule as the created date: DateModified is read on the line before it
            // is formatted.
            data.DisplayDateModified = EkFunctions.FormatDisplayDate(data.DateModified, data.LanguageID, this.RequestInformation.UserTimeZone);

            data.LastComment = EkFunctions.ReadDbString(reader["LastComment"]);
            // Unlike the other id reads, this one passes 0 as an explicit second argument to
            // ReadDbLongNumber.
            data.LastCommentUserID = EkFunctions.ReadDbLongNumber(reader["LastComment_userid"], 0);
            data.ContentTitle = EkFunctions.ReadDbString(reader["content_title"]);
            data.Language = EkFunctions.ReadDbString(reader["language_name"]);
            data.State = EkFunctions.ReadDbString(reader["state"]);
            data.CreatedByUserID = EkFunctions.ReadDbLong(reader["created_by"]);
            data.TaskTypeID = EkFunctions.ReadDbLong(reader["task_type_id"]);

            data.CommentDisplayName = EkFunctions.ReadDbString(reader["display_name"]);
            data.CommentEmail = EkFunctions.ReadDbString(reader["email"]);
            data.CommentURI = EkFunctions.ReadDbString(reader["uri"]);
            data.ParentID = EkFunctions.ReadDbLong(reader["parentid"]);
            data.FolderId = EkFunctions.ReadDbLong(reader["folder_id"]);

            return data;
        }

        /// <summary>
        /// Creates mapping of database fields to their corresponding properties.
        /// </summary>
        /// <returns>Dictionary object</returns>
        private Dictionary<TaskProperty, string> GetColumnMap()
        {
            // Keys are the task properties the criteria can use for filtering or sorting, and
            // values are the view's column names; several of them differ in letter case from the
            // names GetTaskDataFromReader reads, such as "lastcomment" and "LastComment".
            Dictionary<TaskProperty, string> retVal = new Dictionary<TaskProperty, string>
                {
                    { TaskProperty.TaskId, "task_id" },
                    { TaskProperty.Description, "description" },
                    { TaskProperty.Priority, "priority" },
                    { TaskProperty.Title, "task_title" },
                    { TaskProperty.AssignedToUserId, "assigned_to_user_id" },
                    { TaskProperty.AssignToUserGroupId, "assigned_to_usergroup_id" },
                    { TaskProperty.DueDate, "due_date" },
                    { TaskProperty.ContentId, "content_id" },
                    { TaskProperty.AssignedByUserID, "assigned_by_user_id" },
                    { TaskProperty.ContentLanguage, "content_language" },
                    { TaskProperty.LanguageId, "language_id" },
                    { TaskProperty.StartDate, "start_date" },
                    { TaskProperty.DateCreated, "date_created" },
                    { TaskProperty.DateModified, "date_modified" },
                    { TaskProperty.State, "state" },
                    { TaskProperty.CreatedByUserID, "created_by" },
                    { TaskProperty.TaskTypeID, "task_type_id" },
                    { TaskProperty.CommentDisplayName, "display_name" },
                    { TaskProperty.CommentEmail, "email" },
                    { TaskProperty.CommentURI, "uri" },
                    { TaskProperty.ParentId, "parentid" },
                    { TaskProperty.FolderId, "folder_id" },
                    { TaskProperty.CreatedByUser, "createdbyuser" },
                    { TaskProperty.AssignedByUser, "assignedbyuser" },
                    { TaskProperty.AssignedToUser, "assignedtouser" },
                    { TaskProperty.AssignedToUserGroup, "assignedtoUsergroup" },
                    { TaskProperty.ContentTitle, "content_title" },
                    { TaskProperty.Language, "language_name" },
                    { TaskProperty.LastComment, "lastcomment" },
                    { TaskProperty.LastCommentUserID, "lastcomment_userid" },
                };

            return retVal;
        }

        /// <summary>
        /// Converts a string value in the database to a TaskPriority enumeration value
        /// </summary>
        /// <param name="priority">string value of priority from database</param>
        /// <returns>TaskPriority enumeration value</returns>
        private EkEnumeration.TaskPriority GetTaskPriority(string priority)
        {
            // The match is case-sensitive and exact: "H" gives High and "L" gives Low, but "h" or
            // " H" falls through to Normal.
            switch (priority)
            {
                case "H":
                    return EkEnumeration.TaskPriority.High;
                case "L":
                    return EkEnumeration.TaskPriority.Low;
                // "N", null and any unknown code all give Normal, so an unexpected value never
                // causes an error here.
                case "N":
                default:
                    return EkEnumeration.TaskPriority.Normal;
            }
        }
    }
}
