using System;
using System.Collections.Generic;
using Jallavik.Cms.ToDo.DataIO;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.ToDo
{
    /// <summary>
    /// This class provides all the functionality required to Add, Update and Delete Todo Item Comment(s).
    /// An Todo item comment is a piece of functionality that is associated with Todo Item.
    /// </summary>
    public class TodoItemComment : CmsBusinessObject, ITodoItemComment
    {
        #region Ctors

        /// <summary>
        /// Public empty constructor
        /// </summary>
        public TodoItemComment() : base() { }

        /// <summary>
        /// Contructor with EkRequestInformation param
        /// </summary>
        /// <param name="requestInformation">Request Information for the current request</param>
        public TodoItemComment(EkRequestInformation requestInformation) : base(requestInformation) { }

        #endregion

        #region Local Members

        private TodoItemCommentDal _todoItemCommentDal;

        /// <summary>
        /// Memoized reference to the Todo Item Comment Data Access Layer Object
        /// </summary>
        private TodoItemCommentDal TodoItemCommentDal
        {
            // Throws InvalidObjectException on first use if RequestInformation was never set; once
            // created, the cached layer keeps the request it was built with.
            get
            {
                if (_todoItemCommentDal == null)
                {
                    if (this.RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }

                    _todoItemCommentDal = new TodoItemCommentDal(RequestInformation); 
                }

                return _todoItemCommentDal;
            }
        }
        #endregion

        #region Public Interface

        /// <summary>
        /// This method associates the Todo Item Comment with Todo Item.
        /// </summary>
        /// <param name="todoItemComment">An 'TodoItemCommentData' object containing all the attributes to create an Todo Item Comment with Todo Item.</param>
        /// <returns>Returns the updated Todo Item Comment object</returns>
        public TodoItemCommentData Add(TodoItemCommentData todoItemComment)
        {
            Instrumentation.Log.WriteStartMethod();

            try
            {
                // Validation comes first, so nothing is written for an invalid comment.
                ValidateDataObject(todoItemComment);

                // The data layer writes the new id onto this object, which is why the same
                // instance is returned.
                TodoItemCommentDal.Add(todoItemComment);

                return todoItemComment;
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public TodoItemCommentData Update(TodoItemCommentData todoItemComment)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                ValidateDataObject(todoItemComment);

                TodoItemCommentDal.Update(todoItemComment);

                return todoItemComment;
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public void Delete(long id)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                TodoItemCommentDal.Delete(id);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public TodoItemCommentData GetItem(long id)
        {
            Instrumentation.Log.WriteStartMethod();

            try
            {
                return TodoItemCommentDal.GetItem(id);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// The data layer writes the total record count into criteria.PagingInfo, so callers can
        /// read it from the criteria after the call.
        /// </summary>
        public List<TodoItemCommentData> GetList(TodoItemCommentCriteria criteria)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                return TodoItemCommentDal.GetList(criteria);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }
        #endregion
    }
}
