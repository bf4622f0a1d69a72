namespace Jallavik.Cms.ToDo.DataIO
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Web.Script.Serialization;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;

    /// <summary>
    /// A data persistence and retrieval class for Todo task objects.
    /// </summary>
    internal class TodoItemDal : BaseBusinessDal
    {
        #region Procedure names

        /// <summary>
        /// Name of the Todo task save procedure.
        /// </summary>
        private const string Proc_TodoItem_Save = "cms_todoitem_save";

        /// <summary>
        /// Delete procedure name.
        /// </summary>
        private const string Proc_TodoItem_Delete = "cms_todoitem_delete";

        /// <summary>
        /// Assign procedure name.
        /// </summary>
        private const string Proc_TodoItem_Assign = "cms_todoitem_assign";

        /// <summary>
        /// Clear Assignment procedure name.
        /// </summary>
        private const string Proc_TodoItem_ClearAssignment = "cms_todoitem_clearassignment";

        /// <summary>
        /// Clear Comment procedure name.
        /// </summary>
        private const string Proc_TodoItem_ClearComment = "cms_todoitem_clearcomment";

        /// <summary>
        /// TodoItem view name.
        /// </summary>
        private const string View_TodoItem = "TodoItemListView";

        /// <summary>
        /// TodoItemComment view name.
        /// </summary>
        private const string View_TodoItemComment = "TodoItemCommentListView";

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the TodoItemDal class.
        /// </summary>
        /// <param name="requestInformation">An EkRequestInformation object containing settings to initialize the DAL with.</param>
        public TodoItemDal(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion

        #region Methods

        #region Public Methods
        
        /// <summary>
        /// Saves a Todo task.
        /// </summary>
        /// <param name="todoItem">The <see cref="TodoItemData"/> to save.</param>
        public void Add(TodoItemData todoItem)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_TodoItem_Save;
                        command.CommandType = CommandType.StoredProcedure;

                        // The procedure treats taskId as in/out; passing 0 here is what makes the
                        // save insert, and the new ID comes back through the same parameter.
                        command.Parameters.Add(SqlDbParameter.SqlInOutParameter("taskId", 0, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("title", todoItem.Title, DbType.String, 200));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("priority", todoItem.Priority, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("status", todoItem.Status, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("description", todoItem.Description, DbType.String, 2000));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("startDate", todoItem.StartDate, DbType.DateTime, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("dueDate", todoItem.DueDate, DbType.DateTime, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("editorId", todoItem.EditorId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("todolistId", todoItem.TodoListId, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
                        // The output value is read only after ExecuteNonQuery; the cast to long
                        // assumes the procedure always sets taskId and never leaves it DBNull.
                        todoItem.Id = (long)command.Parameters["taskId"].Value;
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and rethrown unchanged, so callers still see the
                // original error and stack.
                EkException.LogException(ex);
                throw;
            }

            // Assignments are written only after the task row exists, because each one needs the
            // ID read back above. Each is a separate connection with no shared transaction, so a
            // failure part way leaves the task saved with only some of its assignments.
            foreach (TodoAssignmentData item in todoItem.AssignedTo)
            {
                this.AddAssignment(todoItem.Id, item.UserId);
            }
        }

        /// <summary>
        /// Updates a Todo task.
        /// </summary>
        /// <param name="todoItem">The <see cref="TodoItemData"/> to update.</param>
        public void Update(TodoItemData todoItem)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_TodoItem_Save;
                        command.CommandType = CommandType.StoredProcedure;

                        // A non-zero taskId makes the same save procedure update the existing row
                        // instead of inserting.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taskId", todoItem.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("title", todoItem.Title, DbType.String, 200));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("priority", todoItem.Priority, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("status", todoItem.Status, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("description", todoItem.Description, DbType.String, 2000));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("startDate", todoItem.StartDate, DbType.DateTime, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("dueDate", todoItem.DueDate, DbType.DateTime, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("editorId", todoItem.EditorId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("todolistId", todoItem.TodoListId, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            // Empty the assignment list and re-add the items
            this.ClearAssignments(todoItem.Id);
            // Assignments are cleared and then re-added, so the stored set ends up equal to
            // AssignedTo, including empty when the list is empty. Nothing wraps the clear and the
            // re-adds together, so a failure after the clear can leave the task with fewer
            // assignments than before.
            foreach (TodoAssignmentData item in todoItem.AssignedTo ?? new List<TodoAssignmentData>())
            {
                this.AddAssignment(todoItem.Id, item.UserId);
            }
        }

        /// <summary>
        /// Deletes a Todo task.
        /// </summary>
        /// <param name="id">The ID of the <see cref="TodoItemData"/> to delete.</param>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_TodoItem_Delete;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taskId", id, DbType.Int64, 8));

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
        /// Retreives a single TodoItem.
        /// </summary>
        /// <param name="id">The ID of the <see cref="TodoItemData"/> to retrieve.</param>
        /// <returns>A new <see cref="TodoItemData"/> object.</returns>
        public TodoItemData GetItem(long id)
        {
            List<TodoItemData> list;

            TodoItemCriteria criteria = new TodoItemCriteria();
            // The lookup reuses the paged list query with a single equality filter on the ID.
            criteria.AddFilter(TodoItemProperty.Id, CriteriaFilterOperator.EqualTo, id);
            list = this.GetList(criteria);

            // An unknown ID yields an empty list and so null, not an exception.
            if (list != null && list.Count > 0)
            {
                return list[0];
            }

            return null;
        }

        /// <summary>
        /// Retrieves a Todo task criteria.
        /// </summary>
        /// <param name="criteria">The properties to search.</param>
        /// <returns>The <see cref="TodoItemData"/> for the given criteria.</returns>
        public List<TodoItemData> GetList(Criteria<TodoItemProperty> criteria)
        {
            List<TodoItemData> itemsList = new List<TodoItemData>();
            Dictionary<TodoItemProperty, string> columns = this.GetColumnMap();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // The criteria builds the SQL text and parameters against the view, using
                        // the column map to turn property filters and sorting into column names.
                        criteria.PopulateCommand(command, columns, View_TodoItem);

                        connection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // The first result set holds the rows of the requested page.
                            while (reader.Read())
                            {
                                itemsList.Add(this.GetTodoItemFromReader(reader));
                            }

                            // The second result set holds one row whose first column is the total
                            // match count across all pages; reading it assumes the query always
                            // returns that row.
                            reader.NextResult();
                            reader.Read();

                            // The total is written back into the caller's criteria, so the same
                            // criteria object carries paging results out of this call.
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

            return itemsList;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Fetches mapping TodoItem properties to DB columns.
        /// </summary>
        /// <returns>Mapping table of TodoItem properties to DB columns.</returns>
        private Dictionary<TodoItemProperty, string> GetColumnMap()
        {
            // Mapping properties to DB columns
            return new Dictionary<TodoItemProperty, string>() 
            { 
                { TodoItemProperty.Id, "task_id" }, 
                { TodoItemProperty.Priority, "priority" }, 
                { TodoItemProperty.StartDate, "start_date" }, 
                { TodoItemProperty.DueDate, "due_date" }, 
                { TodoItemProperty.Status, "state" }, 
                { TodoItemProperty.Title, "task_title" }, 
                { TodoItemProperty.TodoListId, "TodoListId" }, 
                { TodoItemProperty.AssignedTo, "AssignmentList" }, 
                { TodoItemProperty.Description, "description" },
                { TodoItemProperty.EditorId, "created_by" },
                { TodoItemProperty.ObjectId, "ObjectId" },
                { TodoItemProperty.ObjectType, "ObjectType" }
            };
        }

        /// <summary>
        /// Convert a record from the TodoItem database to TodoItemData.
        /// </summary>
        /// <param name="reader">The record to convert.</param>
        /// <returns>The converted TodoItemData record.</returns>
        private TodoItemData GetTodoItemFromReader(DbDataReader reader)
        {
            TodoItemData todoItem = new TodoItemData();

            // Mapping DB columns to properties
            todoItem.Id = EkFunctions.ReadDbLong(reader["task_id"]);
            todoItem.Priority = GetPriorityFromInt(EkFunctions.ReadDbWholeNumber(reader["priority"]));
            todoItem.StartDate = EkFunctions.ReadDbDate(reader["start_date"]);
            todoItem.DueDate = EkFunctions.ReadDbDate(reader["due_date"]);
            todoItem.Status = GetStatusFromInt(EkFunctions.ReadDbWholeNumber(reader["state"]));
            todoItem.Title = EkFunctions.ReadDbString(reader["task_title"]);
            todoItem.TodoListId = EkFunctions.ReadDbLong(reader["TodoListId"]);
            // AssignmentList is a JSON array in a single column, so all assignments arrive with
            // the task row without a second query.
            todoItem.AssignedTo = GetAssignmentsFromString(EkFunctions.ReadDbString(reader["AssignmentList"]));
            todoItem.Description = EkFunctions.ReadDbString(reader["description"]);
            todoItem.EditorId = EkFunctions.ReadDbLong(reader["created_by"]);

            return todoItem;
        }

        /// <summary>
        /// Gets a list of assignments from JSON string format.
        /// </summary>
        /// <param name="assignmentList">The JSON string to deserialize.</param>
        /// <returns>A list of assignments this task is assigned to.</returns>
        private List<TodoAssignmentData> GetAssignmentsFromString(string assignmentList)
        {
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            // JavaScriptSerializer returns null for a null or empty string, so a task with no
            // assignments may come back with AssignedTo null rather than an empty list.
            return serializer.Deserialize<List<TodoAssignmentData>>(assignmentList);
        }

        /// <summary>
        /// Returns the TodoItemPriority enumeration given an integer priority.
        /// </summary>
        /// <param name="priority">The integer representation of the priority.</param>
        /// <returns>The <see cref="TodoItemPriority"/> enumeration corresponding to the integer value.</returns>
        private TodoItemPriority GetPriorityFromInt(int priority)
        {
            // A plain cast; a stored number with no matching enum member still becomes that
            // number, with no error.
            return (TodoItemPriority)priority;
        }

        /// <summary>
        /// Returns the TodoItemStatus enumeration given an integer status.
        /// </summary>
        /// <param name="status">The integer representation of the status.</param>
        /// <returns>The <see cref="TodoItemStatus"/> enumeration corresponding to the integer value.</returns>
        private TodoItemStatus GetStatusFromInt(int status)
        {
            // A plain cast, as with priority; unknown stored values are not rejected.
            return (TodoItemStatus)status;
        }

        /// <summary>
        /// Assigns a task to a user.
        /// </summary>
        /// <param name="taskId">The ID of the task to assign.</param>
        /// <param name="userId">The ID of the user to assign the task to.</param>
        private void AddAssignment(long taskId, long userId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // One call per user; the user set is applied by calling this repeatedly.
                        command.CommandText = Proc_TodoItem_Assign;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taskId", taskId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userId, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Clears all assignments for a task.
        /// </summary>
        /// <param name="taskId">The ID of the task for which to clear assignments.</param>
        private void ClearAssignments(long taskId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // Removes every user assignment for the task so that Update can rewrite
                        // them from scratch.
                        command.CommandText = Proc_TodoItem_ClearAssignment;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taskId", taskId, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion

        #endregion
    }
}
