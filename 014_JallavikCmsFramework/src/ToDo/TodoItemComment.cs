using Jallavik.Cms;
using Jallavik.Cms.ToDo;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.ToDo
{
    /// <summary>
    /// This class is used for managing todoItems comments
    /// </summary>
    /// <example>
    /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItemComment.cs" region="TodoItemCommentsMethods" lang="cs" />
    /// </example>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Community.TodoItemCommentManager")]
    public class TodoItemComment : CmsApi<TodoItemComment>
    {
        ITodoItemComment _todoItemComment;

        /// <summary>
        /// Constructor that sets the account to the currently logged in user's context.
        /// </summary>    
        public TodoItemComment() { }

        /// <summary>
        /// Constructor allows account to be configured.
        /// </summary> 
        public TodoItemComment(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// Gets or sets the service object.
        /// </summary> 
        protected ITodoItemComment TodoItemCommentService
        {
            get
            {
                if (_todoItemComment == null)
                {
                    _todoItemComment = ObjectFactory.GetTodoItemComment(RequestInformation);
                }
                return _todoItemComment;
            }
        }

        /// <summary>
        /// Adds a new todoItem via the Jallavik API.
        /// </summary>
        /// <param name="TodoItemComment">The todoItemComment.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItemComment.cs" region="AddTodoItemComment" lang="cs" />
        /// </example>
        public void Add(TodoItemCommentData TodoItemComment)
        {
            try
            {
                TodoItemCommentService.Add(TodoItemComment);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a todoItemComment.
        /// </summary>
        /// <param name="TodoItemComment">The todoItemComment.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItemComment.cs" region="UpdateTodoItemComment" lang="cs" />
        /// </example>
        public void Update(TodoItemCommentData TodoItemComment)
        {
            try
            {
                TodoItemCommentService.Update(TodoItemComment);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a todoItemComment.
        /// </summary>
        /// <param name="id"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItemComment.cs" region="DeleteTodoItemComment" lang="cs" />
        /// </example>
        public void Delete(Int64 id)
        {
            try
            {
                TodoItemCommentService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a todoItemComment.
        /// </summary>
        /// <param name="id"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItemComment.cs" region="UpdateTodoItemComment" lang="cs" />
        /// </example>
        public TodoItemCommentData GetItem(Int64 id)
        {
            try
            {
                return TodoItemCommentService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of todoItemcomments.
        /// </summary>
        /// <param name="criteria"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/ToDo/TodoItemComment.cs" region="GetTodoItemsCommentsWithCriteria" lang="cs" />
        /// </example>
        public List<TodoItemCommentData> GetList(TodoItemCommentCriteria criteria)
        {
            try
            {
                return TodoItemCommentService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

    }
}
