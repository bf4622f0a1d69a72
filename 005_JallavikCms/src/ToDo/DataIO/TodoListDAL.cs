namespace Jallavik.Cms.ToDo.DataIO
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;

    /// <summary>
    /// A data persistence and retrieval class for Todo List objects.
    /// </summary>
    internal class TodoListDal : BaseBusinessDal
    {
        #region Procedure names

        /// <summary>
        /// Name of the Todo List save procedure.
        /// </summary>
        private const string Proc_TodoList_Save = "cms_todolist_save";

        /// <summary>
        /// Name of the Todo List delete procedure.
        /// </summary>
        private const string Proc_TodoList_Delete = "cms_todolist_delete";

        /// <summary>
        /// Name of the Todo List table.
        /// </summary>
        private const string Tbl_TodoList = "TodoList";

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the TodoListDal class.
        /// </summary>
        /// <param name="requestInformation">An EkRequestInformation object containing settings to initialize the DAL with.</param>
        public TodoListDal(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion

        #region Methods

        #region Public Methods

        /// <summary>
        /// Saves a Todo Lists.
        /// </summary>
        /// <param name="todoList">The <see cref="TodoListData"/> to save.</param>
        public void Add(TodoListData todoList)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_TodoList_Save;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInOutParameter("todoListId", 0, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("name", todoList.Name, DbType.String, 100));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("objectType", todoList.ObjectType, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", todoList.ObjectId, DbType.Int64, 8));

                        connection.Open();
                        command.ExecuteNonQuery();
                        // The cast to long needs the procedure to set the output value; a DBNull
                        // here would throw.
                        todoList.Id = (long)command.Parameters["todoListId"].Value;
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
        /// Updates a Todo List.
        /// </summary>
        /// <param name="todoList">The <see cref="TodoListData"/> to update.</param>
        public void Update(TodoListData todoList)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_TodoList_Save;
                        command.CommandType = CommandType.StoredProcedure;

                        // A non-zero ID makes the shared save procedure update that list rather
                        // than create one.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("todoListId", todoList.Id, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("name", todoList.Name, DbType.String, 100));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("objectType", todoList.ObjectType, DbType.Int32, 4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", todoList.ObjectId, DbType.Int64, 8));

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
        /// Deletes a Todo List.
        /// </summary>
        /// <param name="id">The id of the TodoList to delete.</param>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Proc_TodoList_Delete;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(SqlDbParameter.SqlInParameter("todoListId", id, DbType.Int64, 8));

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
        /// Gets a Todo List item.
        /// </summary>
        /// <param name="id">The id of the TodoList to retrieve.</param>
        /// <returns>The TodoList with the given id.</returns>
        public TodoListData GetItem(long id)
        {
            List<TodoListData> list;

            Criteria<TodoListProperty> criteria = new Criteria<TodoListProperty>();
            // The single-item lookup reuses the paged list query with an equality filter; no match
            // gives null.
            criteria.AddFilter(TodoListProperty.Id, CriteriaFilterOperator.EqualTo, id);
            list = this.GetList(criteria);

            if (list != null && list.Count > 0)
            {
                return list[0];
            }

            return null;
        }

        /// <summary>
        /// Gets a list of Todo List items.
        /// </summary>
        /// <param name="criteria">The criteria to filter Todo Lists on.</param>
        /// <returns>A list of TodoList objects pulled from database and filtered with given criteria.</returns>
        public List<TodoListData> GetList(Criteria<TodoListProperty> criteria)
        {
            List<TodoListData> itemsList = new List<TodoListData>();
            Dictionary<TodoListProperty, string> columns = this.GetColumnMap();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // Unlike the task query, this reads the table itself, so only the four
                        // mapped columns are available for filters and sorting.
                        criteria.PopulateCommand(command, columns, Tbl_TodoList);

                        connection.Open();
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                itemsList.Add(this.GetTodoListFromReader(reader));
                            }

                            // The second result set must hold one row with the total matching
                            // count in its first column.
                            reader.NextResult();
                            reader.Read();

                            // The total is stored back on the caller's criteria paging info.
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
        /// Fetches mapping TodoList properties to DB columns.
        /// </summary>
        /// <returns>Mapping table of TodoList properties to DB columns.</returns>
        private Dictionary<TodoListProperty, string> GetColumnMap()
        {
            // Mapping properties to DB columns
            return new Dictionary<TodoListProperty, string>() 
            { 
                { TodoListProperty.Id, "TodoListId" }, 
                { TodoListProperty.Name, "Name" },
                { TodoListProperty.ObjectId, "ObjectId" },
                { TodoListProperty.ObjectType, "ObjectType" }
            };
        }

        /// <summary>
        /// Convert a record from the TodoList database to TodoListData.
        /// </summary>
        /// <param name="reader">The record to convert.</param>
        /// <returns>The converted TodoListData record.</returns>
        private TodoListData GetTodoListFromReader(DbDataReader reader)
        {
            TodoListData todoList = new TodoListData();

            // Mapping DB columns to properties
            todoList.Id = EkFunctions.ReadDbLong(reader["TodoListId"]);
            todoList.Name = EkFunctions.ReadDbString(reader["Name"]);
            todoList.ObjectId = EkFunctions.ReadDbLong(reader["ObjectId"]);
            todoList.ObjectType = this.GetObjectTypeFromLong(EkFunctions.ReadDbLong(reader["ObjectType"]));

            return todoList;
        }
        
        /// <summary>
        /// Gets the corresponding object type from a given long.
        /// </summary>
        /// <param name="objectType">The long value to convert to an object type.</param>
        /// <returns>The corresponding EkEnumeration.</returns>
        private EkEnumeration.CMSObjectTypes GetObjectTypeFromLong(long objectType)
        {
            // The stored long is narrowed to int before the enum cast; values outside int range
            // would be truncated rather than rejected.
            return (EkEnumeration.CMSObjectTypes)((int)objectType);
        }

        #endregion

        #endregion
    }
}
