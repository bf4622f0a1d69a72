using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.ToDo;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// After-hooks for to-do lists. They cannot stop the change.
    /// </summary>
    public abstract class TodoListStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public TodoListStrategy()
        {
        }

        /// <summary>
        /// Occurs after Todo has been deleted.
        /// </summary>
        /// <param name="id">The todo list id.</param>
        public virtual void OnAfterDeleteTodoList(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after todoList is updated with new todoListData
        /// </summary>
        /// <param name="todoList">The todoList data.</param>
        public virtual void OnAfterUpdateTodoList(TodoListData todoList, CmsEventArgs eventArgs)
        { }
    }
}
