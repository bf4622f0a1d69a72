using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.ToDo;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.ToDo
{
    /// <summary>
    /// This class is used for managing todoLists
    /// </summary>
    /// <example>
    /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoList.cs" region="TodoListsMethods" lang="cs" />
    /// </example>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Community.TodoListManager")]
    public class TodoList : CmsApi<TodoList>
    {
        ITodoList _todoList;

        /// <summary>
        /// Constructor that sets the account to the currently logged in user's context.
        /// </summary> 
        public TodoList() { }

        /// <summary>
        /// Constructor allows account to be configured.
        /// </summary> 
        public TodoList(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// Gets or sets the service object.
        /// </summary>  
        protected ITodoList TodoListService
        {
            get
            {
                if (_todoList == null)
                {
                    _todoList = ObjectFactory.GetTodoList(RequestInformation);
                }
                return _todoList;
            }
        }

        /// <summary>
        /// Adds a new todoList via the Jallavik API.
        /// </summary>
        /// <param name="todoList"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoList.cs" region="AddTodoList" lang="cs" />
        /// </example>
        public void Add(TodoListData todoList)
        {
            try
            {
                TodoListService.Add(todoList);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a todoList via the Jallavik API.
        /// </summary>
        /// <param name="todoList"></param>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoList.cs" region="UpdateTodoList" lang="cs" />
        /// </example>
        public void Update(TodoListData todoList)
        {
            try
            {
                TodoListService.Update(todoList);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Deletes a todoList.
        /// </summary>
        /// <param name="id"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoList.cs" region="DeleteTodoList" lang="cs" />
        /// </example>
        public void Delete(Int64 id)
        {
            try
            {
                TodoListService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a todoList.
        /// </summary>
        /// <param name="id"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoList.cs" region="GetTodoListByID" lang="cs" />
        /// </example>
        public TodoListData GetItem(Int64 id)
        {
            try
            {
                return TodoListService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of todoList.
        /// </summary>
        /// <param name="criteria"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoList.cs" region="GetTodoListsWithCriteria"  lang="cs" />
        /// </example>
        public List<TodoListData> GetList(Criteria<TodoListProperty> criteria)
        {
            try
            {
                return TodoListService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
