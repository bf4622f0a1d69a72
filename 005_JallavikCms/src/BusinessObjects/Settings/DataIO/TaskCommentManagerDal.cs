/*
 * Stores and lists task comments. Add, Update and Delete pass each change to an EkContentRW that
 * is created on first use. GetList runs its own SQL over a derived table that joins comment keys
 * to comments and keeps only rows of the task reference type. The criteria object builds the query
 * text from the column map and that derived table. GetList reads one row per comment, then reads a
 * second result set whose first value it stores as the total record count in the criteria's paging
 * info.
 */
namespace Jallavik.Cms.BusinessObjects.Settings
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;

    /// <summary>
    /// Task comment data access layer. Task comments are the comments of reference type "T"
    /// (comments_tbl under commentkey_tbl, keyed by the task id): writes go through EkContentRW's
    /// comment functions, lists through the criteria over the joined rows.
    /// </summary>
    internal class TaskCommentManagerDal : BaseBusinessDal
    {
        /// <summary>
        /// Reference type that marks a comment key as belonging to a task. Add writes it and
        /// GetList filters on it, so both sides must use the same one-character value; the
        /// parameter is declared with size 1.
        /// </summary>
        private const string TaskCommentRefType = "T";

        private const string TaskCommentSource =
            "(SELECT comments_tbl.comment_id AS Id, commentkey_tbl.ref_id AS TaskId, comments_tbl.comment_text AS Comments, " +
            "comments_tbl.user_id AS UserId, comments_tbl.date_created AS CommentedDate, comments_tbl.date_modified AS CommentUpdatedDate " +
            "FROM commentkey_tbl INNER JOIN comments_tbl ON comments_tbl.commentkey_id = commentkey_tbl.commentkey_id " +
            "WHERE commentkey_tbl.ref_type = @TaskCommentRefType) AS TaskComments";

        private EkContentRW _content;

        public TaskCommentManagerDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Created on first use and kept for the life of this object, so repeated writes through
        /// one instance share one EkContentRW.
        /// </summary>
        private EkContentRW ContentRW
        {
            get { return _content ?? (_content = new EkContentRW(this.RequestInformation)); }
        }

        public void Add(TaskCommentData data)
        {
            // The id that AddComment returns is written back into the passed object, so the caller
            // sees the new comment's id.
            data.Id = ContentRW.AddComment(0, 0, data.TaskId, TaskCommentRefType, data.UserId, data.TaskComment);
        }

        public void Update(TaskCommentData data)
        {
            // Only the id and the comment text are sent; TaskId and UserId on the object are not
            // written.
            ContentRW.UpdateComment(data.Id, data.TaskComment);
        }

        public void Delete(long id)
        {
            ContentRW.DeleteComment(id);
        }

        public List<TaskCommentData> GetList(TaskCommentCriteria criteria)
        {
            var comments = new List<TaskCommentData>();
            using (var connection = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand command = connection.CreateCommand())
                {
                    // Added before PopulateCommand so that the parameter named in the derived
                    // table exists on the command when it runs.
                    command.Parameters.Add(InParameter("TaskCommentRefType", TaskCommentRefType, DbType.String, 1));
                    criteria.PopulateCommand(command, GetColumnMap(), TaskCommentSource);
                    connection.Open();
                    using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            comments.Add(new TaskCommentData
                            {
                                Id = EkFunctions.ReadDbLong(reader["Id"]),
                                TaskId = EkFunctions.ReadDbLong(reader["TaskId"]),
                                TaskComment = EkFunctions.ReadDbString(reader["Comments"]),
                                UserId = EkFunctions.ReadDbLong(reader["UserId"]),
                                Commenteddate = EkFunctions.ReadDbDate(reader["CommentedDate"]),
                                CommentUpdateddate = EkFunctions.ReadDbDate(reader["CommentUpdatedDate"])
                            });
                        }
                        // After the comment rows, the first column of the second result set is
                        // read as the total count across all pages and stored on the criteria's
                        // paging info.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            return comments;
        }

        /// <summary>
        /// Maps each property the criteria can filter or sort on to its alias in the derived table.
        /// </summary>
        private static Dictionary<TaskCommentProperty, string> GetColumnMap()
        {
            return new Dictionary<TaskCommentProperty, string>
            {
                { TaskCommentProperty.Id, "Id" },
                { TaskCommentProperty.TaskId, "TaskId" },
                { TaskCommentProperty.Comments, "Comments" },
                { TaskCommentProperty.UserId, "UserId" },
                { TaskCommentProperty.CommentedDate, "CommentedDate" },
                { TaskCommentProperty.CommentUpdatedDate, "CommentUpdatedDate" }
            };
        }
    }
}
