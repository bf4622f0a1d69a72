/*
 * Reads and writes comments attached to to-do items. Add and Update go through a lazily created
 * EkContent object. Delete and the queries open their own SqlConnection on each call, using the
 * connection string from RequestInformation. GetItem is built on GetList: it filters by Id and
 * takes the first row. GetList turns each row into an object through GetTodoItemCommentFromReader,
 * then reads a second result set for the total record count. Database failures in Delete and
 * GetList are logged and then rethrown unchanged.
 */
using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.ToDo.DataIO
{
    internal class TodoItemCommentDal : BaseBusinessDal
    {
        #region Stored Procedures

        /// <summary>
        /// Name of the stored procedure run by Delete; GetList reads from the view named below
        /// instead.
        /// </summary>
        private const string Proc_TodoItem_ClearComment = "cms_todoitemcomment_delete";
        private const string View_TodoItemComment = "TodoItemCommentListView";

        #endregion

        #region Members

        private Content.EkContent _ekContent;        

        /// <summary>
        /// Created on first read and then reused for the life of this object, so Add and Update
        /// share one instance built from the RequestInformation current at that moment.
        /// </summary>
        public Content.EkContent EkContent
        {
            get 
            {
                if (_ekContent == null)
                {
                    _ekContent = new Content.EkContent(RequestInformation);
                }
                return _ekContent;
            }
        }

        #endregion

        #region Ctors

        public TodoItemCommentDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Public
        public void Add(TodoItemCommentData todoItemComment)
        {
            // The id returned by AddComment is written back onto the passed object, so the caller
            // has the new comment's id without a second lookup.
            todoItemComment.Id = EkContent.AddComment(0, 0, todoItemComment.TodoItemId, "T",  todoItemComment.UserId, todoItemComment.Message);
        }

        public void Update(TodoItemCommentData todoItemComment)
        {
            EkContent.UpdateComment(todoItemComment.Id, todoItemComment.Message);
        }

        public void Delete(long id)
        {
            try
            {
                using (SqlConnection cn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = cn.CreateCommand())
                    {
                        cmd.CommandText = Proc_TodoItem_ClearComment;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taskId", id, DbType.Int64, 8));

                        cn.Open();
                        
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                // The bare throw rethrows the original exception with its stack trace once it has
                // been logged.
                EkException.LogException(ex);
                throw;
            }
        }

        public TodoItemCommentData GetItem(long id)
        {
            List<TodoItemCommentData> list;

            // Example: GetItem(42) adds the filter Id = 42. If no row matches, GetList returns an
            // empty list and this method returns null.
            TodoItemCommentCriteria criteria = new TodoItemCommentCriteria();
            criteria.AddFilter(TodoItemCommentProperty.Id, CriteriaFilterOperator.EqualTo, id);

            list = GetList(criteria);

            if (list != null && list.Count > 0)
            {
                return list[0];
            }
            return null;
        }

        public List<TodoItemCommentData> GetList(TodoItemCommentCriteria criteria)
        {
            List<TodoItemCommentData> result = new List<TodoItemCommentData>();

            Dictionary<TodoItemCommentProperty, string> columnMap = GetColumnMap();

            try
            {
                using (SqlConnection cn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = cn.CreateCommand())
                    {
                        // The criteria is given the command, the column map and the view name, and
                        // uses them to build the query before the connection opens.
                        criteria.PopulateCommand(cmd, columnMap, View_TodoItemComment);

                        cn.Open();
                        // CloseConnection ties the connection to the reader, so the connection
                        // closes when the reader is disposed.
                        using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // An empty first result set leaves the list empty rather than null.
                            while (reader.Read())
                            {
                                result.Add(GetTodoItemCommentFromReader(reader));
                            }

                            // The command must return a second result set whose first row's first
                            // column is the total record count. That count is stored on
                            // criteria.PagingInfo, so callers read the total from the criteria
                            // they passed in.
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

            return result;
        }

        private Dictionary<TodoItemCommentProperty, string> GetColumnMap()
        {
            return new Dictionary<TodoItemCommentProperty, string>{                
                {TodoItemCommentProperty.Id, "Id"},
                {TodoItemCommentProperty.UserId, "UserId"},
                {TodoItemCommentProperty.Username, "Username"},
                {TodoItemCommentProperty.Avatar, "Avatar"},
                {TodoItemCommentProperty.Timestamp, "Timestamp"},
                {TodoItemCommentProperty.Message, "Message"},
                {TodoItemCommentProperty.TodoItemId, "TodoItemId"}
            };
        }

        private TodoItemCommentData GetTodoItemCommentFromReader(DbDataReader reader)
        {
            TodoItemCommentData todoItemComment = new TodoItemCommentData();                        

            // Columns are read by the same names listed in GetColumnMap, each through its matching
            // EkFunctions.ReadDb helper.
            todoItemComment.Id = EkFunctions.ReadDbLong(reader["Id"]);
            todoItemComment.UserId = EkFunctions.ReadDbLong(reader["UserId"]);
            todoItemComment.Username = EkFunctions.ReadDbString(reader["Username"]);
            todoItemComment.Avatar = EkFunctions.ReadDbString(reader["Avatar"]);
            todoItemComment.Timestamp = EkFunctions.ReadDbDate(reader["Timestamp"]);
            todoItemComment.Message = EkFunctions.ReadDbString(reader["Message"]);
            todoItemComment.TodoItemId = EkFunctions.ReadDbLong(reader["TodoItemId"]);

            return todoItemComment;
        }
        #endregion
    }
}
