using Jallavik.Cms;
using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.ToDo;

namespace Jallavik.Cms.Framework.ToDo
{  /// <summary>
   /// This class is used for managing todoItems
   /// </summary>
   /// <example>
   /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItem.cs" region="TodoItemMethods" lang="cs" />
   /// </example>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Community.TodoItemManager")]
    public class TodoItem : CmsApi<TodoItem>
    {
        ITodoItem _TodoItem;

        /// <summary>
        /// Constructor that sets the account to the currently logged in user's context.
        /// </summary>    
        public TodoItem() { }

        /// <summary>
        /// Constructor allows account to be configured.
        /// </summary>    
        public TodoItem(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// Gets or sets the service object.
        /// </summary>
        protected ITodoItem TodoItemService
        {
            get
            {
                if (_TodoItem == null)
                {
                    _TodoItem = ObjectFactory.GetTodoItem(RequestInformation);
                }
                return _TodoItem;
            }
        }

        /// <summary>
        /// Adds a new todoItem via the Jallavik API.s
        /// </summary>
        /// <param name="TodoItem"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItem.cs" region="AddTodoItem" lang="cs" />
        /// </example>
        public void Add(TodoItemData TodoItem)
        {
            try
            {
                TodoItemService.Add(TodoItem);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a todoItem via the Jallavik API.
        /// </summary>
        /// <param name="TodoItem"></param>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItem.cs" region="UpdateTodoItem" lang="cs" />
        /// </example>
        public void Update(TodoItemData TodoItem)
        {
            try
            {
                TodoItemService.Update(TodoItem);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Deletes a todoItem.
        /// </summary>
        /// <param name="id"></param>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItem.cs" region="DeleteTodoItem" lang="cs" />
        /// </example>
        public void Delete(Int64 id)
        {
            try
            {
                TodoItemService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a todoItem.
        /// </summary>
        /// <param name="id"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItem.cs" region="GetTodoItemByID" lang="cs" /> 
        /// </example>
        public TodoItemData GetItem(Int64 id)
        {
            try
            {
                return TodoItemService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of todoItems
        /// </summary>
        /// <param name="criteria"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItem.cs" region="GetTodoItemsWithCriteria" lang="cs" /> 
        /// </example>
        public List<TodoItemData> GetList(TodoItemCriteria criteria)
        {
            try
            {
                return TodoItemService.GetList((Criteria<TodoItemProperty>)criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
