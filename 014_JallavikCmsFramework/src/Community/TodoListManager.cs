/*
 * Offers add, update, delete, lookup and criteria listing for to-do lists through an ITodoList
 * service. The service is built lazily by ObjectFactory from RequestInformation and reused by
 * every call on this manager. EditorBrowsable(Never) hides the type from IntelliSense but does not
 * restrict callers. Each method logs any exception through EkException.LogException and rethrows
 * it with throw;.
 */
namespace Jallavik.Cms.Framework.Community
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.ToDo;
    using System.Collections.Generic;

    using Criteria = Jallavik.Cms.Common.Criteria<Jallavik.Cms.ToDo.TodoListProperty>;

    /// <summary>
    /// Internal use only.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class TodoListManager : CmsApi<TodoListManager>
    {
        #region Members
        private ITodoList _todoList;
        #endregion

        #region Constructor

        public TodoListManager() { }

        public TodoListManager(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region Private
        #region Property

        /// <summary>
        /// The first read calls the factory with the current RequestInformation. Later reads reuse
        /// that object.
        /// </summary>
        protected ITodoList TodoListService
        {
            get
            {
                if (_todoList == null)
                {
                    _todoList =  ObjectFactory.GetTodoList(RequestInformation);
                }
                return _todoList;
            }
        }
        #endregion
        #endregion

        #region Implementation
        #region TodoList APIs
        public TodoListData Add(TodoListData todoList)
        {
            try
            {
                return TodoListService.Add(todoList);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TodoListData Update(TodoListData todoList)
        {
            try
            {
                return TodoListService.Update(todoList);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id)
        {
            try
            {
                // The id is forwarded as given. Failures are logged and rethrown with their stack
                // trace.
                TodoListService.Delete(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TodoListData GetItem(long id)
        {
            try
            {
                return TodoListService.GetItem(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<TodoListData> GetList(TodoListCriteria criteria)
        {
            try
            {
                // The criteria reach the service unchanged, and its list is returned as is.
                return TodoListService.GetList(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #endregion
    }
}
