/*
 * Offers add, update, delete, lookup and criteria listing for to-do items through an ITodoItem
 * service. The service is created by ObjectFactory from RequestInformation on first use and cached
 * for later calls. EditorBrowsable(Never) keeps the type out of IntelliSense without blocking its
 * use. Each method logs any exception through EkException.LogException and rethrows it with
 * throw;.
 */
namespace Jallavik.Cms.Framework.Community
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.ToDo;
    using System.Collections.Generic;

    using Criteria = Jallavik.Cms.Common.Criteria<Jallavik.Cms.ToDo.TodoItemProperty>;

    /// <summary>
    /// Internal use only.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class TodoItemManager : CmsApi<TodoItemManager>
    {
        #region Members
        private ITodoItem _TodoItem;
        #endregion


        #region Constructor

        public TodoItemManager() { }

        public TodoItemManager(ApiAccessMode mode) : base(mode) { }

        #endregion


        #region Private
        #region Property

        /// <summary>
        /// The factory is called once, with RequestInformation as it is at the first read.
        /// </summary>
        protected ITodoItem TodoItemService
        {
            get
            {
                if (_TodoItem == null)
                {
                    _TodoItem =  ObjectFactory.GetTodoItem(RequestInformation);
                }
                return _TodoItem;
            }
        }
        #endregion
        #endregion


        #region Implementation
        #region TodoItem APIs
        public TodoItemData Add(TodoItemData TodoItem)
        {
            try
            {
                return TodoItemService.Add(TodoItem);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TodoItemData Update(TodoItemData TodoItem)
        {
            try
            {
                return TodoItemService.Update(TodoItem);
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
                // The id is forwarded unchanged. Errors are logged and then rethrown.
                TodoItemService.Delete(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TodoItemData GetItem(long id)
        {
            try
            {
                return TodoItemService.GetItem(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<TodoItemData> GetList(TodoItemCriteria criteria)
        {
            try
            {
                // The criteria go to the service unchanged, and its list is returned without
                // changes.
                return TodoItemService.GetList(criteria);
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
