/*
 * Offers add, update, delete, lookup and criteria listing for to-do item comments through an
 * ITodoItemComment service. ObjectFactory creates the service lazily from RequestInformation, and
 * this manager reuses it. The EditorBrowsable(Never) attribute hides the type from IntelliSense
 * listings but does not restrict calls to it. Each method logs any exception through
 * EkException.LogException and rethrows it with throw;.
 */
namespace Jallavik.Cms.Framework.Community
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.ToDo;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Criteria = Jallavik.Cms.ToDo.TodoItemCommentCriteria;
    
    /// <summary>
    /// Internal use only.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class TodoItemCommentManager:CmsApi<TodoItemCommentManager>
    {
        #region Members
        private ITodoItemComment _todoItemComment;
        #endregion


        #region Constructor

        public TodoItemCommentManager() { }

        public TodoItemCommentManager(ApiAccessMode mode) : base(mode) { }

        #endregion


        #region Private
        #region Property

        /// <summary>
        /// The factory runs on the first read only. Every later call shares that instance.
        /// </summary>
        protected ITodoItemComment TodoItemCommentService
        {
            get
            {
                if (_todoItemComment == null)
                {
                    _todoItemComment =  ObjectFactory.GetTodoItemComment(RequestInformation);
                }
                return _todoItemComment;
            }
        }
        #endregion
        #endregion


        #region Implementation
        #region TodoItemComment APIs
        public TodoItemCommentData Add(TodoItemCommentData TodoItemComment)
        {
            try
            {
                // The service's return value is handed back rather than the argument passed in.
                return TodoItemCommentService.Add(TodoItemComment);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TodoItemCommentData Update(TodoItemCommentData TodoItemComment)
        {
            try
            {
                return TodoItemCommentService.Update(TodoItemComment);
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
                // Forwarded as given. Failures are logged and rethrown, so the caller still sees
                // them.
                TodoItemCommentService.Delete(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public TodoItemCommentData GetItem(long id)
        {
            try
            {
                return TodoItemCommentService.GetItem(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<TodoItemCommentData> GetList(TodoItemCommentCriteria criteria)
        {
            try
            {
                // The criteria reach the service unchanged, and its list is returned as is.
                return TodoItemCommentService.GetList(criteria);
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
