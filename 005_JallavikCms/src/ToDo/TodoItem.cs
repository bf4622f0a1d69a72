using System;
using System.Collections.Generic;
using Jallavik.Cms.ToDo.DataIO;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.ToDo
{
    /// <summary>
    /// This class provides all the functionality required to Add, Update and Delete Todo Item(s).
    /// An Todo item is a piece of functionality that is associated with Todo List.
    /// </summary>
    public class TodoItem : CmsBusinessObject, ITodoItem
    {
        #region Ctors

        /// <summary>
        /// Public empty constructor
        /// </summary>
        public TodoItem() : base() { }

        /// <summary>
        /// Contructor with EkRequestInformation param
        /// </summary>
        /// <param name="requestInformation">Request Information for the current request</param>
        public TodoItem(EkRequestInformation requestInformation) : base(requestInformation) { }
        #endregion

        #region Local Members

        private TodoItemDal _todoItemDal;

        /// <summary>
        /// Memoized reference to the Todo Item Data Access Layer Object
        /// </summary>
        private TodoItemDal TodoItemDal
        {
            // Created on first use and cached per instance, so RequestInformation must be set
            // before the first data call; changing it afterwards has no effect on the cached
            // layer.
            get
            {
                if (_todoItemDal == null)
                {
                    if (this.RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }

                    _todoItemDal = new TodoItemDal(RequestInformation); 
                }

                return _todoItemDal;
            }
        }
        #endregion

        #region Public Interface

        /// <summary>
        /// This method associates the Todo Item with Todo List.
        /// </summary>
        /// <param name="todoItem">An 'TodoItemData' object containing all the attributes to create an Todo Item with Todo List.</param>
        /// <returns>Returns the updated Todo Item object</returns>
        public TodoItemData Add(TodoItemData todoItem)
        {
            // Start and end log entries are written in pairs; the finally block writes the end
            // entry even when validation or the data layer throws.
            Instrumentation.Log.WriteStartMethod();

            try
            {
                // Validation runs before the write, so an invalid object never reaches the data
                // layer.
                ValidateDataObject(todoItem);

                TodoItemDal.Add(todoItem);

                // The same instance is returned; any values the data layer sets on it can be read
                // from the returned object.
                return todoItem;
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public TodoItemData Update(TodoItemData todoItem)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                ValidateDataObject(todoItem);

                TodoItemDal.Update(todoItem);

                return todoItem;
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Unlike Add and Update, the id is passed on without validation.
        /// </summary>
        public void Delete(long id)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {

                TodoItemDal.Delete(id);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public TodoItemData GetItem(long id)
        {
            Instrumentation.Log.WriteStartMethod();

            try
            {
                return TodoItemDal.GetItem(id);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }

        public List<TodoItemData> GetList(Criteria<TodoItemProperty> criteria)
        {
            Instrumentation.Log.WriteStartMethod();
            try
            {
                return TodoItemDal.GetList(criteria);
            }
            finally
            {
                Instrumentation.Log.WriteEndMethod();
            }
        }
        #endregion
    }
}
