using System;
using System.Collections.Generic;
using Jallavik.Cms.ToDo.DataIO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.ToDo
{
    /// <summary>
    /// This class highlights all the functionality required to Add, Update and Delete Todo List(s).
    /// </summary>
    public class TodoList : CmsBusinessObject, ITodoList
    {
        #region Local Members

        private TodoListDal _todoListDal;

        /// <summary>
        /// Memoized reference to the Todo List Data Access Layer Object
        /// </summary>
        private TodoListDal TodoListDal
        {
            get
            {
                if (_todoListDal == null)
                {
                    // The check runs lazily, on first DAL use, so an instance may be created with
                    // the empty constructor and given RequestInformation afterward. Any use before
                    // that throws InvalidObjectException.
                    if (this.RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }

                    _todoListDal = new TodoListDal(RequestInformation);
                }

                return _todoListDal;
            }
        } 
        #endregion

        #region Ctors

        /// <summary>
        /// Public empty constructor 
        /// </summary>
        public TodoList() : base() { }

        /// <summary>
        /// Contructor with EkRequestInformation param
        /// </summary>
        /// <param name="requestInformation">Request Information for the current request</param>
       public TodoList(EkRequestInformation requestInformation) : base(requestInformation) { } 
        #endregion

        #region Public Interface

        /// <summary>
        /// This method ADDS a new Todo List.
        /// </summary>
        /// <param name="todoList">An 'TodoListData' object containing all the attributes to create an Todo List.</param>
        /// <returns>Returns an instance of the updated object</returns>
        public TodoListData Add(TodoListData todoList)
        {
            Log.WriteStartMethod();

            try
            {                
                ValidateDataObject(todoList);

                TodoListDal.Add(todoList);

                return todoList;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public TodoListData Update(TodoListData todoList)
        {
            Log.WriteStartMethod();
            try
            {
                ValidateDataObject(todoList);

                TodoListDal.Update(todoList);
                
                // Runs after the save. If a strategy throws, the update is already stored, the
                // exception leaves Update and any remaining strategies are skipped.
                OnAfterUpdateTodoList(todoList);

                return todoList;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                TodoListDal.Delete(id);

                // Strategies get only the id because the list has already been deleted at this
                // point.
                OnAfterDeleteTodoList(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public TodoListData GetItem(long id)
        {
            Log.WriteStartMethod();

            try
            {
                return TodoListDal.GetItem(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<TodoListData> GetList(Criteria<TodoListProperty> criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return TodoListDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #region Extensibility Points

        #region TodoListStrategy

        /// <summary>
        /// A List of Todo list extensibility strategies
        /// </summary>
        protected List<TodoListStrategy> TodoListStrategyList
        {
            get
            {
                if (this._todoListStrategyList == null)
                {
                    this._todoListStrategyList = ObjectFactory.GetStrategyList<TodoListStrategy>("TodoList");
                }
                return this._todoListStrategyList;
            }
        }
        private List<TodoListStrategy> _todoListStrategyList = null;

        protected void OnAfterDeleteTodoList(long id)
        {
            foreach (TodoListStrategy strategy in TodoListStrategyList)
            {
                // A separate CmsEventArgs carrying the id and the current RequestInformation is
                // made for each strategy.
                CmsEventArgs e = new CmsEventArgs(id, RequestInformation);
                strategy.OnAfterDeleteTodoList(id, e);
            }
        }

        protected void OnAfterUpdateTodoList(TodoListData todoList)
        {
            foreach (TodoListStrategy strategy in TodoListStrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(todoList.Id, RequestInformation);
                strategy.OnAfterUpdateTodoList(todoList, e);
            }
        }
        #endregion                

        #endregion

        #endregion

    }
}
