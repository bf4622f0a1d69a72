/*
 * Stores and reads activity comments in SQL Server. Add, Update and Delete each open their own
 * connection and run a stored procedure named by a constant below. Add and Update send the
 * comment's Id as an in/out parameter and copy the value the procedure returns back onto the same
 * data object. GetList queries the comment view using a criteria object and a property-to-column
 * map, builds one ActivityCommentData per row, then reads a second result set holding the total
 * record count for paging.
 */
namespace Jallavik.Cms.Activity.DataIO
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Search;

    /// <summary>
    /// Provides data access layer (DAL) for Activity comment.
    /// </summary>
    internal class ActivityCommentDal : BaseBusinessDal
    {
        #region Constant declarations

        /// <summary>
        /// Names of the stored procedures used by the write methods; each command sets
        /// CommandType.StoredProcedure, so these are procedure names rather than SQL text.
        /// </summary>
        private const string Proc_ActivityComment_Create = "cms_ActivityComment_Add";
        private const string Proc_ActivityComment_Update = "cms_ActivityComment_Update";
        private const string Proc_ActivityComment_Delete = "cms_ActivityComment_Delete";
        /// <summary>
        /// Name of the view that GetList hands to the criteria as the source to query comments
        /// from.
        /// </summary>
        private const string View_ActivityComment = "cms_ActivityCommentListView";

        #endregion

        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityCommentDal" /> class.
        /// </summary>
        /// <param name="requestInformation">
        /// Request information object.
        /// </param>
        public ActivityCommentDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Public DML methods

        /// <summary>
        /// Adds an Activity comment to database.
        /// </summary>
        /// <param name="activitycommentData">
        /// Activity comment - data.
        /// </param>
        public void Add(ActivityCommentData activitycommentData)
        {
            using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = Proc_ActivityComment_Create;
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Id goes in as an in/out parameter, so the procedure can write the new
                    // comment's key back into it after the insert.
                    cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("Id", activitycommentData.Id, DbType.Int64, 50));

                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("ActivityId", activitycommentData.ActivityId, DbType.Int64, 50));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Comment", activitycommentData.Comment, DbType.String, 1000));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("UserId", activitycommentData.UserId, DbType.Int64, 50));

                    conn.Open();
                    cmd.ExecuteNonQuery();

                    // Copies the key the procedure wrote back onto the caller's object, so callers
                    // see the stored Id without another query; the cast needs the parameter to
                    // hold a 64-bit integer when the procedure returns.
                    activitycommentData.Id = (long)cmd.Parameters["Id"].Value;
                }
            }
        }

        /// <summary>
        /// Saves any changes made to an Activity comment.
        /// </summary>
        /// <param name="activitycommentData">
        /// Activity comment - data.
        /// </param>
        public void Update(ActivityCommentData activitycommentData)
        {
            using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = Proc_ActivityComment_Update;
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Same parameter layout as Add: Id is sent in/out and read back, ActivityId,
                    // Comment and UserId are inputs.
                    cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("Id", activitycommentData.Id, DbType.Int64, 50));

                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("ActivityId", activitycommentData.ActivityId, DbType.Int64, 50));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Comment", activitycommentData.Comment, DbType.String, 1000));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("UserId", activitycommentData.UserId, DbType.Int64, 50));

                    conn.Open();
                    cmd.ExecuteNonQuery();

                    // Reassigns Id from the in/out parameter, keeping the object in step with
                    // whatever key the procedure leaves there.
                    activitycommentData.Id = (long)cmd.Parameters["Id"].Value;
                }
            }
        }

        /// <summary>
        /// Removes (deletes) an Activity comment from the database.
        /// </summary>
        /// <param name="id">
        /// Activity comment id.
        /// </param>
        public void Delete(long id)
        {
            using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = Proc_ActivityComment_Delete;
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Only the comment's key is sent; the procedure decides which row to remove
                    // from it.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Id", id, DbType.Int64, 8));

                    conn.Open();
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Gets a list of Activity comments.
        /// </summary>
        /// <param name="criteria">
        /// The criteria.
        /// </param>
        /// <returns>
        /// System.Collections.Generic.List(ActivityCommentData).
        /// </returns>
        public List<ActivityCommentData> GetList(Criteria<ActivityCommentProperty> criteria)
        {
            List<ActivityCommentData> activitycommentDataList = new List<ActivityCommentData>();
            // Maps each criteria property to the view column it filters or sorts on; the criteria
            // needs it to turn property-based filters into column names.
            Dictionary<ActivityCommentProperty, string> activitycommentColumnMap = this.GetActivityCommentColumnMap();

            using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    // The criteria receives the command, the column map and the view name, and is
                    // expected to set the command text and parameters from its filters and paging
                    // settings.
                    criteria.PopulateCommand(cmd, activitycommentColumnMap, View_ActivityComment);
                    conn.Open();

                    // CloseConnection closes the connection when the reader is disposed; the outer
                    // using also disposes it, so the connection is released either way.
                    using (DbDataReader drd = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (drd.Read())
                        {
                            activitycommentDataList.Add(this.GetActivityCommentFromReader(drd));
                        }

                        // get total count (for pagination):
                        drd.NextResult();
                        // Expects a second result set with one row whose first column is an int
                        // count; the total goes into the caller's criteria.PagingInfo, so callers
                        // read it from the criteria they passed in rather than from the returned
                        // list.
                        drd.Read();
                        criteria.PagingInfo.TotalRecords = drd.GetInt32(0);
                    }
                }
            }

            return activitycommentDataList;
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Builds one comment from the current reader row; the column names read here match the
        /// values in the column map, with the comment key read from CommentId.
        /// </summary>
        private ActivityCommentData GetActivityCommentFromReader(DbDataReader reader)
        {
            var commentData = new ActivityCommentData
                                   {
                                       Id = EkFunctions.ReadDbLong(reader["CommentId"]), 
                                       ActivityId = EkFunctions.ReadDbLong(reader["ActivityId"]), 
                                       Comment = EkFunctions.ReadDbString(reader["Comment"]), 
                                       UserId = EkFunctions.ReadDbLong(reader["UserId"]),
                                       UserAvatar = EkFunctions.ReadDbString(reader["UserAvatar"]),
                                       UserDisplayName = EkFunctions.ReadDbString(reader["UserDisplayName"]), 
                                       DateCreated = EkFunctions.ReadDbDate(reader["DateCreated"])
                                   };

            // TimeLapse is derived from DateCreated together with the request information, so it
            // depends on when and for which request the list is read.
            commentData.TimeLapse = EkFunctions.GetTimeLapse(commentData.DateCreated, this.RequestInformation);
            // CanDelete is set to true for every row this method reads.
            commentData.CanDelete = true;

            return commentData;
        }

        /// <summary>
        /// Gets the activitycomment column map.
        /// </summary>
        /// <returns>Dictionary of ActivityCommentProperty, String.</returns>
        private Dictionary<ActivityCommentProperty, string> GetActivityCommentColumnMap()
        {
            // A new dictionary is built on each call; Id maps to the CommentId column, the same
            // name GetActivityCommentFromReader reads the key from.
            return new Dictionary<ActivityCommentProperty, string>
                          {                        
                              { ActivityCommentProperty.Id, "CommentId" }, 
                              { ActivityCommentProperty.ActivityId, "ActivityId"}, 
                              { ActivityCommentProperty.Comment, "Comment" }, 
                              { ActivityCommentProperty.UserId, "UserId" },
                              { ActivityCommentProperty.UserAvatar, "UserAvatar" },
                              { ActivityCommentProperty.UserDisplayName, "UserDisplayName" }, 
                              { ActivityCommentProperty.DateCreated, "DateCreated" }
                          };
        }
        #endregion
    }
}
